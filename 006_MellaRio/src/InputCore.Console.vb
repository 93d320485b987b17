Namespace ZentaLia
' The console's form of InputCore.CheckIP (003_ZentaLia/src/ZentaLia/InputCore.vb): the check of
' an input box.
Partial Module InputCore

    ''' <summary>
    ''' The input boxes' form of CheckIP (both consoles' windows call it with the box): checks the
    ''' box's text, shows the result as the box's text colour and returns it. Flag and Tag are
    ''' taken in the callers' form and change nothing here.
    ''' </summary>
    Public Function CheckIP(Box As Control, NoCheckUserCollision As Boolean, TikInd As Integer, USRind As Integer, AcceptRange As Boolean, IPind As Integer, Optional AcceptZeroOctet As Boolean = False, Optional Flag As Boolean = False, Optional Tag As Object = Nothing) As Color
        Dim Res As Color = CheckIP(Box.Text, NoCheckUserCollision, TikInd, USRind, AcceptRange, IPind, AcceptZeroOctet)
        Box.ForeColor = Res
        Return Res
    End Function

End Module
End Namespace
