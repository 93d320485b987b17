''' <summary>
''' The entry point of SelriVio.Tests.exe, used by tests whose job waits for the user: it opens the installer's start
''' form (NullForm, with this program's command line) and plays the user from the script in SELRIVIO_ROBOT, e.g.
''' "LNG=RU;LicenseDialog=Cancel;CustomMSG=OK": a language window gets a click on that flag, a licence window and a
''' message box a click on OK or Cancel. Each window is answered once, after the timer's tick has returned, so a
''' window that the click opens gets its answer too.
''' </summary>
Public Module Robot
    Private Script As New Dictionary(Of String, String)
    Private ReadOnly Answered As New HashSet(Of Form)

    <STAThread>
    Public Function Main() As Integer
        For Each Part In (If(Environment.GetEnvironmentVariable("SELRIVIO_ROBOT"), "")).Split(";"c)
            Dim KV = Part.Split("="c)
            If KV.Length = 2 Then Script(KV(0)) = KV(1)
        Next
        Dim T As New Timer With {.Interval = 300}
        AddHandler T.Tick, AddressOf Act
        T.Start()
        Application.Run(New NullForm)
        Return 0
    End Function

    Private Sub Act(sender As Object, e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not F.Visible Or Answered.Contains(F) Then Continue For
            If TypeOf F Is LNG AndAlso Script.ContainsKey("LNG") Then
                Dim Flag = F.Controls.OfType(Of PictureBox).FirstOrDefault(Function(p) CStr(p.Tag) = Script("LNG"))
                If Flag Is Nothing Then Continue For
                Answered.Add(F)
                F.BeginInvoke(Sub() CType(F, LNG).LNG_Click(Flag, EventArgs.Empty))
            ElseIf TypeOf F Is LicenseDialog AndAlso Script.ContainsKey("LicenseDialog") Then
                Answered.Add(F)
                Dim B As Button = If(Script("LicenseDialog") = "OK", CType(F, LicenseDialog).OK_Button, CType(F, LicenseDialog).Cancel_Button)
                F.BeginInvoke(Sub() B.PerformClick())
            ElseIf TypeOf F Is CustomMSG AndAlso Script.ContainsKey("CustomMSG") Then
                Answered.Add(F)
                Dim B As Button = If(Script("CustomMSG") = "OK", CType(F, CustomMSG).OKButton, CType(F, CustomMSG).CancelButton2)
                F.BeginInvoke(Sub() B.PerformClick())
            End If
        Next
    End Sub
End Module
