Namespace ZentaLia
Partial Module InputCore

    ''' <summary>
    ''' The input boxes' form of CheckInt: checks the box's text (cleaned in place), shows the
    ''' result as the box's text colour and returns it.
    ''' </summary>
    Public Function CheckInt(Box As Control, Optional Positive As Boolean = False, Optional MaxVal As Single = -32000, Optional MinVal As Single = 32000) As Color
        Dim Num As String = Box.Text
        Dim Res As Color = CheckInt(Num, Positive, MaxVal, MinVal)
        If Num <> Box.Text Then Box.Text = Num
        Box.ForeColor = Res
        Return Res
    End Function

End Module
End Namespace
