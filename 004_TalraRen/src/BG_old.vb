' Puts an icon with an about, help and exit menu in the tray, then pumps window messages forever
' on the calling thread so the menu keeps working.
Imports System.Threading

Class BG_old

    Dim MyIcon As New NotifyIcon
    Dim MM As New ContextMenuStrip

    Friend Sub GO()

        MyIcon.Icon = My.Resources.MyIco_2

        MM.Items.Add("О EldaTor API Engine", My.Resources.help, AddressOf About)
        MM.Items.Add("Справка", My.Resources.information, AddressOf Information)
        MM.Items.Add("-")
        MM.Items.Add("Выход", My.Resources._exit, AddressOf GlobalExit)
        MyIcon.Text = "EldaTor API Engine"
        MyIcon.ContextMenuStrip = MM
        MyIcon.Visible = True

        ' DoEvents dispatches menu clicks, and the 1 ms sleep keeps the loop from spinning the
        ' CPU.
        While True
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        End While
    End Sub

    Sub About(sender As Object, e As EventArgs)
        ' Version 1.2.3 turns the product name into "EldaTor API Engine v.1.2.3".
        MsgBox(My.Resources.About.Replace("EldaTor API Engine", "EldaTor API Engine v." & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build), MsgBoxStyle.Information)

    End Sub

    Sub Information()
        MsgBox(My.Resources.info, MsgBoxStyle.Information)
    End Sub

    Sub GlobalExit(sender As Object, e As EventArgs)

        Try
            ' Hidden first so the icon does not linger in the tray after exit.
            MyIcon.Visible = False
            Core.FreeConsole()
            Environment.Exit(-1)
        Catch ex As Exception

        End Try

    End Sub
End Class
