Namespace ZentaLia
' The console's record of a payment no client was found for, as SQL.ReadUnknownMoneyQuery reads
' it from `unknown_payments`.
Partial Class Settings
    Partial Friend Class UnknownMoney_DB
        Friend ID As Long
        Friend MoneyTime As Date
        Friend Cash As Decimal
        Friend PayType As Integer
        Friend Comment As String = ""
        Public Sub New(ID_ As Long, MoneyTime_ As Date, Cash_ As Decimal, PayType_ As Integer, Comment_ As String)
            ID = ID_
            MoneyTime = MoneyTime_
            Cash = Cash_
            PayType = PayType_
            Comment = Comment_
        End Sub
    End Class
End Class
End Namespace
