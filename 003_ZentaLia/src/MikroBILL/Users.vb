Imports Newtonsoft.Json.Linq
Imports System.Security.Principal
Imports MySqlConnector

Namespace ZentaLia
Partial Class User

    Implements ICloneable
    Partial Friend Class BillingInfo
        Implements ICloneable

        Private _AfterBlockMonthPaymentNeeded As Boolean 'Если было обнаружено что после блокировки (которая происходит в начале месяца) до платежа включительно - не достаточно денег для списания за месяц - делаем дефолтную блокировку

    End Class

End Class
End Namespace
