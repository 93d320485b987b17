' Turns settings objects into single XML elements, with one function each for a custom service, a
' deny rule, an SMS card and a plugin, and returns each element as text for a settings file. Every
' function follows the same steps. An XmlTextWriter writes one element, with all values as
' attributes, into a MemoryStream; the stream is flushed and rewound, then read back as a string
' with the same Enc encoding and prefixed with four spaces. Lists are flattened into delimited
' strings inside attributes rather than written as child elements. Any exception goes to
' ErrorToLog, and the function returns an empty string instead of throwing.
Imports System.Buffers
Imports System.Text
Imports Newtonsoft.Json.Linq

Namespace ZentaLia

    Partial Friend Class SaveLoadCore3

#Region "Binary Write/Read"

        ''' <summary>
        ''' Генерирует строку XML для сервиса Custom
        ''' </summary>
        ''' <param name="cSVC">Сервис</param>
        ''' <returns>Строка XML для сохранения в файл</returns>
        ''' <remarks></remarks>
        Friend Function GetServiceXMLstring(cSVC As Settings.CustomServiceInfo) As String

            ' Any failure, for example a null cSVC or a null list inside it, ends in the Catch
            ' below, so the caller gets an empty string rather than a partial element.
            Try

                Dim ms As New System.IO.MemoryStream
                ' WriteStartDocument is never called, so the output is a bare element with no XML
                ' declaration, ready to be embedded in a larger file.
                Dim x As New System.Xml.XmlTextWriter(ms, Enc)

                ' Пишем запись сервиса, все записываем как строки
                x.WriteStartElement("ServiceItem")
                ' XmlTextWriter escapes quotes, ampersands and angle brackets inside attribute
                ' values, so free text such as names and comments may contain those characters.
                x.WriteAttributeString("ServiceName", cSVC.Name)
                x.WriteAttributeString("Comment", cSVC.Comment)
                x.WriteAttributeString("ServiceGUID", cSVC.GUID)
                ' Enum and Boolean members are passed through Int or CInt so they are stored as
                ' numbers; the other members rely on implicit conversion to String.
                x.WriteAttributeString("ServiceType", Int(cSVC.ServiceType))
                x.WriteAttributeString("StartCost", cSVC.StartCost)
                x.WriteAttributeString("StopCost", cSVC.StopCost)
                ' Rounding to two decimals with AwayFromZero turns a midpoint such as 3.125 into
                ' 3.13, where the default banker's rounding would give 3.12.
                x.WriteAttributeString("PaySize", CStr(Math.Round(cSVC.PaySize, 2, MidpointRounding.AwayFromZero)))
                ' PaySize2 is written only for SMS services; for every other service type the
                ' attribute is absent from the element.
                If cSVC.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SMSservice Then x.WriteAttributeString("PaySize2", CStr(Math.Round(cSVC.PaySize2, 2, MidpointRounding.AwayFromZero)))
                x.WriteAttributeString("OnetimePaymentType", CInt(cSVC.OnetimePaymentType))
                x.WriteAttributeString("PayAfterDay2", CInt(cSVC.PayAfterDay2))
                x.WriteAttributeString("DayOrMonth2", CInt(cSVC.DayOrMonth2))
                x.WriteAttributeString("PeriodLen", cSVC.PeriodLen)
                x.WriteAttributeString("ServiceFeeDate", cSVC.ServiceFeeDate)
                x.WriteAttributeString("ShutdownTime", DateToBinary(cSVC.ShutdownTime))
                x.WriteAttributeString("GetoutAfterPeriod", cSVC.GetoutAfterPeriod)
                x.WriteAttributeString("DisableIfNoMoney", Int(cSVC.DisableIfNoMoney))
                x.WriteAttributeString("DisableAfterPeriod", Int(cSVC.DisableAfterPeriod))
                x.WriteAttributeString("PaysLimit", cSVC.PaysLimit)
                x.WriteAttributeString("DisableOnStopClient", Int(cSVC.DisableOnStopClient))
                x.WriteAttributeString("BlockWithClient", Int(cSVC.BlockWithClient))
                x.WriteAttributeString("IsVisible", Int(cSVC.IsVisible))
                x.WriteAttributeString("CanOnlyDisable", Int(cSVC.CanOnlyDisable))
                x.WriteAttributeString("PayTime", CInt(cSVC.PayTime))
                x.WriteAttributeString("PartFee", Int(cSVC.PartFee))
                x.WriteAttributeString("FeeAfterNpays", cSVC.FeeAfterNpays)
                x.WriteAttributeString("AutoRecalculate", Int(cSVC.AutoRecalculate))
                x.WriteAttributeString("AfterDisablePrintToLog", Int(cSVC.AfterDisablePrintToLog))
                x.WriteAttributeString("OneStartPerClinet", Int(cSVC.OneStartPerClinet))
                x.WriteAttributeString("AddressList", Int(cSVC.AddressList))
                x.WriteAttributeString("SetInterfaceIP", Int(cSVC.SetInterfaceIP))
                x.WriteAttributeString("SMSafterStop", Int(cSVC.SMSafterStop))
                x.WriteAttributeString("SMStext", cSVC.SMStext.ArrToStr)

                'Пишем вспомагательные сервисы
                Dim tmpS As New Text.StringBuilder
                With cSVC
                    ' Walks RootService2 from the last index down, so the list is written
                    ' reversed: items a, b, c become "c,b,a" once TrimEnd removes the final comma,
                    ' and an empty list yields an empty attribute.
                    For i As Integer = .RootService2.Count - 1 To 0 Step -1
                        tmpS.Append(.RootService2(i) & ",")
                    Next
                End With
                x.WriteAttributeString("RootService", cSVC.RootService)
                x.WriteAttributeString("RootService2", tmpS.ToString.TrimEnd(","c))
                ' The builder is shared by all the lists below, so it must be cleared before each
                ' reuse; otherwise the next list would start with this one's text.
                tmpS.Length = 0

                x.WriteAttributeString("Tag", GenerateBASE64(cSVC.Tag))
                x.WriteAttributeString("PayIfClientStoped", Int(cSVC.PayIfClientStoped))

                ' скрипты для телнета
                x.WriteAttributeString("UseTelnet", Int(cSVC.UseTelnet))
                x.WriteAttributeString("TelnetConnection", cSVC.TelnetConnection)
                x.WriteAttributeString("OnCommands", cSVC.OnCommands)
                x.WriteAttributeString("OffCommands", cSVC.OffCommands)

                'Пишем настройки скриптов
                x.WriteAttributeString("UseScript", Int(cSVC.UseScript))
                x.WriteAttributeString("LinkedOnScriptGUID", cSVC.LinkedOnScriptGUID)
                x.WriteAttributeString("LinkedOffScriptGUID", cSVC.LinkedOffScriptGUID)

                'Пишем подключенные Пулы Адресов
                x.WriteAttributeString("UsePools", Int(cSVC.UsePools))
                x.WriteAttributeString("LinkedPoolGUID", cSVC.LinkedPoolGUID)
                x.WriteAttributeString("LinkedPoolGUID2", cSVC.LinkedPoolGUID2)

                ' пишем линкованные сервисы
                For Each itm In cSVC.LinkedGUIDs
                    ' Only values above 9999 are kept; for example, a list holding 500 and 12345
                    ' is written as "12345", and a list with nothing above 9999 gives an empty
                    ' attribute.
                    If itm > 9999 Then ' Предотвращение чтения старых GUID-только из оригинального места
                        tmpS.Append(itm & "||")
                    End If
                Next
                ' Kept items are joined by "||" and TrimEnd strips the trailing pipes, so 10001
                ' and 10002 give "10001||10002".
                x.WriteAttributeString("LinkedGUIDs", tmpS.ToString.TrimEnd("|"c))
                tmpS.Length = 0

                ' Same filter and "||" format as LinkedGUIDs, applied to LinkedToTiks.
                For Each itm In cSVC.LinkedToTiks
                    If itm > 9999 Then ' Предотвращение чтения старых TIK-ов из отдельного списка
                        tmpS.Append(itm & "||")
                    End If
                Next
                x.WriteAttributeString("LinkedToTiks", tmpS.ToString.TrimEnd("|"c))
                tmpS.Length = 0

                ' Same filter and "||" format again, applied to ServicesToDisable, followed by the
                ' same clearing of the builder.
                For Each itm In cSVC.ServicesToDisable
                    If itm > 9999 Then ' Предотвращение ошибок записи
                        tmpS.Append(itm & "||")
                    End If
                Next
                x.WriteAttributeString("ServicesToDisable", tmpS.ToString.TrimEnd("|"c))
                tmpS.Length = 0

                ' No later step in this function uses the builder; OtherData is built by direct
                ' concatenation.
                tmpS = Nothing

                ' Пишем остальные переменные
                x.WriteAttributeString("OtherData", cSVC.FriendlySpeed & "||" & cSVC.FriendlySpeedType & "||" & cSVC.FriendlyList & "||" & Int(cSVC.FriendlyInformer) & "||" & cSVC.FriendlyPeriod & "||" & cSVC.FriendlyMaxStartCount)

                ' OtherData above packs six Friendly values into one "||"-joined string with no
                ' field names, so their order is the only way to tell them apart. WriteEndElement
                ' then closes ServiceItem, which comes out as a self-closing element because it
                ' has no content.
                x.WriteEndElement()
                ' Flush pushes the writer's buffered output into ms; without it, the read below
                ' could miss the end of the element.
                x.Flush()

                Dim myStream As New System.IO.StreamReader(ms, Enc)
                ' Writing left the position at the end of the stream, where ReadToEnd would return
                ' nothing, so the stream is rewound first.
                ms.Position = 0
                Dim resul As String = ""
                ' The result looks like "    <ServiceItem ServiceName=... />", the element text
                ' with four spaces in front.
                resul = "    " & myStream.ReadToEnd()
                ' Closing the reader also closes ms, so the Close and Dispose calls on ms that
                ' follow have no further effect.
                myStream.Close()

                ms.Close()
                ms.Dispose()
                ms = Nothing

                Return resul

            Catch ex As Exception
                ' The error is logged rather than rethrown, and execution falls through to Return
                ' "", so an empty string signals failure to the caller.
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Генерирует строку XML для Settings.DenyListInfo
        ''' </summary>
        ''' <param name="dl">Правило запрета</param>
        ''' <returns>Строка XML для сохранения в файл</returns>
        ''' <remarks></remarks>
        Friend Function GetDenyXMLstring(dl As Settings.DenyListInfo) As String

            ' Same error handling as GetServiceXMLstring: any exception is logged and an empty
            ' string is returned.
            Try
                Dim ms As New System.IO.MemoryStream
                Dim x As New System.Xml.XmlTextWriter(ms, Enc)

                ' Пишем запись правила, все записываем как строки
                Dim tmpS As New Text.StringBuilder
                ' LinkedToTik is flattened before the element starts and, unlike the service
                ' lists, without any value filter; for example, 3 and 7 become "3||7" after
                ' TrimEnd.
                For Each itm In dl.LinkedToTik
                    tmpS.Append(itm & "||")
                Next

                x.WriteStartElement("DenyItem")
                x.WriteAttributeString("Name", dl.Name)
                x.WriteAttributeString("Enabled", Int(dl.Enabled))
                x.WriteAttributeString("AtAddr", dl.AtAddr)
                x.WriteAttributeString("AtType", CInt(dl.AtType))
                x.WriteAttributeString("ToAddr", dl.ToAddr)
                x.WriteAttributeString("ToType", CInt(dl.ToType))
                x.WriteAttributeString("AtPorts", dl.AtPorts)
                x.WriteAttributeString("ToPorts", dl.ToPorts)
                ' Several attribute names differ from the member names: AllowAction is saved as
                ' "Allow", Proto as "Protocol" and OtherAction as "Action", so anything reading
                ' this element must use the attribute names.
                x.WriteAttributeString("Allow", Int(dl.AllowAction))
                x.WriteAttributeString("GUID", dl.GUID)
                x.WriteAttributeString("Protocol", dl.Proto)
                x.WriteAttributeString("Action", dl.OtherAction)
                x.WriteAttributeString("LinkedToTik", tmpS.ToString.TrimEnd("|"c))

                x.WriteEndElement()
                x.Flush()

                Dim myStream As New System.IO.StreamReader(ms, Enc)
                ms.Position = 0
                Dim resul As String = ""
                resul = "    " & myStream.ReadToEnd()
                myStream.Close()

                ms.Close()
                ms.Dispose()
                ms = Nothing

                Return resul

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Генерирует строку XML для Settings.SMSCardsInfo
        ''' </summary>
        ''' <param name="CARD">СИМ-карта для сохранения</param>
        ''' <returns>Строка XML для сохранения в файл</returns>
        ''' <remarks></remarks>
        Friend Function GetSMScardXMLstring(CARD As SMSCardsInfo) As String
            ' Same error handling as the other functions: a failure is logged and an empty string
            ' is returned.
            Try

                Dim ms As New System.IO.MemoryStream
                Dim x As New System.Xml.XmlTextWriter(ms, Enc)

                ' Пишем запись карты, все записываем как строки
                x.WriteStartElement("SMSCardItem")
                x.WriteAttributeString("CardName", CARD.Name)
                x.WriteAttributeString("GUID", CARD.GUID)
                x.WriteAttributeString("SenderName", CARD.SenderName)
                x.WriteAttributeString("Ballance", CARD.Ballance)
                x.WriteAttributeString("PaySize", CARD.PaySize)
                x.WriteAttributeString("ID", CARD.ID)
                x.WriteAttributeString("CardType", CInt(CARD.CardType))
                ' Password, PinCode and Password2 go through Crp.Encrypt before writing, so the
                ' file holds what Crp.Encrypt returns rather than the values held by CARD.
                x.WriteAttributeString("Password", Crp.Encrypt(CARD.Password, False))
                x.WriteAttributeString("TikID", CARD.TikID)
                x.WriteAttributeString("USB_PORT", CARD.USB_PORT)
                x.WriteAttributeString("PinCode", Crp.Encrypt(CARD.PinCode, False))
                x.WriteAttributeString("Password2", Crp.Encrypt(CARD.Password2, False))
                x.WriteAttributeString("Active", Int(CARD.Active))
                x.WriteAttributeString("IsDefault", Int(CARD.IsDefault))
                x.WriteAttributeString("LastCheckAlive", DateToBinary(CARD.LastCheckAlive))
                x.WriteAttributeString("Channel", CARD.Channel)
                'Параметры HTTP-протокола
                x.WriteAttributeString("POST_Query", CARD.POST_Query)
                x.WriteAttributeString("UseBasicAuth", Int(CARD.UseBasicAuth))
                x.WriteAttributeString("HTTP_Basic_Login", CARD.HTTP_Basic_Login)
                x.WriteAttributeString("HTTP_Basic_Password", CARD.HTTP_Basic_Password)
                ' UserAgent and Content are saved under the prefixed names HTTP_UserAgent and
                ' HTTP_Content.
                x.WriteAttributeString("HTTP_UserAgent", CARD.UserAgent)
                x.WriteAttributeString("HTTP_Content", CInt(CARD.Content))
                x.WriteAttributeString("SuccessСondition", CARD.SuccessСondition)

                'Дополнительные заголовки HTTP
                Dim sb As New StringBuilder
                ' Each header becomes Name||Value followed by /\, and the trailing /\ is not
                ' trimmed. Headers Accept=text and X=1 give "Accept||text/\X||1/\", and a card
                ' with no headers gives an empty attribute.
                For Each HDR As SMSCardsInfo.HTTP_Header_Info In CARD.HTTP_Headers
                    sb.Append(HDR.Name & "||" & HDR.Value & "/\")
                Next
                x.WriteAttributeString("HTTP_Headers", sb.ToString)

                x.WriteEndElement()
                ' The flush, rewind and read-back steps work as in GetServiceXMLstring.
                x.Flush()

                Dim myStream As New System.IO.StreamReader(ms, Enc)
                ms.Position = 0
                Dim resul As String = ""
                resul = "    " & myStream.ReadToEnd()
                myStream.Close()

                ms.Close()
                ms.Dispose()
                ms = Nothing

                Return resul

            Catch ex As Exception
                ' A failure is logged, and the empty string returned below tells the caller that
                ' no element was produced.
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Генерирует строку XML для Core_Base.Plugin
        ''' </summary>
        ''' <param name="Plg">Плагин</param>
        ''' <returns>Строка XML для сохранения в файл</returns>
        ''' <remarks></remarks>
        Friend Function GetPluginXMLstring(Plg As Core_Base.Plugin) As String

            Try
                Dim ms As New System.IO.MemoryStream
                Dim x As New System.Xml.XmlTextWriter(ms, Enc)

                ' Пишем запись плагина, все записываем как строки
                x.WriteStartElement("PluginItem")
                x.WriteAttributeString("Name", Plg.Name)
                x.WriteAttributeString("ID", Plg.ID)
                x.WriteAttributeString("PluginType", CInt(Plg.PluginType))
                ' Enabled is passed as it is, with no Int conversion, unlike the numeric flags
                ' written by the other functions.
                x.WriteAttributeString("Enabled", Plg.Enabled)
                ' The icon has its own Try: a failure while encoding it is logged and writing goes
                ' on with Comment and PHP_Command, so a bad icon does not cost the whole plugin
                ' record.
                Try
                    x.WriteAttributeString("Icon", GenerateBASE64_2byte(Plg.PluginIcon))
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                x.WriteAttributeString("Comment", Plg.Comment)
                x.WriteAttributeString("PHP_Command", Plg.PHP_Command)

                x.WriteEndElement()
                x.Flush()

                ' The flush, rewind and read-back steps are the same as in the other functions,
                ' giving the element text with four leading spaces.
                Dim myStream As New System.IO.StreamReader(ms, Enc)
                ms.Position = 0
                Dim resul As String = ""
                resul = "    " & myStream.ReadToEnd()
                myStream.Close()

                ms.Close()
                ms.Dispose()
                ms = Nothing

                Return resul

            Catch ex As Exception
                ' Any other failure is logged and the function returns an empty string.
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

#End Region

    End Class

End Namespace
