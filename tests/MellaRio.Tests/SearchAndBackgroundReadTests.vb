Imports Xunit

''' <summary>
''' The client list's search variants (Core.Filter.vb), the background database read (SQL_BG)
''' the windows wait on, and the number a Win32 error is logged with.
''' </summary>
Public Class SearchAndBackgroundReadTests

    ''' <summary>
    ''' "mail.ru" typed with the Cyrillic layout on is also searched as the Latin text it was
    ''' meant to be, full stop included.
    ''' </summary>
    <Fact>
    Public Sub QueryTypedInTheCyrillicLayoutIsAlsoSearchedAsLatin()
        Dim Variants As New List(Of String)
        MellaRio.Core.AddQueryTofilter(Variants, "ЬФШДЮКГ")
        Assert.Contains("MAIL.RU", Variants)
    End Sub

    ''' <summary>
    ''' A read that fails with an exception still ends the wait of the window polling ReadDone.
    ''' </summary>
    <Fact>
    Public Sub FailedReadEndsTheWait()
        MellaRio.Core.CreateParams()
        Dim Worker As New MellaRio.SQL_BG(CType(Nothing, MellaRio.ZentaLia.SQL), "SELECT 1;")
        Worker.ReadSQL()
        Assert.True(Worker.ReadDone)
    End Sub

    ''' <summary>
    ''' A Win32 error (5, access denied) keeps its own number, in DetectWinErr and in the error log.
    ''' </summary>
    <Fact>
    Public Sub Win32ErrorKeepsItsOwnNumber()
        MellaRio.Core.CreateParams()
        Dim Ex As New ComponentModel.Win32Exception(5)
        Dim N As Integer = 0
        MellaRio.Core.DetectWinErr(Ex, N)
        Assert.Equal(5, N)
        MellaRio.Core.ErrorToLog(Ex)
        Assert.StartsWith("[Err №5] ", MellaRio.Core.MyParams.ErrorsStack.Last)
    End Sub
End Class
