Imports System.Threading
Imports System.Text
Namespace ZentaLia
Partial Friend Class SaveLoadCore3

#Region "Reserving"

    ''' <summary>
    ''' Serialises one reservation rule into a single ReservingItem element. Every property is
    ''' written as an attribute, even when empty, so the element always carries the same attribute
    ''' set.
    ''' </summary>
    Friend Function GetReservingXMLstring(Reserv As Settings.ReservingInfo) As String
        Try

            ' The writer targets an in-memory stream rather than a file, so the result can be
            ' returned as a string; the same Enc is used later to decode it.
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("ReservingItem")
            TFW.WriteAttributeString("GUID", Reserv.GUID)
            TFW.WriteAttributeString("Name", Reserv.Name)
            ' Boolean flags go through Int, so they are stored as numbers rather than as
            ' True/False text; readers of this XML must parse them the same way.
            TFW.WriteAttributeString("Enabled", Int(Reserv.Enabled))
            TFW.WriteAttributeString("MaxReservingDays", Reserv.MaxReservingDays)
            TFW.WriteAttributeString("MinReservingDays", Reserv.MinReservingDays)
            TFW.WriteAttributeString("ReservingCost", Reserv.ReservingCost)
            TFW.WriteAttributeString("StartAtFeeDate", Int(Reserv.StartAtFeeDate))
            TFW.WriteAttributeString("StartIfBlocked", Int(Reserv.StartIfBlocked))
            TFW.WriteAttributeString("CanSetStartDate", Int(Reserv.CanSetStartDate))
            TFW.WriteAttributeString("PaySize", Reserv.PaySize)
            TFW.WriteAttributeString("MaxStartsPerYear", Reserv.MaxStartsPerYear)
            TFW.WriteAttributeString("UsePools", Int(Reserv.UsePools))
            TFW.WriteAttributeString("LinkedPoolGUID", Reserv.LinkedPoolGUID)
            TFW.WriteAttributeString("LinkedPoolGUID2", Reserv.LinkedPoolGUID2)
            TFW.WriteAttributeString("UseTelnet", Int(Reserv.UseTelnet))
            TFW.WriteAttributeString("TelnetConnection", Reserv.TelnetConnection)
            TFW.WriteAttributeString("OnCommands", Reserv.OnCommands)
            TFW.WriteAttributeString("OffCommands", Reserv.OffCommands)
            TFW.WriteAttributeString("UseScript", Int(Reserv.UseScript))
            TFW.WriteAttributeString("LinkedOnScriptGUID", Reserv.LinkedOnScriptGUID)
            TFW.WriteAttributeString("LinkedOffScriptGUID", Reserv.LinkedOffScriptGUID)

            TFW.WriteEndElement()

            ' Flush is needed because XmlTextWriter buffers its output; without it the stream may
            ' still be empty when it is read back.
            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            ' After writing, the stream position sits at the end, so it must be reset to 0 or
            ' ReadToEnd would return an empty string.
            MemStream.Position = 0
            Dim XMLCode = ""
            ' The four leading spaces indent the fragment; GetParamFullXMLstring strips them again
            ' with TrimStart.
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ' Any failure, including in the writer, is logged and turned into an empty string
            ' instead of being thrown to the caller.
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

#End Region

    ''' <summary>
    ''' Builds the program-level settings as a bare list of attributes, with no enclosing element.
    ''' With Full set, it instead returns the complete wrapped document from GetParamFullXMLstring.
    ''' </summary>
    Friend Function GetParamXMLstring(Optional Full As Boolean = False) As String
        ' GetParamFullXMLstring calls back into this function with the default False, so the two
        ' calls do not loop.
        If Full = True Then
            Return GetParamFullXMLstring()
        Else
            Try
                Dim MemStream = New IO.MemoryStream
                Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

                ' MainSettings is only written when SLC.GetParamString returns a non-empty string,
                ' so an empty value leaves the attribute out entirely.
                Dim MainSettings As String = SLC.GetParamString

                ' No WriteStartElement precedes these calls, so the writer emits loose attributes,
                ' which the full variant places inside a Program tag.
                If MainSettings.Length > 0 Then TFW.WriteAttributeString("MainSettings", MainSettings)

                If MyParams.CardsDesignerInfo.Length > 0 Then TFW.WriteAttributeString("CardsDesignerInfo", MyParams.CardsDesignerInfo)

                ' SeriesComment entries are packed as Series||Comment followed by "/\", e.g. two
                ' entries (A, x) and (B, y) become "A||x/\B||y/\".
                Dim LinkerSB As New StringBuilder
                Dim sincounter As Integer

                For sincounter = 0 To MyParams.SeriesComment.Count - 1
                    LinkerSB.Append(MyParams.SeriesComment(sincounter).Series & "||" & MyParams.SeriesComment(sincounter).Comment & "/\")
                Next
                ' An empty collection produces an empty builder, so the SeriesComment attribute is
                ' omitted rather than written blank.
                If LinkerSB.ToString.Length > 0 Then TFW.WriteAttributeString("SeriesComment", LinkerSB.ToString)

                LinkerSB.Length = 0


                TFW.Flush()

                Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
                MemStream.Position = 0
                Dim XMLCode = ""
                XMLCode = "    " & MyTextReader.ReadToEnd()
                MyTextReader.Close()
                MemStream.Close()
                MemStream.Dispose()
                MemStream = Nothing
                Return XMLCode
            Catch ex As Exception
                ErrorToLog(ex)
                Return ""
            End Try
        End If

    End Function

    ''' <summary>
    ''' Wraps the attribute list from GetParamXMLstring into a Program element inside the root
    ''' element, producing a self-contained document string.
    ''' </summary>
    Private Function GetParamFullXMLstring() As String
        Try
            Dim SB As New System.Text.StringBuilder
            SB.Append("<MikroBill_config><Program ")
            ' TrimStart removes the four-space indent so the attributes follow "<Program "
            ' directly. If the inner call fails and returns "", the result is an empty Program
            ' element.
            SB.Append(GetParamXMLstring().TrimStart & "></Program></MikroBill_config>")

            Return SB.ToString

        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try
    End Function

#Region "Discount"

    ''' <summary>
    ''' Serialises one timely-payment discount rule into a DiscountItem element. The linked GUIDs
    ''' are flattened into a single delimited attribute.
    ''' </summary>
    Friend Function GetDiscountXMLstring(Discount As Settings.TimelyPaymentDiscountInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            ' Each linked GUID is followed by "||", so {g1, g2} becomes "g1||g2||" with a trailing
            ' separator; an empty list still writes an empty LinkedGUIDs attribute.
            Dim LinkerSB As New System.Text.StringBuilder
            For Each lngg In Discount.LinkedGUIDs
                LinkerSB.Append(lngg & "||")
            Next


            TFW.WriteStartElement("DiscountItem")
            TFW.WriteAttributeString("GUID", Discount.GUID)
            TFW.WriteAttributeString("DiscountStepSize", Discount.DiscountStepSize)
            TFW.WriteAttributeString("DiscountMinSize", Discount.DiscountMaxSize)
            TFW.WriteAttributeString("DiscountType", Discount.DiscountType)
            TFW.WriteAttributeString("LinkedGUIDs", LinkerSB.ToString)
            TFW.WriteAttributeString("UseDayDiscount", Int(Discount.UseDayDiscount))
            TFW.WriteAttributeString("SaveDiscountAtTariffChange", Int(Discount.SaveDiscountAtTariffChange))

            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try
    End Function

#End Region

#Region "MoneyAccount"

    ''' <summary>
    ''' Serialises a money account into a MoneyAccountItem element. Its scheduled payments are
    ''' packed into one ScheduledPays attribute.
    ''' </summary>
    Friend Function GetMoneyAccountXMLstring(MoneyAccount As Settings.MoneyAccountInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("MoneyAccountItem")
            TFW.WriteAttributeString("GUID", MoneyAccount.GUID)
            TFW.WriteAttributeString("Name", MoneyAccount.Name)
            TFW.WriteAttributeString("Comment", MoneyAccount.Comment)
            TFW.WriteAttributeString("Money", MoneyAccount.Money)
            TFW.WriteAttributeString("RecomendedPay", MoneyAccount.RecomendedPay)
            Dim ScheduledPays As New StringBuilder

            For i = 0 To MoneyAccount.ScheduledPaying.Count - 1
                ' The per-entry Try lets one faulty payment be logged and skipped without losing
                ' the rest. The whole entry string is built before Append runs, so a failure adds
                ' nothing partial.
                Try
                    Dim userscheduledpay = MoneyAccount.ScheduledPaying(i)
                    ' Empty slots in ScheduledPaying are skipped silently and leave no separator
                    ' behind.
                    If Not IsNothing(userscheduledpay) Then
                        With userscheduledpay
                            ScheduledPays.Append(DateToUNIXtime(.PayDate) & "**" & .PaySize _
                    & "**" & .Comment & "**" & .GUID & "**" & .PeriodType & "**" & Int(.IsSystemPayment) _
                    & "**" & .DstGUID & "**" & .PrevGUID & "**" & .SystemPayInitializer & "**" _
                    & .SystemPayAction & "**" & Int(.Part) & "**" & Int(.Changed) & "**" & Int(.ThisIsPersonalFee) & "**" & Int(.Locked) & "/*\")
                        End With
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try
            Next
            ' Unlike SeriesComment, this attribute is written even when there are no payments,
            ' giving ScheduledPays="".
            TFW.WriteAttributeString("ScheduledPays", ScheduledPays.ToString)
            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            ' This function returns Nothing on failure, not "", so callers concatenating or
            ' measuring the result must handle a null string.
            Return Nothing
        End Try
    End Function

#End Region

#Region "Bonus"

    ''' <summary>
    ''' Serialises a payment bonus rule into a BonusItem element. Linked GUIDs are packed the same
    ''' trailing-"||" way as in GetDiscountXMLstring.
    ''' </summary>
    Friend Function GetPayBonusXMLstring(Bonus As Settings.BonusInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            Dim LinkerSB As New System.Text.StringBuilder
            For Each lngg In Bonus.LinkedGUIDs
                LinkerSB.Append(lngg & "||")
            Next


            TFW.WriteStartElement("BonusItem")
            TFW.WriteAttributeString("GUID", Bonus.GUID)
            TFW.WriteAttributeString("PaySize", Bonus.PaySize)
            TFW.WriteAttributeString("BonusSize", Bonus.BonusSize)
            TFW.WriteAttributeString("BonusType", Bonus.BonusType)
            TFW.WriteAttributeString("BonusSizeType", Bonus.BonusSizeType)
            TFW.WriteAttributeString("LinkedGUIDs", LinkerSB.ToString)

            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try
    End Function


#End Region

#Region "NetMaster"

    ''' <summary>
    ''' Serialises a network-activity master account into a NetMasterItem element. The name, contact
    ''' and login fields pass through Crp.Encrypt before being written.
    ''' </summary>
    Friend Function GetNetActivityMasterXMLstring(NetActivityMaster As Settings.NetActivityMasterInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("NetMasterItem")
            TFW.WriteAttributeString("GUID", NetActivityMaster.GUID)
            ' Name, SecondName, ThirdName, Login, Password, Tel and Email all go through
            ' Crp.Encrypt with False, so the loader must apply the matching reverse call to these
            ' same attributes.
            TFW.WriteAttributeString("Name", Crp.Encrypt(NetActivityMaster.Name, False))
            TFW.WriteAttributeString("SecondName", Crp.Encrypt(NetActivityMaster.SecondName, False))
            TFW.WriteAttributeString("ThirdName", Crp.Encrypt(NetActivityMaster.ThirdName, False))
            TFW.WriteAttributeString("Login", Crp.Encrypt(NetActivityMaster.Login, False))
            TFW.WriteAttributeString("Password", Crp.Encrypt(NetActivityMaster.Password, False))
            TFW.WriteAttributeString("Enabled", Int(NetActivityMaster.Enabled))
            TFW.WriteAttributeString("Tel", Crp.Encrypt(NetActivityMaster.Tel, False))
            ' Comment, GUID and Enabled are written as they are, without Crp.Encrypt.
            TFW.WriteAttributeString("Comment", NetActivityMaster.Comment)
            TFW.WriteAttributeString("Email", Crp.Encrypt(NetActivityMaster.Email, False))

            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the same fields as GetNetActivityMasterXMLstring under a MasterItem element, with the
    ''' same encrypted set, plus two extra attributes.
    ''' </summary>
    Friend Function GetTicketMasterXMLstring(TicketMaster As Settings.MasterInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("MasterItem")
            TFW.WriteAttributeString("GUID", TicketMaster.GUID)
            TFW.WriteAttributeString("Name", Crp.Encrypt(TicketMaster.Name, False))
            TFW.WriteAttributeString("SecondName", Crp.Encrypt(TicketMaster.SecondName, False))
            TFW.WriteAttributeString("ThirdName", Crp.Encrypt(TicketMaster.ThirdName, False))
            TFW.WriteAttributeString("Login", Crp.Encrypt(TicketMaster.Login, False))
            TFW.WriteAttributeString("Password", Crp.Encrypt(TicketMaster.Password, False))
            TFW.WriteAttributeString("Enabled", Int(TicketMaster.Enabled))
            TFW.WriteAttributeString("Tel", Crp.Encrypt(TicketMaster.Tel, False))
            TFW.WriteAttributeString("Comment", TicketMaster.Comment)
            TFW.WriteAttributeString("Email", Crp.Encrypt(TicketMaster.Email, False))
            ' CreateLinkedUser and CreateLinkedCashier are written without Int, unlike Enabled, so
            ' their text comes from the values' own string conversion.
            TFW.WriteAttributeString("CreateLinkedUser", TicketMaster.CreateLinkedUser)
            TFW.WriteAttributeString("CreateLinkedCashier", TicketMaster.CreateLinkedCashier)

            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Shortcut"

    ''' <summary>
    ''' Serialises a shortcut definition into a ShortcutItem element, covering command, file, icon
    ''' and HTTP request details. The HTTP headers are packed into one attribute.
    ''' </summary>
    Friend Function GetShortcutXMLstring(Shortcut As Settings.ShortcutInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("ShortcutItem")
            TFW.WriteAttributeString("GUID", Shortcut.GUID)
            TFW.WriteAttributeString("Name", Shortcut.Name)
            TFW.WriteAttributeString("ShortcutType", Shortcut.ShortcutType)
            TFW.WriteAttributeString("Command", Shortcut.Command)
            TFW.WriteAttributeString("LinkedObject", Shortcut.LinkedObject)
            TFW.WriteAttributeString("FileName", Shortcut.FileName)
            TFW.WriteAttributeString("CRC", Shortcut.CRC)
            TFW.WriteAttributeString("ShortcutKeys", Shortcut.ShortcutKeys)
            TFW.WriteAttributeString("IconID", Shortcut.IconID)
            TFW.WriteAttributeString("POST_Query", Shortcut.POST_Query)
            TFW.WriteAttributeString("UseBasicAuth", Int(Shortcut.UseBasicAuth))
            TFW.WriteAttributeString("HTTP_Basic_Login", Shortcut.HTTP_Basic_Login)
            TFW.WriteAttributeString("HTTP_Basic_Password", Shortcut.HTTP_Basic_Password)
            ' The attribute names HTTP_UserAgent and HTTP_Content differ from the property names
            ' UserAgent and Content, so a reader must map them back by these names.
            TFW.WriteAttributeString("HTTP_UserAgent", Shortcut.UserAgent)
            TFW.WriteAttributeString("HTTP_Content", Shortcut.Content)

            ' Headers use the same layout as SeriesComment: Name||Value followed by "/\" per
            ' header, e.g. "Accept||text/html/\".
            Dim ShortcutHeadersStrBuild As New System.Text.StringBuilder()

            For Each Item In Shortcut.HTTP_Headers
                ShortcutHeadersStrBuild.Append(Item.Name & "||" & Item.Value & "/\")
            Next

            TFW.WriteAttributeString("HTTP_Headers", ShortcutHeadersStrBuild.ToString)

            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region "_Fields"

    ''' <summary>
    ''' Serialises a custom field definition into a FieldItem element. ParentArray is only written
    ''' when present.
    ''' </summary>
    Friend Function GetFieldXMLstring(Field As Settings.Fields) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("FieldItem")
            TFW.WriteAttributeString("GUID", Field.GUID)
            TFW.WriteAttributeString("FieldName", Field.FieldName)
            TFW.WriteAttributeString("FieldType", Field.FieldType)
            ' A Nothing or zero-length ParentArray leaves the attribute out, rather than writing
            ' an empty value.
            If Not IsNothing(Field.ParentArray) Then
                If Field.ParentArray.Length > 0 Then
                    ' Join places "||" between items and TrimEnd then strips trailing pipes:
                    ' {"a","b"} gives "a||b", while {"a",""} gives "a||" and is trimmed to "a". It
                    ' would also strip pipes ending the last item's own text.
                    TFW.WriteAttributeString("ParentArray", String.Join("||", Field.ParentArray).TrimEnd("|"c))
                End If
            End If
            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region "_User_Statuses"

    ''' <summary>
    ''' Serialises a user status into a StatusItem element holding its GUID, display name and colour
    ''' value.
    ''' </summary>
    Friend Function GetStatusXMLstring(Status As Settings.UsersStatusesInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("StatusItem")
            TFW.WriteAttributeString("GUID", Status.GUID)
            TFW.WriteAttributeString("StatusName", Status.StatusName)
            TFW.WriteAttributeString("StatusColor", Status.StatusColor)
            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Serialises a Telnet or SSH connection profile into a TelnetItem element. Only the password
    ''' goes through Crp.Encrypt.
    ''' </summary>
    Friend Function GetTelnetConnectionXMLstring(MyTelnetConnections As Settings.TelnetConnectionInfo) As String
        Try
            Dim MemStream = New IO.MemoryStream
            Dim TFW As New Xml.XmlTextWriter(MemStream, Enc)

            TFW.WriteStartElement("TelnetItem")
            TFW.WriteAttributeString("GUID", MyTelnetConnections.GUID)
            TFW.WriteAttributeString("Name", MyTelnetConnections.Name)
            TFW.WriteAttributeString("IP", MyTelnetConnections.IP)
            TFW.WriteAttributeString("Port", MyTelnetConnections.Port)
            TFW.WriteAttributeString("Login", MyTelnetConnections.Login)
            ' Login is written as it is, while Pass goes through Crp.Encrypt with False, matching
            ' the master-account functions.
            TFW.WriteAttributeString("Pass", Crp.Encrypt(MyTelnetConnections.Pass, False))
            TFW.WriteAttributeString("Timeout", MyTelnetConnections.Timeout)
            TFW.WriteAttributeString("Comment", MyTelnetConnections.Comment)
            ' Enabled, Connected and IsSSH are converted with Int, like the flags in the other
            ' item functions.
            TFW.WriteAttributeString("Enabled", Int(MyTelnetConnections.Enabled))
            TFW.WriteAttributeString("Connected", Int(MyTelnetConnections.Connected))
            TFW.WriteAttributeString("IsSSH", Int(MyTelnetConnections.IsSSH))
            TFW.WriteEndElement()

            TFW.Flush()

            Dim MyTextReader = New IO.StreamReader(MemStream, Enc)
            MemStream.Position = 0
            Dim XMLCode = ""
            XMLCode = "    " & MyTextReader.ReadToEnd()
            MyTextReader.Close()
            MemStream.Close()
            MemStream.Dispose()
            MemStream = Nothing
            Return XMLCode
        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try
    End Function


End Class
End Namespace
