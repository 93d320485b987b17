Imports System.Runtime.InteropServices

' Setters of a client's personal terms and checks of its states.
Partial Module Core
    ''' <summary>
    ''' Sets a client's personal guaranteed speed; type 0 is a percentage, kept within 0 to 100.
    ''' </summary>
    Friend Sub SetPersonalSpeed(Usr As User, UsePersonalGuarantieedSpeed As Boolean, Algoritm As Integer, SpeedSize As Single, Initiator As InitiatorType, InitiatorGUID As Long)
        Try
            Usr.Billing.UsePersonalGuarantieedSpeed = UsePersonalGuarantieedSpeed
            Usr.Billing.PersonalGuarantieedType = Algoritm
            If Usr.Billing.PersonalGuarantieedType = 0 Then
                If SpeedSize < 0 Then SpeedSize = -SpeedSize
                If SpeedSize > 100 Then SpeedSize = 100
            End If
            Usr.Billing.PersonalGuarantieedSpeed = SpeedSize
            WriteActionLog(InitiatorAction.ClientEdited, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sets a client's personal credit and logs who did it.
    ''' </summary>
    Friend Sub SetPersonalCredit(Usr As User, Algoritm As Integer, CreditSize As Decimal, PersonalCreditPlaneDisable As Boolean, PersonalCreditDisableTime As Date, Initiator As InitiatorType, InitiatorGUID As Long, DisableWithTariffChange As Boolean)
        Try
            Usr.Billing.PersonalCreditAlgoritm = Algoritm
            Usr.Billing.PersonalCredit = CreditSize
            Usr.Billing.PersonalCreditPlaneDisable = PersonalCreditPlaneDisable
            Usr.Billing.PersonalCreditDisableTime = PersonalCreditDisableTime
            Usr.Billing.PersonalCreditDisableAtTariffChanged = DisableWithTariffChange
            WriteActionLog(InitiatorAction.ClientSetPersonalCredit, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, CStr(CreditSize), CStr(Algoritm))
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sets a client's personal fee and logs who did it.
    ''' </summary>
    Friend Sub SetPersonalPlat(Usr As User, Algoritm As Integer, PlatSize As Decimal, PersonalFeePlaneDisable As Boolean, PersonalFeeDisableTime As Date, PersonalFeeWithServices As Boolean, Initiator As InitiatorType, InitiatorGUID As Long, DisableWithTariffChange As Boolean)
        Try
            Usr.Billing.PersonalFeeAlgoritm = Algoritm
            Usr.Billing.PersonalFee = PlatSize
            Usr.Billing.PersonalFeePlaneDisable = PersonalFeePlaneDisable
            Usr.Billing.PersonalFeeDisableTime = PersonalFeeDisableTime
            Usr.Billing.PersonalFeeWithServices = PersonalFeeWithServices
            Usr.Billing.PersonalFeeDisableAtTariffChanged = DisableWithTariffChange
            WriteActionLog(InitiatorAction.ClientSetPersonalFee, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, CStr(PlatSize), CStr(Algoritm))
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the personal fee of one of a client's services and logs who did it (Obj is the
    ''' service).
    ''' </summary>
    Friend Sub SetServicePersonalPlat(Usr As User, SVC_Handler As CurServiceInfo, Algoritm As Integer, PlatSize As Decimal, PersonalFeePlaneDisable As Boolean, PersonalFeeDisableTime As Date, Initiator As InitiatorType, InitiatorGUID As Long, PersonalFeeDisableAtTariffChanged As Boolean)
        Try
            SVC_Handler.PersonalFeeAlgoritm = Algoritm
            SVC_Handler.PersonalFee = PlatSize
            SVC_Handler.PersonalFeePlaneDisable = PersonalFeePlaneDisable
            SVC_Handler.PersonalFeeDisableTime = PersonalFeeDisableTime
            SVC_Handler.PersonalFeeDisableAtTariffChanged = PersonalFeeDisableAtTariffChanged
            WriteActionLog(InitiatorAction.ClientSetPersonalFee, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, SVC_Handler.DstGUID, Usr.Autorize.Client, CStr(PlatSize), CStr(Algoritm))
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    <DllImport("Ws2_32.dll", EntryPoint:="inet_addr")> Friend Function inet_addr(ByVal ipAddress As String) As Integer 'Convert IP -> Integer
    End Function

    ''' <summary>
    ''' True while a client's turbo runs: started (TurboStartIn set) less than TurboLen minutes
    ''' ago; with TurboGUID, only that turbo.
    ''' </summary>
    Friend Function IsTurbo(Usr As User, Optional TurboGUID As Long = 0) As Boolean
        If IsNothing(Usr) Then Return False
        With Usr.Billing
            If .TurboStartIn = Nothing Then Return False
            If TurboGUID <> 0 And .TurboGUID <> TurboGUID Then Return False
            Return (Now - .TurboStartIn).TotalMinutes < .TurboLen
        End With
    End Function

    ''' <summary>
    ''' True while a client is on a reservation (ReservingParentGUID set); with ReservingGUID,
    ''' only that reservation.
    ''' </summary>
    Friend Function IsReserving(Usr As User, Optional ReservingGUID As Long = 0) As Boolean
        If IsNothing(Usr) Then Return False
        If Usr.Billing.ReservingParentGUID = 0 Then Return False
        Return ReservingGUID = 0 OrElse Usr.Billing.ReservingParentGUID = ReservingGUID
    End Function

    ''' <summary>
    ''' True while a client's promised payment runs: it started (DelayedPayStartIn set) and is
    ''' not closed (closing clears DelayedPayStartIn and DelayedFeeGUID); with DelayedFeeGUID,
    ''' only that promised payment. The two flags do not change the answer.
    ''' </summary>
    Friend Function IsPromisedPay(Usr As User, Optional DelayedFeeGUID As Long = 0, Optional FromInitFee As Boolean = False, Optional Forced As Boolean = False) As Boolean
        If IsNothing(Usr) Then Return False
        If Usr.Billing.DelayedPayStartIn = Nothing Then Return False
        Return DelayedFeeGUID = 0 OrElse Usr.Billing.DelayedFeeGUID = DelayedFeeGUID
    End Function


    ''' <summary>
    ''' True when one of the client's services is an e-mail service.
    ''' </summary>
    Friend Function IsInEmailService(Usr As User) As Boolean
        Try
            For Each CS In Usr.Billing.CurServices
                Dim Srv = CS.DstService
                If Not IsNothing(Srv) AndAlso Srv.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.EmailService Then Return True
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Gives a new client the services every new client gets (MyParams.AutoAddServices) that it
    ''' does not have yet; they start now and have no end date.
    ''' </summary>
    Friend Sub AddSMSServiceForClient(Usr As User)
        Try
            If IsNothing(MyParams.AutoAddServices) Then Exit Sub
            For Each SrvGUID As Long In MyParams.AutoAddServices
                If Usr.Billing.CurServices.Exists(Function(C) C.DstGUID = SrvGUID) Then Continue For
                Dim Srv = FindIndexCore.FindServiceIndexFromGUID(SrvGUID)
                If IsNothing(Srv) Then Continue For
                Usr.Billing.CurServices.Add(New CurServiceInfo(Usr, SrvGUID, Now, CStr(True), 0, Now, "", Date.MaxValue))
                WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, InitiatorType.Auto, 0, Usr.Autorize.ShortGUID, SrvGUID, Usr.Autorize.Client, "1", Srv.Name)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Module
