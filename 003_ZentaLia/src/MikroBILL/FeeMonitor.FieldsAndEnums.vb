' Holds FeeMonitor's shared timestamps and flags, plus two enums of discount reasons and fee
' options.
Namespace ZentaLia
Partial Class FeeMonitor

#Region "Fields"
    ''' <summary>
    ''' Each timestamp starts at Date.MinValue, which comes before every real date.
    ''' </summary>
    Friend PrevResetMonthTrafic As Date = Date.MinValue
    Friend PrevResetDayTrafic As Date = Date.MinValue
    Friend PrevProcessFee As Date = Date.MinValue
    Friend LastCheckUnblock As Date = Date.MinValue
    Friend FirstProcessFee As Boolean = True
    Friend ShortCycle As Boolean = False
#End Region

    Friend Enum MoneyWriteDiscountInfo
        ''' <summary>
        ''' NoDiscount is -1, below all the other codes, which are nonnegative.
        ''' </summary>
        NoDiscount = -1
        ZeroTraffic = 0
        NoActive = 1
        BenefitTime = 2
        FastReturn = 11
    End Enum

    Friend Enum AddSubscrFeeOptionsInfo
        StandartFee = 0
        PortFee = 1
        Service = 2
    End Enum

End Class
End Namespace
