Namespace ZentaLia
Partial Class CurrLanStat

    ''' <summary>
    ''' Index in MyParams.ConnectParams of the router this statistic is for.
    ''' </summary>
    Friend TikInd As Integer

End Class
End Namespace
