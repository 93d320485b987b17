' Looks up services, LAN interfaces, DHCP pools and MikroTik entries in the class's shared lists
' by GUID or name, and rebuilds SMS schedule entries and clients from XML attribute nodes. Every
' method here catches its own exceptions, hands them to Core.ErrorToLog and returns Nothing, so
' callers must test for Nothing instead of expecting an exception. The lists and BILL_Crp belong
' to the partial class and must be filled before these methods run. With Option Strict Off,
' attribute strings are converted implicitly to numbers and Booleans, and a string that fails to
' convert ends in that same Nothing path.
Option Strict Off

Imports System.Xml
Imports Ionic.Zip

Partial Public Class API

    Friend MikroTiks As List(Of MikroTik)
    Friend Interfaces As List(Of LANInterface)
    Friend DHCPPools As List(Of IPPool)

    ''' <summary>
    ''' Decrypts the CryptoPass attribute in GetUserFromXML; while it is unset that method throws
    ''' internally and returns Nothing.
    ''' </summary>
    Private BILL_Crp As Crypto

    Friend Function FindServiceIndexFromGUID(GUID As Long) As Service
        Try
            ' Scans from the last element to the first, so if two services share a GUID the one
            ' nearer the end is returned; a Nothing list is caught below and also yields Nothing.
            For i As Integer = ServicesObj.Count - 1 To 0 Step -1
                Dim Srv As Service = ServicesObj(i)
                If Srv._GUID = GUID Then
                    Return Srv
                End If
            Next
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindInterfaceIndexFromGUID(GUID As Long) As LANInterface
        Try
            For i As Integer = Interfaces.Count - 1 To 0 Step -1
                Dim Intf As LANInterface = Interfaces(i)
                If Intf._GUID = GUID Then
                    Return Intf
                End If
            Next
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Friend Function FindInterfaceIndexFromName(Name As String) As LANInterface
        Try
            ' Both sides are upper-cased, so the match ignores case: "ether1" finds an interface
            ' named "ETHER1". A Nothing name throws here and ends as a logged Nothing.
            Name = Name.ToUpper()
            For i As Integer = Interfaces.Count - 1 To 0 Step -1
                Dim Intf As LANInterface = Interfaces(i)
                If Intf.Name.ToUpper = Name Then Return Intf
            Next
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindDHCPPoolIndexFromGUID(GUID As Long) As IPPool
        Try
            ' Like the other GUID lookups, a duplicate GUID resolves to the pool nearest the end
            ' of DHCPPools.
            For i As Integer = DHCPPools.Count - 1 To 0 Step -1
                If DHCPPools(i)._GUID = GUID Then
                    Return DHCPPools(i)
                End If
            Next
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing

    End Function

    Friend Function FindMikroTikIndexFromGUID(GUID As Long) As MikroTik
        Try
            For i As Integer = MikroTiks.Count - 1 To 0 Step -1
                ' MikroTik entries are matched on their GUID property, while the other lists
                ' compare the _GUID field.
                If MikroTiks(i).GUID = GUID Then
                    Return MikroTiks(i)
                End If
            Next
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Private Function Get_SMS_STACK_FromXML(SMS_STACK_Node As XmlNode, Optional IsImport As Boolean = False) As SMSscheduler
        Try

            Dim SMS_STACK_GUID As Long = 0
            Dim SMS_STACK_CLIENTLOGIN As String = ""
            Dim SMS_STACK_TEXT As String = ""
            Dim SMS_STACK_FREESMS As Boolean = False
            Dim SMS_STACK_SENDTIME As Date = Nothing
            Dim SMS_STACK_FORCED As Boolean
            Dim SMS_STACK_IsERROR As Boolean
            Dim SMS_STACK_ErrCount As Integer = 0
            Dim SMS_STack_SendWithCard As Integer = -1
            Dim SMS_STACK_GUID_CLIENT As Long = 0
            Dim SMS_STACK_Tel As String = ""
            Dim SMS_STACK_OnlyToMessangers As Boolean = False

            ' Each attribute is optional and absent ones keep the defaults above. Values arrive as
            ' strings and are converted implicitly, so "True" becomes a Boolean, while a
            ' non-numeric GUID or count throws and the method returns Nothing.
            If Not IsNothing(SMS_STACK_Node.Attributes("GUID")) Then SMS_STACK_GUID_CLIENT = SMS_STACK_Node.Attributes("GUID").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("ClientLogin")) Then SMS_STACK_CLIENTLOGIN = SMS_STACK_Node.Attributes("ClientLogin").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("Text")) Then SMS_STACK_TEXT = SMS_STACK_Node.Attributes("Text").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("Tel")) Then SMS_STACK_Tel = SMS_STACK_Node.Attributes("Tel").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("FreeSMS")) Then SMS_STACK_FREESMS = SMS_STACK_Node.Attributes("FreeSMS").Value
            ' SendTime holds a Long that Core.DateFromBinary turns into a Date; without the
            ' attribute the send time stays at the Date default.
            If Not IsNothing(SMS_STACK_Node.Attributes("SendTime")) Then SMS_STACK_SENDTIME = Core.DateFromBinary(CLng(SMS_STACK_Node.Attributes("SendTime").Value))
            If Not IsNothing(SMS_STACK_Node.Attributes("Forced")) Then SMS_STACK_FORCED = SMS_STACK_Node.Attributes("Forced").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("IsError")) Then SMS_STACK_IsERROR = SMS_STACK_Node.Attributes("IsError").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("ErrorCount")) Then SMS_STACK_ErrCount = SMS_STACK_Node.Attributes("ErrorCount").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("SendWithCard")) Then SMS_STack_SendWithCard = SMS_STACK_Node.Attributes("SendWithCard").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("OnlyToMessangers")) Then SMS_STACK_OnlyToMessangers = SMS_STACK_Node.Attributes("OnlyToMessangers").Value

            ' Logins shorter than three characters fall back to the phone number: ClientLogin "ab"
            ' with Tel set makes Tel the login, and a missing ClientLogin (length 0) does the
            ' same.
            If SMS_STACK_CLIENTLOGIN.Length < 3 Then SMS_STACK_CLIENTLOGIN = SMS_STACK_Tel

            Return New SMSscheduler(SMS_STACK_GUID_CLIENT, SMS_STACK_TEXT, SMS_STACK_CLIENTLOGIN, SMS_STACK_SENDTIME, SMS_STACK_FORCED, SMS_STACK_ErrCount, SMS_STACK_IsERROR, API_BG, SMS_STACK_Tel, SMS_STACK_OnlyToMessangers)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Private Function GetUserFromXML(ByVal USR_Node As XmlNode, Optional NoAddUsrToTarifArray As Boolean = False, Optional Parent As Client = Nothing) As Client
        Try
            Dim _AUtorize_ As String = ""
            Dim _Billing_ As String = ""
            Dim _MonthTrafLimits_ As String = ""
            Dim _DayTrafLimits_ As String = ""
            Dim _PersonalInfo_ As String = ""
            Dim _TimeBillingData_ As String = ""

            ' Missing parts stay empty strings and are passed on as such to CreateUserFromString.
            If Not IsNothing(USR_Node.Attributes("Autorize")) Then _AUtorize_ = USR_Node.Attributes("Autorize").Value
            If Not IsNothing(USR_Node.Attributes("Billing")) Then _Billing_ = USR_Node.Attributes("Billing").Value
            If Not IsNothing(USR_Node.Attributes("MonthTrafLimits")) Then _MonthTrafLimits_ = USR_Node.Attributes("MonthTrafLimits").Value
            If Not IsNothing(USR_Node.Attributes("DayTrafLimits")) Then _DayTrafLimits_ = USR_Node.Attributes("DayTrafLimits").Value
            If Not IsNothing(USR_Node.Attributes("PersonalInfo")) Then _PersonalInfo_ = USR_Node.Attributes("PersonalInfo").Value
            If Not IsNothing(USR_Node.Attributes("TimeBillingData")) Then _TimeBillingData_ = USR_Node.Attributes("TimeBillingData").Value

            ' CryptoPass is required: unlike the other attributes it is read without a presence
            ' check, so a node lacking it throws and the method returns Nothing.
            ' NoAddUsrToTarifArray and Parent pass straight through.
            Dim user As Client = CreateUserFromString(_AUtorize_, _Billing_, _MonthTrafLimits_, _DayTrafLimits_, _PersonalInfo_, _TimeBillingData_, 999, BILL_Crp.Decrypt(USR_Node.Attributes("CryptoPass").Value, True), NoAddUsrToTarifArray, Parent)

            Return user

        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

End Class
