' Rebuilds a PaymentInfo from an XML node's attributes, keeping defaults for absent attributes and
' returning Nothing when the node is Nothing or parsing fails.
Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore2

    Friend Function GetPaymentFromXML(Payment_Node As XmlNode, Optional IsImport As Boolean = False) As PaymentInfo
        Try
            ' Defaults used when an attribute is missing: GUID and Usr -1, From 0, PaySize 0,
            ' empty comment, current time.
            Dim Nd_GUID As Long = -1
            Dim Nd_Usr As Long = -1
            Dim Nd_From As PaymentTypeID = 0
            Dim Nd_PSz As Single = 0.0F
            Dim Nd_Comm As String = ""
            Dim Nd_Time As DateTime = Now
            If Not IsNothing(Payment_Node) Then
                ' The attribute text is converted implicitly to Long, so non-numeric text throws
                ' and ends in the Catch.
                If Not IsNothing(Payment_Node.Attributes("GUID")) Then Nd_GUID = Payment_Node.Attributes("GUID").Value
                If Not IsNothing(Payment_Node.Attributes("Usr")) Then Nd_Usr = Payment_Node.Attributes("Usr").Value
                If Not IsNothing(Payment_Node.Attributes("From")) Then Nd_From = CInt(Payment_Node.Attributes("From").Value)
                If Not IsNothing(Payment_Node.Attributes("Comment")) Then Nd_Comm = Payment_Node.Attributes("Comment").Value
                If Not IsNothing(Payment_Node.Attributes("PaySize")) Then
                    ' The separator is swapped before the implicit conversion to Single.
                    Nd_PSz = Payment_Node.Attributes("PaySize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                End If
                If Not IsNothing(Payment_Node.Attributes("Time")) Then Nd_Time = DateFromBinary(Payment_Node.Attributes("Time").Value)
                Dim ReturnPayment As New PaymentInfo(Nd_GUID, Nd_Usr, Nd_From, Nd_Comm, Nd_PSz)
                If Not IsNothing(ReturnPayment) Then
                    ' The constructor takes no time, so Time is assigned afterwards.
                    ReturnPayment.Time = Nd_Time
                End If
                Return ReturnPayment
            End If
        Catch ex As Exception
            ' The error is logged, not rethrown, so the caller receives Nothing.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

End Class
End Namespace
