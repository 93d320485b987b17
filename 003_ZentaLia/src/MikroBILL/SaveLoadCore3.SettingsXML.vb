' Turns single settings records and the main program parameters into XML text: DelayedFeeInfo,
' group names, ReservingInfo, TimelyPaymentDiscountInfo, MoneyAccountInfo, BonusInfo and
' NetActivityMasterInfo. Every method follows one pattern. An XmlTextWriter writes into a
' MemoryStream using the shared encoding Enc, the writer is flushed, the stream is rewound and
' read back with the same Enc, and the text is returned with four leading spaces. List-valued
' properties are packed into a single attribute with custom separators instead of child elements.
' Failures go to ErrorToLog, and the method returns an empty string or Nothing instead of
' throwing.
Imports System.IO
Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore3
    '--------------------------------------------------------------
    Friend Function GetDelayedPayXMLstring(ByVal DelayedPay As Settings.DelayedFeeInfo) As String
        ' Builds one DelayedPayItem element with no content, so the writer closes it as a
        ' self-closing tag. Boolean properties pass through Int, so True is written as -1 and
        ' False as 0. Other values become text through implicit conversion, so numbers follow the
        ' current culture's formatting. Example: Enabled=True and DelayedFeeAddDays=3 give
        ' Enabled="-1" DelayedFeeAddDays="3".
        Try
            Dim Stream = New MemoryStream
            ' The writer targets memory only; nothing is written to disk here.
            Dim XW = New XmlTextWriter(Stream, Enc)
            XW.WriteStartElement("DelayedPayItem")
            XW.WriteAttributeString("GUID", DelayedPay.GUID)
            XW.WriteAttributeString("Enabled", Int(DelayedPay.Enabled))
            XW.WriteAttributeString("DelayedFeeName", DelayedPay.Name)
            XW.WriteAttributeString("DelayedFeeAddDays", DelayedPay.DelayedFeeAddDays)
            XW.WriteAttributeString("DelayedFeeAddMoney", DelayedPay.DelayedFeeAddMoney)
            XW.WriteAttributeString("DelayedFeeCost", DelayedPay.DelayedFeeCost)
            XW.WriteAttributeString("DelayedFeeLen", DelayedPay.DelayedFeeLen)
            XW.WriteAttributeString("DelayedFeeLenAsTariffFee", Int(DelayedPay.DelayedFeeLenAsTariffFee))
            XW.WriteAttributeString("IfPayLarger", Int(DelayedPay.IfPayLarger))
            XW.WriteAttributeString("DelayedFeeOnlyOneInMonth", DelayedPay.DelayedFeeOnlyOneInMonth)
            XW.WriteAttributeString("CashFromDays", Int(DelayedPay.CashFromDays))
            XW.WriteAttributeString("CashFromDaysMin", DelayedPay.CashFromDaysMin)
            XW.WriteAttributeString("AsTarifCost", Int(DelayedPay.AsTarifCost))
            XW.WriteAttributeString("MaxAutoSumm", DelayedPay.MaxAutoSumm)
            XW.WriteAttributeString("AutoFinish", Int(DelayedPay.AutoFinish))
            XW.WriteAttributeString("FastReturn_NoFee", Int(DelayedPay.FastReturn_NoFee))
            XW.WriteAttributeString("FastReturn_NoFee_Size", DelayedPay.FastReturn_NoFee_Size)
            XW.WriteAttributeString("AutoEndIfClientStoped", Int(DelayedPay.AutoEndIfClientStoped))
            XW.WriteAttributeString("UseCreditLimit", Int(DelayedPay.UseCreditLimit))
            XW.WriteAttributeString("UseTelnet", Int(DelayedPay.UseTelnet))
            XW.WriteAttributeString("TelnetConnection", DelayedPay.TelnetConnection)
            XW.WriteAttributeString("OnCommands", DelayedPay.OnCommands)
            XW.WriteAttributeString("OffCommands", DelayedPay.OffCommands)
            XW.WriteAttributeString("UseScript", Int(DelayedPay.UseScript))
            XW.WriteAttributeString("LinkedOnScriptGUID", DelayedPay.LinkedOnScriptGUID)
            XW.WriteAttributeString("LinkedOffScriptGUID", DelayedPay.LinkedOffScriptGUID)
            XW.WriteEndElement()
            ' XmlTextWriter buffers its output, so without this Flush the MemoryStream could be
            ' empty or cut short when it is read back.
            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            ' Writing leaves the stream positioned at its end, so ReadToEnd would return an empty
            ' string without this rewind. Creating the reader first is harmless because it has not
            ' read anything yet.
            Stream.Position = 0
            Dim StrData As String = ""
            ' The result looks like "    <DelayedPayItem GUID=... />", a single line prefixed with
            ' four spaces of indentation.
            StrData = "    " + tmpSW.ReadToEnd
            ' Closing the StreamReader also closes the MemoryStream underneath, so the Close and
            ' Dispose calls that follow act on an already closed stream and do nothing further.
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            ' Any failure is logged and control falls through to return an empty string, so the
            ' caller gets "" instead of an exception.
            Call ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    '--------------------------------------------------------------------
    Friend Function GetTrafInspGroupXMLstring(ByVal TIG As String) As String
        ' Wraps one group name as the GroupName attribute of a TIGroupItem element. For example,
        ' "Main" becomes "    <TIGroupItem GroupName="Main" />". The writer escapes characters
        ' such as & and quotes in the name.
        Try
            Dim Stream = New MemoryStream
            Dim XW = New XmlTextWriter(Stream, Enc)
            XW.WriteStartElement("TIGroupItem")
            XW.WriteAttributeString("GroupName", TIG)
            XW.WriteEndElement()
            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            Stream.Position = 0
            Dim StrData As String = ""
            StrData = "    " + tmpSW.ReadToEnd
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    '--------------------------------------------------------------------
    Friend Function GetReservingXMLstring(ByVal Reserv As Settings.ReservingInfo) As String
        ' Same conventions as the delayed-pay item. Every attribute is written regardless of the
        ' flags, so LinkedPoolGUID and LinkedPoolGUID2 appear even when UsePools is False, and
        ' Telnet and script fields appear even when their Use flags are off.
        Try
            Dim Stream = New MemoryStream
            Dim XW = New XmlTextWriter(Stream, Enc)
            XW.WriteStartElement("ReservingItem")
            XW.WriteAttributeString("GUID", Reserv.GUID)
            XW.WriteAttributeString("Name", Reserv.Name)
            XW.WriteAttributeString("Enabled", Int(Reserv.Enabled))
            XW.WriteAttributeString("MaxReservingDays", Reserv.MaxReservingDays)
            XW.WriteAttributeString("MinReservingDays", Reserv.MinReservingDays)
            XW.WriteAttributeString("ReservingCost", Reserv.ReservingCost)
            XW.WriteAttributeString("StartAtFeeDate", Int(Reserv.StartAtFeeDate))
            XW.WriteAttributeString("StartIfBlocked", Int(Reserv.StartIfBlocked))
            XW.WriteAttributeString("CanSetStartDate", Int(Reserv.CanSetStartDate))
            XW.WriteAttributeString("PaySize", Reserv.PaySize)
            XW.WriteAttributeString("MaxStartsPerYear", Reserv.MaxStartsPerYear)
            XW.WriteAttributeString("UsePools", Int(Reserv.UsePools))
            XW.WriteAttributeString("LinkedPoolGUID", Reserv.LinkedPoolGUID)
            XW.WriteAttributeString("LinkedPoolGUID2", Reserv.LinkedPoolGUID2)
            XW.WriteAttributeString("UseTelnet", Int(Reserv.UseTelnet))
            XW.WriteAttributeString("TelnetConnection", Reserv.TelnetConnection)
            XW.WriteAttributeString("OnCommands", Reserv.OnCommands)
            XW.WriteAttributeString("OffCommands", Reserv.OffCommands)
            XW.WriteAttributeString("UseScript", Int(Reserv.UseScript))
            XW.WriteAttributeString("LinkedOnScriptGUID", Reserv.LinkedOnScriptGUID)
            XW.WriteAttributeString("LinkedOffScriptGUID", Reserv.LinkedOffScriptGUID)
            XW.WriteEndElement()
            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            Stream.Position = 0
            Dim StrData As String = ""
            StrData = "    " + tmpSW.ReadToEnd
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    '-----------------------------------------------------------------
    Friend Function GetParamXMLstring(Optional ByVal Full As Boolean = False) As String
        ' With Full=True the work is delegated to GetParamFullXMLstring, which calls back here
        ' with False. The False path never recurses, so the pair ends after one round trip.
        If Full Then
            Return GetParamFullXMLstring()
        End If
        Try
            ' No start element is written, so the output is bare name="value" attribute text.
            ' GetParamFullXMLstring relies on this when it places the text inside a Program tag.
            Dim Stream = New MemoryStream
            Dim XW = New XmlTextWriter(Stream, Enc)
            Dim ParamStr As String = SLC.GetParamString
            ' Empty values produce no attribute at all, unlike the record methods, which always
            ' write every attribute.
            If ParamStr.Length > 0 Then XW.WriteAttributeString("MainSettings", ParamStr)
            If MyParams.CardsDesignerInfo.Length > 0 Then XW.WriteAttributeString("CardsDesignerInfo", MyParams.CardsDesignerInfo)

            Dim tmpSBuilder As New Text.StringBuilder
            ' Each entry is appended as Series||Comment/\. For example, two entries give
            ' "S1||c1/\S2||c2/\", and a reader has to split first on /\ and then on ||.
            For i As Integer = 0 To MyParams.SeriesComment.Count - 1
                tmpSBuilder.Append(MyParams.SeriesComment(i).Series & "||" & MyParams.SeriesComment(i).Comment & "/\")
            Next
            ' The SeriesComment attribute is left out when the list is empty.
            If tmpSBuilder.ToString.Length > 0 Then XW.WriteAttributeString("SeriesComment", tmpSBuilder.ToString)
            tmpSBuilder.Length = 0

            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            Stream.Position = 0
            Dim StrData As String = ""
            ' When all three attributes were skipped, the result is just the four indentation
            ' spaces.
            StrData = "    " + tmpSW.ReadToEnd
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    '________________________________________________________________
    Private Function GetParamFullXMLstring() As String
        Try
            Dim tmpSB As New Text.StringBuilder
            ' Example: the fragment "    MainSettings="x"" is trimmed and becomes
            ' <MikroBill_config><Program MainSettings="x"></Program></MikroBill_config>. With no
            ' attributes the result is <Program ></Program> inside the root.
            tmpSB.Append("<MikroBill_config><Program ")
            ' TrimStart removes the four-space indent, so exactly one space separates Program from
            ' the first attribute. If the inner call failed it has already logged the error and
            ' returned "", and only the empty tag is produced.
            tmpSB.Append(GetParamXMLstring(False).TrimStart + "></Program></MikroBill_config>")
            Return tmpSB.ToString
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    '____________________________________________
    Friend Function GetDiscountXMLstring(ByVal Discount As Settings.TimelyPaymentDiscountInfo) As String
        Try
            Dim Stream = New MemoryStream
            Dim XW = New XmlTextWriter(Stream, Enc)
            Dim tmpSB As New Text.StringBuilder
            ' Each linked GUID is followed by "||", so {A, B} gives "A||B||" with a trailing
            ' separator. An empty list gives "", and the LinkedGUIDs attribute is still written.
            For Each pGUID In Discount.LinkedGUIDs
                tmpSB.Append(pGUID & "||")
            Next

            XW.WriteStartElement("DiscountItem")
            XW.WriteAttributeString("GUID", Discount.GUID)
            XW.WriteAttributeString("DiscountStepSize", Discount.DiscountStepSize)
            XW.WriteAttributeString("DiscountMinSize", Discount.DiscountMaxSize)
            XW.WriteAttributeString("DiscountType", Discount.DiscountType)
            XW.WriteAttributeString("LinkedGUIDs", tmpSB.ToString)
            ' Flags are written as -1 or 0 via Int.
            XW.WriteAttributeString("UseDayDiscount", Int(Discount.UseDayDiscount))
            XW.WriteAttributeString("SaveDiscountAtTariffChange", Int(Discount.SaveDiscountAtTariffChange))
            XW.WriteEndElement()
            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            Stream.Position = 0
            Dim StrData As String = ""
            StrData = "    " + tmpSW.ReadToEnd
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    '____________________________________________
    Friend Function GetMoneyAccountXMLstring(ByVal MoneyAccount As Settings.MoneyAccountInfo) As String
        ' Builds one MoneyAccountItem. Money, Credit and RecomendedPay are converted to text
        ' implicitly, so they follow current-culture number formatting.
        Try
            Dim Stream = New MemoryStream
            Dim XW = New XmlTextWriter(Stream, Enc)
            XW.WriteStartElement("MoneyAccountItem")

            XW.WriteAttributeString("GUID", MoneyAccount.GUID)
            XW.WriteAttributeString("Name", MoneyAccount.Name)
            XW.WriteAttributeString("Comment", MoneyAccount.Comment)
            XW.WriteAttributeString("Money", MoneyAccount.Money)
            XW.WriteAttributeString("Credit", MoneyAccount.Credit)
            XW.WriteAttributeString("RecomendedPay", MoneyAccount.RecomendedPay)


            Dim tmpSB As New Text.StringBuilder
            For i As Integer = 0 To MoneyAccount.ScheduledPaying.Count - 1
                ' The per-item Try means a record that throws is logged and left out while the
                ' remaining records are still written. Entries that are Nothing are skipped
                ' silently.
                Try
                    Dim TMP = MoneyAccount.ScheduledPaying(i)
                    If Not IsNothing(TMP) Then
                        With TMP
                            tmpSB.Append(DateToUNIXtime(.PayDate) & "**" & .PaySize & "**" & .Comment & "**" & .GUID & "**" & .PeriodType & "**" & Int(.IsSystemPayment) & "**" & .DstGUID & "**" & .PrevGUID & "**" & .SystemPayInitializer & "**" & .SystemPayAction & "**" & Int(.Part) & "**" & Int(.Changed) & "**" & Int(.ThisIsPersonalFee) & "**" & Int(.Locked) & "/*\")
                        End With
                    End If
                Catch ex As Exception
                    Call ErrorToLog(ex, "", True, False, False)
                End Try
            Next
            ' This attribute is written even when there are no payments, in which case its value
            ' is "".
            XW.WriteAttributeString("ScheduledPays", tmpSB.ToString)

            XW.WriteEndElement()
            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            Stream.Position = 0
            Dim StrData As String = ""
            StrData = "    " + tmpSW.ReadToEnd
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
            ' On failure this returns Nothing rather than "". Callers that use string members on
            ' the result have to check for it.
            Return Nothing
        End Try
    End Function
    '----------------------------------------------------------------------------
    '#################################################################
    Friend Function GetPayBonusXMLstring(ByVal Bonus As Settings.BonusInfo) As String
        Try
            Dim Stream = New MemoryStream
            Dim XW = New XmlTextWriter(Stream, Enc)

            Dim tmpSB As New Text.StringBuilder
            ' Linked GUIDs are packed the same way as for discounts: each is followed by "||", and
            ' an empty list gives "".
            For Each pGUID In Bonus.LinkedGUIDs
                tmpSB.Append(pGUID & "||")
            Next

            ' Builds one BonusItem. PaySize and BonusSize are converted to text implicitly, and
            ' the type fields are written as given.
            XW.WriteStartElement("BonusItem")
            XW.WriteAttributeString("GUID", Bonus.GUID)
            XW.WriteAttributeString("PaySize", Bonus.PaySize)
            XW.WriteAttributeString("BonusSize", Bonus.BonusSize)
            XW.WriteAttributeString("BonusType", Bonus.BonusType)
            XW.WriteAttributeString("BonusSizeType", Bonus.BonusSizeType)
            XW.WriteAttributeString("LinkedGUIDs", tmpSB.ToString)
            XW.WriteEndElement()
            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            Stream.Position = 0
            Dim StrData As String = ""
            StrData = "    " + tmpSW.ReadToEnd
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    '--------------------------------------------------------------------
    '#################################################################
    Friend Function GetNetActivityMasterXMLstring(ByVal NetActivityMaster As Settings.NetActivityMasterInfo) As String
        Try
            Dim Stream = New MemoryStream
            Dim XW = New XmlTextWriter(Stream, Enc)
            XW.WriteStartElement("NetMasterItem")
            XW.WriteAttributeString("GUID", NetActivityMaster.GUID)
            ' Name, SecondName, ThirdName, Login, Password, Tel and Email pass through Crp.Encrypt
            ' with False before being written. GUID, Enabled and Comment are written as given.
            XW.WriteAttributeString("Name", Crp.Encrypt(NetActivityMaster.Name, False))
            XW.WriteAttributeString("SecondName", Crp.Encrypt(NetActivityMaster.SecondName, False))
            XW.WriteAttributeString("ThirdName", Crp.Encrypt(NetActivityMaster.ThirdName, False))
            XW.WriteAttributeString("Login", Crp.Encrypt(NetActivityMaster.Login, False))
            XW.WriteAttributeString("Password", Crp.Encrypt(NetActivityMaster.Password, False))
            XW.WriteAttributeString("Enabled", Int(NetActivityMaster.Enabled))
            XW.WriteAttributeString("Tel", Crp.Encrypt(NetActivityMaster.Tel, False))
            XW.WriteAttributeString("Comment", NetActivityMaster.Comment)
            XW.WriteAttributeString("Email", Crp.Encrypt(NetActivityMaster.Email, False))

            XW.WriteEndElement()
            XW.Flush()
            Dim tmpSW As StreamReader = New StreamReader(Stream, Enc)
            Stream.Position = 0
            Dim StrData As String = ""
            StrData = "    " + tmpSW.ReadToEnd
            tmpSW.Close()
            Stream.Close()
            Stream.Dispose()
            Stream = Nothing
            Return StrData
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
            ' Like the money-account method, this returns Nothing rather than "" on failure.
            Return Nothing
        End Try
    End Function
End Class
End Namespace
