' Dialog for editing web personalization settings: logon, main and favicon images, style, template
' and static-page files, an extra folder, the portal name and the basement text. Each path control
' keeps its chosen path in Tag, with Text or Image mirroring it. Shown fills the tags from
' MyParams, and the browse buttons refill them and then reject paths inside the application's web
' folder or MyParams.WEBFolder. OK copies every tag back into MyParams and calls
' StartPersonalization. A floating ClearObject button appears over a control's top-left corner to
' blank it, and NoHide keeps that button visible while the pointer moves onto it.
Imports System.IO
Namespace ZentaLia
Public Class WebPersonalizeForm
    ''' <summary>
    ''' Set when the pointer is in the 9x9 top-left corner of a path control, so that control's
    ''' MouseLeave does not hide ClearObject as the pointer crosses onto it; ClearObject_MouseLeave
    ''' resets it.
    ''' </summary>
    Friend NoHide As Boolean = False

#Region "Popups"
    ''' <summary>
    ''' The label's text is a file name under the application's Web subfolder; for example, text
    ''' "style.css" resolves to DirectoryPath\Web\style.css and opens in Notepad, while image
    ''' extensions go to the shell's default viewer.
    ''' </summary>
    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.Click, Label5.Click, Label4.Click, Label3.Click, Label7.Click
        Try
            Dim FName = My.Application.Info.DirectoryPath & "\Web\" & CType(sender, Label).Text
            If File.Exists(FName) Then
                Dim tempImg As String = FName.ToUpper
                ' The path was uppercased above, so ".png" and ".Png" match the same way.
                If tempImg.EndsWith(".PNG") Or tempImg.EndsWith(".JPG") Or tempImg.EndsWith(".BMP") Or tempImg.EndsWith(".GIF") Or tempImg.EndsWith(".ICO") Or tempImg.EndsWith(".CUR") Or tempImg.EndsWith(".WMF") Then
                    Process.Start(FName)
                Else
                    Shell(Environ("windir") & "\Notepad.exe """ & FName & """", AppWinStyle.NormalFocus)
                End If
            Else
                MsgBox("Файл не найден!", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Private Sub Label3_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.MouseHover, Label5.MouseHover, Label4.MouseHover, Label3.MouseHover, Label7.MouseHover
        On Error Resume Next
        ' Building the font from the existing one with Underline replaces its style rather than
        ' adding to it; MouseLeave restores Regular the same way.
        CType(sender, Label).Font = New Drawing.Font(CType(sender, Label).Font, FontStyle.Underline)
        CType(sender, Label).ForeColor = Color.Blue
    End Sub
    Private Sub Label3_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.MouseLeave, Label5.MouseLeave, Label4.MouseLeave, Label3.MouseLeave, Label7.MouseLeave
        On Error Resume Next
        CType(sender, Label).Font = New Drawing.Font(CType(sender, Label).Font, FontStyle.Regular)
        CType(sender, Label).ForeColor = Color.Gray
    End Sub

    Private Sub BGimg_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TemplateDef.MouseLeave, TemplateClear.MouseLeave, StyleFile.MouseLeave, StaticPages.MouseLeave, OtherPath.MouseLeave, MainImg.MouseLeave, LogonImg.MouseLeave
        ' While NoHide is set, ClearObject_MouseLeave takes over hiding the button.
        If NoHide Then Exit Sub
        ClearObject.Visible = False
    End Sub

    Private Sub BGimg_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles TemplateDef.MouseHover, TemplateClear.MouseHover, StyleFile.MouseHover, StaticPages.MouseHover, OtherPath.MouseHover, MainImg.MouseHover, LogonImg.MouseHover
        On Error Resume Next
        If IsNothing(sender.tag) = False Then
            ' A tag of three characters or fewer is treated as no path, so empty controls get no
            ' clear button.
            If sender.tag.ToString.Length > 3 Then
                ClearObject.Visible = True
                ClearObject.Tag = sender
                ' The -6 offset makes ClearObject overlap the control's top-left corner, where
                ' MainImg_MouseMove watches for the pointer.
                ClearObject.Location = New Point(sender.Location.X - 6, sender.Location.Y - 6)
            End If
        End If
    End Sub
    Private Sub ClearObject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearObject.Click
        On Error Resume Next
        ' Sender is ClearObject, whose Tag holds the control last hovered; its tag, image and text
        ' are blanked through late binding.
        sender.tag.tag = ""
        sender.tag.image = Nothing
        sender.tag.text = ""
        ClearObject.Visible = False
    End Sub
#End Region
    Private Sub MainImg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainImg.Click

    End Sub
    ''' <summary>
    ''' Unlike the hover and leave handlers, this also covers favicon, so the favicon's clear button
    ''' appears only through mouse movement.
    ''' </summary>
    Private Sub MainImg_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles StyleFile.MouseMove, TemplateDef.MouseMove, TemplateClear.MouseMove, StaticPages.MouseMove, OtherPath.MouseMove, MainImg.MouseMove, LogonImg.MouseMove, favicon.MouseMove
        On Error Resume Next
        Dim tempTag As String = sender.tag
        If IsNothing(tempTag) = False Then
            If tempTag.Length > 3 Then
                ClearObject.Location = New Point(sender.Location.X - 6, sender.Location.Y - 6)
                ClearObject.tag = sender
                ' Coordinates under 9 mean the pointer is beneath the overlapping ClearObject, so
                ' NoHide is raised before the pointer leaves the control.
                If e.X < 9 And e.Y < 9 Then
                    NoHide = True
                    ClearObject.Visible = True
                Else
                    ClearObject.Visible = True
                End If
            End If
        End If
    End Sub

    Private Sub ClearObject_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearObject.MouseLeave
        If NoHide Then
            NoHide = False
            ClearObject.Visible = False
        End If
    End Sub
    Private Sub WebPersonalizeForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub

    Private Sub WebPersonalize_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub WebPersonalize_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        On Error Resume Next
        EnableDoubleBuffer(ClearObject)
        ' Tags are set before the images load because FromFile reads the path from the tag.
        ' Each image is shown as an in-memory copy, so the file is not kept open.
        LogonImg.tag = MyParams.WebPersonalize.LogonImg
        MainImg.tag = MyParams.WebPersonalize.MainImg
        favicon.tag = MyParams.WebPersonalize.Favicon
        ' The tag keeps the configured path even when the file is missing, so saving without
        ' changes writes the same path back.
        If IO.File.Exists(MyParams.WebPersonalize.LogonImg) Then
            LogonImg.Image = LoadImageCopy(CStr(LogonImg.tag))
        End If
        If IO.File.Exists(MyParams.WebPersonalize.MainImg) Then
            MainImg.Image = LoadImageCopy(CStr(MainImg.tag))
        End If
        If IO.File.Exists(MyParams.WebPersonalize.Favicon) Then
            favicon.Image = LoadImageCopy(CStr(favicon.tag))
        End If

        StaticPages.tag = MyParams.WebPersonalize.StaticPages
        StyleFile.tag = MyParams.WebPersonalize.StyleFile
        TemplateClear.tag = MyParams.WebPersonalize.TemplateClear
        TemplateDef.tag = MyParams.WebPersonalize.TemplateDef
        OtherPath.tag = MyParams.WebPersonalize.OtherPath
        UseWebPersonalize.Checked = MyParams.WebPersonalize.UseWebPersonalize

        ' Text mirrors the tag, so Text shows the full stored path.
        StaticPages.Text = StaticPages.tag
        StyleFile.Text = StyleFile.tag
        TemplateClear.Text = TemplateClear.tag
        TemplateDef.Text = TemplateDef.tag
        OtherPath.Text = OtherPath.tag
        PortalName.Text = MyParams.PortalName
        WEB_Basement.Text = MyParams.WEB_Basement
    End Sub

    ''' <summary>
    ''' The new Bitmap is drawn from the loaded image before Using disposes it, so the returned copy
    ''' belongs to the caller.
    ''' </summary>
    Private Shared Function LoadImageCopy(ByVal path As String) As Drawing.Image
        Using img As Drawing.Image = Drawing.Image.FromFile(path)
            Return New Bitmap(img)
        End Using
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        LoadPicture(MainImg, "")
        CheckPath(MainImg)
    End Sub

    ''' <summary>
    ''' Takes the folder part of the tag: trailing spaces and backslashes are trimmed, then
    ''' everything before the last "\" is kept. For example, "C:\App\web\logo.png" gives
    ''' "C:\App\web"; if the application runs from C:\App, the control is cleared and message 968
    ''' shown. A tag with no "\" yields an empty folder and returns True.
    ''' </summary>
    Function CheckPath(ByVal Obj) As Boolean
        On Error Resume Next
        Dim myPath = ""
        Dim FilePath As String = Obj.tag.ToString().TrimEnd()
        Dim i = InStrRev(FilePath.TrimEnd("\"c), "\")
        If i > 0 Then myPath = Mid(Obj.tag, 1, i - 1)
        If myPath.Length = 0 Then Return True
        ' Replace("\\", "\") collapses a doubled separator, which appears when DirectoryPath
        ' already ends with a backslash.
        If String.Equals((My.Application.Info.DirectoryPath & "\web").Replace("\\", "\"), myPath, StringComparison.OrdinalIgnoreCase) Then
            Obj.tag = ""
            Obj.image = Nothing
            Obj.text = ""
            MsgBox(Strings(968), MsgBoxStyle.Exclamation)
            Return False
        End If
        ' This comparison uses plain = rather than the case-insensitive compare used for the
        ' application folder.
        If MyParams.WEBFolder.Replace("\\", "\") = myPath Then
            Obj.tag = ""
            Obj.image = Nothing
            Obj.text = ""
            MsgBox(Strings(969), MsgBoxStyle.Exclamation)
            Return False
        End If
        Return True
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        LoadPicture(LogonImg, "")
        CheckPath(LogonImg)
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        On Error Resume Next
        ' CStr turns a Nothing tag into an empty string, so cleared controls are stored as "".
        MyParams.WebPersonalize.LogonImg = CStr(LogonImg.tag)
        MyParams.WebPersonalize.MainImg = CStr(MainImg.tag)
        MyParams.WebPersonalize.Favicon = CStr(favicon.tag)

        MyParams.WebPersonalize.StaticPages = CStr(StaticPages.tag)
        MyParams.WebPersonalize.StyleFile = CStr(StyleFile.tag)
        MyParams.WebPersonalize.TemplateClear = CStr(TemplateClear.tag)
        MyParams.WebPersonalize.TemplateDef = CStr(TemplateDef.tag)
        MyParams.WebPersonalize.OtherPath = CStr(OtherPath.tag)
        MyParams.PortalName = PortalName.Text
        MyParams.WebPersonalize.UseWebPersonalize = UseWebPersonalize.Checked
        MyParams.WEB_Basement = WEB_Basement.Text
        ' Runs after every setting is copied, so it sees the values just entered.
        StartPersonalization()

        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        On Error Resume Next
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        ' LoadPHP may leave the tag Nothing; it is normalized to "" before Text is set and
        ' CheckPath calls ToString on it.
        LoadPHP(StyleFile, "")
        If IsNothing(StyleFile.tag) Then
            StyleFile.tag = ""
        End If
        StyleFile.Text = StyleFile.tag
        CheckPath(StyleFile)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        LoadPHP(TemplateDef, "")
        If IsNothing(TemplateDef.tag) Then
            TemplateDef.tag = ""
        End If
        TemplateDef.Text = TemplateDef.tag
        CheckPath(TemplateDef)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        LoadPHP(TemplateClear, "")
        If IsNothing(TemplateClear.tag) Then
            TemplateClear.tag = ""
        End If
        TemplateClear.Text = TemplateClear.tag
        CheckPath(TemplateClear)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        LoadPHP(StaticPages, "")
        If IsNothing(StaticPages.tag) Then
            StaticPages.tag = ""
        End If
        StaticPages.Text = StaticPages.tag
        CheckPath(StaticPages)
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' The timer is started before SelectDir so its Tick can run while SelectDir is in
        ' progress, sending keystrokes to whichever window has focus then.
        SelTimer.Enabled = True
        SelectDir(OtherPath)
        If IsNothing(OtherPath.tag) Then
            OtherPath.tag = ""
        End If
        If OtherPath.tag.ToString().length > 0 Then
            ' A trailing backslash is appended so CheckPath2 can compare whole folder paths;
            ' "D:\Site" becomes "D:\Site\".
            If OtherPath.tag.ToString()(OtherPath.tag.ToString().length - 1) <> "\" Then OtherPath.tag &= "\"
        End If
        OtherPath.Text = OtherPath.tag
        CheckPath2(OtherPath)
    End Sub
    ''' <summary>
    ''' Compares the whole tag, already ending in "\", against the two forbidden folders, each given
    ''' a trailing "\". For example, with the application in C:\App, choosing C:\App\web gives
    ''' "C:\App\web\", which matches, so the control is cleared.
    ''' </summary>
    Function CheckPath2(ByVal Obj) As Boolean
        On Error Resume Next
        Dim myPath = ""
        myPath = Obj.tag
        If String.Equals((My.Application.Info.DirectoryPath & "\web").Replace("\\", "\") & "\", myPath, StringComparison.OrdinalIgnoreCase) Then
            Obj.tag = ""
            Obj.image = Nothing
            Obj.text = ""
            MsgBox(Strings(968), MsgBoxStyle.Exclamation)
            Return False
        End If
        If MyParams.WEBFolder.Replace("\\", "\") & "\" = myPath Then
            Obj.tag = ""
            Obj.image = Nothing
            Obj.text = ""
            MsgBox(Strings(969), MsgBoxStyle.Exclamation)
            Return False
        End If
        Return True
    End Function
    Private Sub SelTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelTimer.Tick
        ' Disabled first so the keystrokes are sent only once per Button8 click.
        SelTimer.Enabled = False
        SendKeys.Send("{TAB}{TAB}{RIGHT}")
    End Sub

    Private Sub StaticPages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StaticPages.Click

    End Sub
    ''' <summary>
    ''' Polls global key flags for a Ctrl+Enter shortcut that acts as OK, but only while this form
    ''' is the foreground window.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If IsDisposed Then Exit Sub
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' Clearing the Enter flag before saving keeps one key press from triggering the
                ' save on later ticks.
                GlobalEnterDown = False
                Button7_Click(Me, Nothing)
            End If
        End If
    End Sub
    Private Sub UseWebPersonalize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseWebPersonalize.CheckedChanged
        ' Also runs when Shown sets Checked, if the stored value differs from the designer value,
        ' so the group starts in the matching state.
        PersonalizeGroup.Enabled = UseWebPersonalize.Checked
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' Unlike the other image buttons, favicon passes Strings(574) as LoadPicture's second
        ' argument.
        LoadPicture(favicon, Strings(574))
        CheckPath(favicon)
    End Sub
End Class
End Namespace
