' Declares billing state kept per user in the nested BillingInfo class: flags, dates, lock objects
' and SMS-sent markers, with no logic of their own.
Namespace ZentaLia
Partial Class User
    Implements ICloneable
    Partial Friend Class BillingInfo
        Implements ICloneable

        Friend AfterUnblockActions As Boolean
        Friend UnblockProcessed As Boolean

        Friend NoTickets As Boolean

#Region "CRM"
#End Region

#Region "ScriptingServices"
#End Region

        Private _IPTVPORTAL_UserID As Integer
        Friend LocalPayForceDate As Date
        Friend PlannedLastMoneyDate As Date
        ''' <summary>
        ''' Being ReadOnly, this reference can only be set during construction, so code that
        ''' synchronizes on it always uses the same object.
        ''' </summary>
        Friend ReadOnly UnblockLock As Object
        Friend WaitingCheckUnblock As Boolean
        Private ReadOnly MoneyLock As Object
        Friend UserWEBlanguage As UserWEBlanguageInfo
        Friend Locked As Boolean

#Region "Current State"
        Friend PrevDalayedFeeOnBlockedState As Boolean
#Region "Trigger"
#End Region
#End Region

#Region "Reserving"

#End Region

        Private _WAN_Interface As String

#Region "SaveInfoPack"
#End Region

#Region "TurboInfo"
        Private _TurboStartIn As Date
#End Region

#Region "DelayedFee"
#End Region

        ''' <summary>
        ''' Unlike the other underscore fields, this one is Friend, so code anywhere in the assembly
        ''' can read or replace the list.
        ''' </summary>
        Friend _PrevLanFromBallance As List(Of LansAndTiks)
        Private _LastCashAdd As Date
        Private _LastCashChange As Date

#Region " МАС ограничения и обнаружения"

        Private _SMSSecondSend_ByDays As Boolean ' СМС о том, что деньги закончились

        Private _SMSFirstSend_ByMoney As Boolean ' СМС о том, что деньги заканчиваются
        Private _SMSSecondSend_ByMoney As Boolean ' СМС о том, что деньги закончились

        ''' <summary>
        ''' Until assigned, a Date field holds Date.MinValue, so comparisons against it see a send
        ''' time far in the past.
        ''' </summary>
        Friend LastSendSMSByMoney As Date

#End Region

    End Class


End Class
End Namespace
