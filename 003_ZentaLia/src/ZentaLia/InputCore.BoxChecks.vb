Namespace ZentaLia
Partial Module InputCore

    ''' <summary>
    ''' The input boxes' form of CheckInt: checks the box's text (cleaned in place), shows the
    ''' result as the box's text colour and returns it. The box is a control or a tool strip's
    ''' text box.
    ''' </summary>
    Public Function CheckInt(Box As Object, Optional Positive As Boolean = False, Optional MaxVal As Single = -32000, Optional MinVal As Single = 32000) As Color
        Dim Num As String = Box.Text
        Dim Res As Color = CheckInt(Num, Positive, MaxVal, MinVal)
        If Num <> Box.Text Then Box.Text = Num
        Box.ForeColor = Res
        Return Res
    End Function

    ''' <summary>
    ''' The input boxes' form of CheckIP: checks the box's text, shows the result as the box's
    ''' text colour and returns it. The box is a control or a tool strip's text box. Flag and Tag
    ''' are taken in the callers' form and change nothing here.
    ''' </summary>
    Friend Function CheckIP(Box As Object, NoCheckUserCollision As Boolean, TikInd As Integer, USRind As Integer, AcceptRange As Boolean, IPind As Integer, Optional AcceptZeroOctet As Boolean = False, Optional Flag As Boolean = False, Optional Tag As Object = Nothing) As Color
        Dim Res As Color = CheckIP(CStr(Box.Text), NoCheckUserCollision, TikInd, USRind, AcceptRange, IPind, AcceptZeroOctet)
        Box.ForeColor = Res
        Return Res
    End Function

End Module
End Namespace
