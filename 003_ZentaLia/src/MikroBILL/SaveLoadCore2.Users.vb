' Turns stored user records into User objects and reads a contact list into the settings. Both
' GetUserFromXML overloads collect six named attributes as strings and pass them to
' SLC.CreateUserFromString. When Ver is 10 or more, they then replace the password with the
' decrypted CryptoPass attribute. A user is returned only if its ActiveState, Autorize, Billing,
' DayTrafLimits, MonthTrafLimits and PersonalInfo are all set; otherwise, or after an exception
' logged through Core_Base.ErrorToLog, the caller gets Nothing. GetContactsFromString appends
' field pairs to MyParams.Contacts.
Namespace ZentaLia
Partial Class SaveLoadCore2
    'Создание объекта пользователя на основе строки XML входных данных
    Public Function GetUserFromXML(ByVal XML As String, Optional ByVal NoAddUsrToTarifArray As Boolean = False) As User
        Try
            Dim XL As New Xml.XmlDocument
            XL.LoadXml(XML)
            Dim AutorizeString As String = ""
            Dim BillingString As String = ""
            Dim MontlyTrafString As String = ""
            Dim DayTrafString As String = ""
            Dim PersInfString As String = ""
            Dim TimeBillingString As String = ""
            ' Attributes are read from the document's first child, so the user element must be the
            ' first node in the string; a missing attribute leaves its string empty instead of
            ' failing.
            If Not IsNothing(XL.FirstChild.Attributes("Autorize")) Then AutorizeString = XL.FirstChild.Attributes("Autorize").Value
            If Not IsNothing(XL.FirstChild.Attributes("Billing")) Then BillingString = XL.FirstChild.Attributes("Billing").Value
            If Not IsNothing(XL.FirstChild.Attributes("MonthTrafLimits")) Then MontlyTrafString = XL.FirstChild.Attributes("MonthTrafLimits").Value
            If Not IsNothing(XL.FirstChild.Attributes("DayTrafLimits")) Then DayTrafString = XL.FirstChild.Attributes("DayTrafLimits").Value
            If Not IsNothing(XL.FirstChild.Attributes("PersonalInfo")) Then PersInfString = XL.FirstChild.Attributes("PersonalInfo").Value
            If Not IsNothing(XL.FirstChild.Attributes("TimeBillingData")) Then TimeBillingString = XL.FirstChild.Attributes("TimeBillingData").Value
            ' No CFG_VER argument is passed here, and this overload has no counterpart to the
            ' MinusOnPrevPay reset done by the node overload.
            Dim U As User = SLC.CreateUserFromString(AutorizeString, BillingString, MontlyTrafString, DayTrafString, PersInfString, TimeBillingString, CStr(Ver), NoAddUsrToTarifArray)
            ' Here CryptoPass is optional: if it is absent, the password produced from the
            ' Autorize string is kept.
            If Not IsNothing(XL.FirstChild.Attributes("CryptoPass")) AndAlso Ver >= 10 Then U.Autorize.Pass = Crp.Decrypt(XL.FirstChild.Attributes("CryptoPass").Value)
            If Not IsNothing(U.ActiveState) And Not IsNothing(U.Autorize) And Not IsNothing(U.Billing) And Not IsNothing(U.DayTrafLimits) And Not IsNothing(U.MonthTrafLimits) And Not IsNothing(U.PersonalInfo) Then
                Return U
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    'Создание объекта пользователя из XML ноды
    Public Function GetUserFromXML(ByVal USR_Node As Xml.XmlNode, Optional ByVal NoAddUsrToTarifArray As Boolean = False, Optional ByVal CFG_VER As Integer = 101) As User
        Try
            Dim AutorizeString As String = ""
            Dim BillingString As String = ""
            Dim MontlyTrafString As String = ""
            Dim DayTrafString As String = ""
            Dim PersInfString As String = ""
            Dim TimeBillingString As String = ""
            If Not IsNothing(USR_Node.Attributes("Autorize")) Then AutorizeString = USR_Node.Attributes("Autorize").Value
            If Not IsNothing(USR_Node.Attributes("Billing")) Then BillingString = USR_Node.Attributes("Billing").Value
            If Not IsNothing(USR_Node.Attributes("MonthTrafLimits")) Then MontlyTrafString = USR_Node.Attributes("MonthTrafLimits").Value
            If Not IsNothing(USR_Node.Attributes("DayTrafLimits")) Then DayTrafString = USR_Node.Attributes("DayTrafLimits").Value
            If Not IsNothing(USR_Node.Attributes("PersonalInfo")) Then PersInfString = USR_Node.Attributes("PersonalInfo").Value
            If Not IsNothing(USR_Node.Attributes("TimeBillingData")) Then TimeBillingString = USR_Node.Attributes("TimeBillingData").Value
            Dim U As User = SLC.CreateUserFromString(AutorizeString, BillingString, MontlyTrafString, DayTrafString, PersInfString, TimeBillingString, CStr(Ver), NoAddUsrToTarifArray, CFG_VER)
            ' A Nothing result ends processing before any property of the user is touched.
            If IsNothing(U) Then Return Nothing
            If Ver >= 10 Then U.Autorize.Pass = Crp.Decrypt(USR_Node.Attributes("CryptoPass").Value)
            ' For configurations older than version 5, MinusOnPrevPay is forced off whatever the
            ' Billing string produced; for example, CFG_VER 4 yields False, while 5 or the default
            ' 101 keeps the parsed value.
            If CFG_VER < 5 Then
                U.Billing.MinusOnPrevPay = False
            End If
            If Not IsNothing(U.ActiveState) And Not IsNothing(U.Autorize) And Not IsNothing(U.Billing) And Not IsNothing(U.DayTrafLimits) And Not IsNothing(U.MonthTrafLimits) And Not IsNothing(U.PersonalInfo) Then
                Return U
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    'Процедура чтения строки контактов
    Friend Sub GetContactsFromString(ByVal ContactsString As String)
        Try
            Dim SplitArr() As String = Split(ContactsString, "/*\")
            For i = 0 To SplitArr.Length - 1 Step 2
                If i < SplitArr.Length - 1 Then
                    ' A pair whose fields are both empty is ignored, so an empty segment pair adds
                    ' no blank contact.
                    If SplitArr(i).Length > 0 Or SplitArr(i + 1).Length > 0 Then
                        MyParams.Contacts.Add(New Settings.ContactsInfo(SplitArr(i), SplitArr(i + 1)))
                    End If
                End If
            Next
        Catch ex As Exception
            ' Contacts added before an exception remain in the list.
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
