' Turns stored user records into User objects and loads contact pairs into the settings. Both
' GetUserFromXML overloads read the same six attribute strings, using an empty string for any that
' is absent. They pass these with Ver to SLC.CreateUserFromString and, when Ver is at least 10,
' replace the password with the decrypted CryptoPass attribute. A user is returned only when every
' part checked at the end is set; any exception is logged through ErrorToLog and yields Nothing.
' GetContactsFromString appends to MyParams.Contacts without clearing it first.
Imports System.Data.OleDb
Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Parses a standalone XML string and reads attributes from the document's first child node, so
    ''' that node must be the user element. Unlike the node overload, it passes no configuration
    ''' version and never clears MinusOnPrevPay.
    ''' </summary>
    Public Function GetUserFromXML(XML As String, Optional ByVal NoAddUsrToTarifArray As Boolean = False) As User
        Try
            Dim _xml As New XmlDocument
            _xml.LoadXml(XML)
            Dim tActiveState As String = ""
            Dim tBilling As String = ""
            Dim tMonthTrafLimits As String = ""
            Dim tDayTrafLimits As String = ""
            Dim tPersonalInfo As String = ""
            Dim tTimeBillingData As String = ""
            ' The Autorize attribute supplies the active-state argument of CreateUserFromString.
            If Not IsNothing(_xml.FirstChild.Attributes("Autorize")) Then tActiveState = _xml.FirstChild.Attributes("Autorize").Value
            If Not IsNothing(_xml.FirstChild.Attributes("Billing")) Then tBilling = _xml.FirstChild.Attributes("Billing").Value
            If Not IsNothing(_xml.FirstChild.Attributes("MonthTrafLimits")) Then tMonthTrafLimits = _xml.FirstChild.Attributes("MonthTrafLimits").Value
            If Not IsNothing(_xml.FirstChild.Attributes("DayTrafLimits")) Then tDayTrafLimits = _xml.FirstChild.Attributes("DayTrafLimits").Value
            If Not IsNothing(_xml.FirstChild.Attributes("PersonalInfo")) Then tPersonalInfo = _xml.FirstChild.Attributes("PersonalInfo").Value
            If Not IsNothing(_xml.FirstChild.Attributes("TimeBillingData")) Then tTimeBillingData = _xml.FirstChild.Attributes("TimeBillingData").Value
            Dim tUser As User = SLC.CreateUserFromString(tActiveState, tBilling, tMonthTrafLimits, tDayTrafLimits, tPersonalInfo, tTimeBillingData, CStr(Ver), NoAddUsrToTarifArray)
            If Not IsNothing(_xml.FirstChild.Attributes("CryptoPass")) Then
                ' The password is overridden only for Ver 10 or later; with an older Ver, the
                ' password set by CreateUserFromString is kept even when CryptoPass is present.
                If Ver >= 10 Then
                    tUser.Autorize.Pass = Crp.Decrypt(_xml.FirstChild.Attributes("CryptoPass").Value)
                End If
            End If
            ' Returns Nothing rather than a partly built user if any of the six checked parts is
            ' missing.
            If Not IsNothing(tUser.ActiveState) And Not IsNothing(tUser.Autorize) And Not IsNothing(tUser.Billing) And Not IsNothing(tUser.DayTrafLimits) And Not IsNothing(tUser.MonthTrafLimits) And Not IsNothing(tUser.PersonalInfo) Then Return tUser
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Overload for a user element that is already parsed; CFG_VER defaults to 98 and is forwarded
    ''' to CreateUserFromString.
    ''' </summary>
    Public Function GetUserFromXML(USR_Node As XmlNode, Optional ByVal NoAddUsrToTarifArray As Boolean = False, Optional ByVal CFG_VER As Integer = 98) As User
        Try
            Dim tActiveState As String = ""
            Dim tBilling As String = ""
            Dim tMonthTrafLimits As String = ""
            Dim tDayTrafLimits As String = ""
            Dim tPersonalInfo As String = ""
            Dim tTimeBillingData As String = ""
            If Not IsNothing(USR_Node.Attributes("Autorize")) Then tActiveState = USR_Node.Attributes("Autorize").Value
            If Not IsNothing(USR_Node.Attributes("Billing")) Then tBilling = USR_Node.Attributes("Billing").Value
            If Not IsNothing(USR_Node.Attributes("MonthTrafLimits")) Then tMonthTrafLimits = USR_Node.Attributes("MonthTrafLimits").Value
            If Not IsNothing(USR_Node.Attributes("DayTrafLimits")) Then tDayTrafLimits = USR_Node.Attributes("DayTrafLimits").Value
            If Not IsNothing(USR_Node.Attributes("PersonalInfo")) Then tPersonalInfo = USR_Node.Attributes("PersonalInfo").Value
            If Not IsNothing(USR_Node.Attributes("TimeBillingData")) Then tTimeBillingData = USR_Node.Attributes("TimeBillingData").Value
            Dim tUser As User = SLC.CreateUserFromString(tActiveState, tBilling, tMonthTrafLimits, tDayTrafLimits, tPersonalInfo, tTimeBillingData, CStr(Ver), NoAddUsrToTarifArray, CFG_VER)
            If Ver >= 10 AndAlso Not IsNothing(USR_Node.Attributes("CryptoPass")) Then
                ' Without CryptoPass, the password set by CreateUserFromString is kept.
                tUser.Autorize.Pass = Crp.Decrypt(USR_Node.Attributes("CryptoPass").Value)
            End If
            ' Configurations older than version 5 always get MinusOnPrevPay switched off, whatever
            ' the parsed billing string held.
            If CFG_VER < 5 Then tUser.Billing.MinusOnPrevPay = False
            If Not IsNothing(tUser.ActiveState) And Not IsNothing(tUser.Autorize) And Not IsNothing(tUser.Billing) And Not IsNothing(tUser.DayTrafLimits) And Not IsNothing(tUser.MonthTrafLimits) And Not IsNothing(tUser.PersonalInfo) Then Return tUser
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Sub GetContactsFromString(ContactsString As String)
        Try
            Dim SplitArr() As String = Split(ContactsString, "/*\")
            Dim tCnt As Integer = 0
            For tCnt = 0 To SplitArr.Length - 1 Step 2
                If Not tCnt >= SplitArr.Length - 1 Then
                    ' A pair is skipped only when both halves are empty; a pair with one empty
                    ' half is still added.
                    If SplitArr(tCnt).Length > 0 Or SplitArr(tCnt + 1).Length > 0 Then
                        MyParams.Contacts.Add(New Settings.ContactsInfo(SplitArr(tCnt), SplitArr(tCnt + 1)))
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
