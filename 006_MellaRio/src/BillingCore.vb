''' <summary>
''' Billing states the server reports per client and the console shows.
''' </summary>
Friend Module BillingCore

    ''' <summary>
    ''' Why a client is blocked (user state field 111). The order is that of the console's
    ''' "Block reason" column.
    ''' </summary>
    Friend Enum BlockReasonInfo
        NoBlock
        Archived
        Balance
        BlockTariff
        Dates
        Disabled
        NoMoneyToFee
        Reserved
        NoMoneyToFeeAndBalance
        Agent
        NoOferta
        AfterBlockMonthPaymentNeeded
        DayTraffic
        MonthTraffic
        NoTariff
        PassportExpired
    End Enum

    ''' <summary>
    ''' Why a delayed fee (promised payment) may not start (user state field 167). The order is
    ''' that of GetDelayedFeeBlockReason.
    ''' </summary>
    Friend Enum DelayedFeeBlockReasonInfo
        Allowed
        NotSetInTariff
        LowSumm
        LimitedByMonthCost
        MinBalance
        NoPayAftetrDelayedPay
        OneStartPerMonth
        ForbiddenToUser
        UserInReserv
        UserStopped
        NowInDelayedFee
        NowInFriendlyAccess
    End Enum

End Module
