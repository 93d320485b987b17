' Lists plugin folders in a dialog and lets the user switch each one on or off by writing or
' deleting a "Disabled" marker file in its folder. Loading scans every subfolder of the shared
' plugins directory, reads its Plugin.cfg into a Plugin object and keeps a parallel flag array,
' CheckedPlugins, indexed by list position. The ListView runs in virtual mode, so every row is
' built on demand from PrivPluginList and CheckedPlugins. Clicks near the left edge flip a flag,
' and the OK button writes those flags back to disk before calling ReadPlugins.
Imports System.IO

Namespace ZentaLia
Public Class PluginsForm

    Private PrivPluginList As New List(Of Plugin)
    ''' <summary>
    ''' True at an index means that plugin's "Disabled" marker exists or is to be created. Room for
    ''' 1000 entries is reserved during the scan, and the array is cut to the plugin count
    ''' afterwards.
    ''' </summary>
    Dim CheckedPlugins(999) As Boolean

    Private Sub PluginsForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try

            ImageList1.Images.Clear()
            ' Only folders that hold a Plugin.cfg are used. Any exception here, including one from
            ' enumerating the directory, stops the whole scan at the outer handler.
            For Each plugfold As String In IO.Directory.GetDirectories(PreparePath(Interaction.Environ("allusersprofile") & "\MikroBILL\Plugins\"))
                If IO.File.Exists(plugfold & "\Plugin.cfg") Then
                    Dim piCfg As String() = IO.File.ReadAllLines(plugfold & "\Plugin.cfg", System.Text.Encoding.Default)

                    Dim piName As String = ""
                    Dim piComment As String = ""
                    Dim piD As String = ""
                    ' Despite the name, this is True when the plugin is disabled, because it tests
                    ' for the marker file. It is inverted when passed to the Plugin constructor.
                    Dim piEnabled As Boolean = File.Exists(plugfold & "\Disabled")
                    Dim piType As Plugin.PluginTypes = Plugin.PluginTypes.Unknown
                    ' A folder whose config has no ID line keeps 100 as its ID.
                    Dim piID As Integer = 100
                    Dim piFolder As String = plugfold
                    Dim piPHParg As String = ""
                    Dim piScr As New Bitmap(16, 16)
                    For Each CLine As String In piCfg
                        ' Split breaks on every "=", and only the first two pieces are used. For
                        ' example, "COMMENT=a=b" stores just "a". Lines without "=" are skipped,
                        ' and keys are matched case-insensitively.
                        Dim spstr As String() = Split(CLine, "=")
                        If spstr.Length > 1 Then
                            spstr(0) = spstr(0).Trim.ToUpper
                            Select Case spstr(0)
                                Case "NAME"
                                    piName = spstr(1)
                                Case "TYPE"
                                    ' Unrecognised type names leave the type as Unknown.
                                    Select Case spstr(1).Trim.ToUpper
                                        Case "PAYPLUGIN"
                                            piType = Plugin.PluginTypes.PayPlugin
                                        Case "WEBPLUGIN"
                                            piType = Plugin.PluginTypes.WebPlugin
                                        Case "KASSAPLUGIN"
                                            piType = Plugin.PluginTypes.KassaPlugin
                                    End Select
                                Case "ID"
                                    ' A non-numeric ID is logged and the ID keeps its previous
                                    ' value, so the scan goes on.
                                    Try
                                        piID = CInt(spstr(1))
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False)
                                    End Try
                                Case "COMMENT"
                                    piComment = spstr(1)
                                Case "PHP_COMMAND"
                                    piPHParg = spstr(1)
                                Case "ICON"
                                    If File.Exists(plugfold & "\" & spstr(1)) Then
                                        Try
                                            Using fileImg As Image = Image.FromFile(plugfold & "\" & spstr(1))
                                                ' The image is copied into a new Bitmap and the
                                                ' loaded one is disposed, so the icon file is not
                                                ' held open. If loading fails, the blank 16x16
                                                ' bitmap stays.
                                                piScr = New Bitmap(fileImg)
                                            End Using
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                    End If
                            End Select
                        End If
                    Next
                    ' A config without a NAME line is ignored, so the folder gets no row.
                    If piName.Length > 0 Then
                        Dim NewPlugin As New Plugin(piName, piID, piScr, piComment, piPHParg, piType, Not piEnabled)
                        NewPlugin.Folder = piFolder
                        ' The flag is stored at the index the plugin is about to take, which keeps
                        ' CheckedPlugins in step with PrivPluginList.
                        CheckedPlugins(PrivPluginList.Count) = piEnabled
                        PrivPluginList.Add(NewPlugin)
                        Try
                            ' Images are added in plugin order, so a plugin's list index also
                            ' serves as its image index.
                            ImageList1.Images.Add(piScr)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False)
                        End Try
                    End If
                End If
            Next
            PluginsList.VirtualListSize = PrivPluginList.Count
            ' With no plugins this becomes ReDim to -1, which gives an empty array, so the save
            ' loop does nothing.
            ReDim Preserve CheckedPlugins(PluginsList.VirtualListSize - 1)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub PluginsForm_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        LastRowFullSize(PluginsList, 0)
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            ' A False flag removes the marker, which enables the plugin. A True flag creates an
            ' empty marker, which disables it. Both steps are skipped when the file is already in
            ' that state.
            For i As Integer = 0 To CheckedPlugins.Length - 1
                If CheckedPlugins(i) = False Then
                    If File.Exists(PrivPluginList(i).Folder & "\Disabled") Then Kill(PrivPluginList(i).Folder & "\Disabled")
                Else
                    If Not File.Exists(PrivPluginList(i).Folder & "\Disabled") Then File.Create(PrivPluginList(i).Folder & "\Disabled").Close()
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        ' ReadPlugins runs even if writing a marker failed, because it sits outside the Try.
        ReadPlugins()
        Me.Close()
    End Sub

    Private Sub PluginsForm_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        ' Any error from enabling double buffering is ignored.
        On Error Resume Next
        EnableDoubleBuffer(Me.PluginsList)
    End Sub

    Private Sub PluginsList_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PluginsList.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Try
                ' Only clicks within the first 18 pixels, the checkbox and icon area, toggle a
                ' flag. Refresh makes the virtual list rebuild its rows from the updated array.
                If e.X <= 18 Then
                    Dim selIT As ListViewItem = PluginsList.GetItemAt(e.X, e.Y)
                    If Not IsNothing(selIT) Then
                        CheckedPlugins(selIT.Index) = Not CheckedPlugins(selIT.Index)
                    End If
                    PluginsList.Refresh()
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try
        End If
    End Sub

    Private Sub PluginsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles PluginsList.RetrieveVirtualItem
        Try
            Dim index As Integer = e.ItemIndex

            ' The second argument is the image index, which matches the plugin's position in the
            ' list.
            Dim NewListItem As New ListViewItem(PrivPluginList(index).Name, index)

            NewListItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() _
                                          {New ListViewItem.ListViewSubItem(NewListItem, PrivPluginList(index).Comment)})
            ' The checkbox shows enabled plugins as checked. Disabled plugins, those with a True
            ' flag, are unchecked and drawn in opaque dark grey, alpha 255 and RGB 95,95,95.
            NewListItem.Checked = True
            If CheckedPlugins(index) = True Then
                NewListItem.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(95, Byte), Integer), CType(CType(95, Byte), Integer), CType(CType(95, Byte), Integer))
                NewListItem.Checked = False
            End If

            e.Item = NewListItem
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            ' A virtual ListView needs an item for every requested index, so a fallback item is
            ' supplied when building the row fails.
            e.Item = RetGoodItem(CType(sender, ListView))
        End Try
    End Sub

    Private Sub PluginsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PluginsList.SelectedIndexChanged
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            ' The help text is opened through the shell's file association, and only if it exists
            ' next to the application.
            If File.Exists(My.Application.Info.DirectoryPath & "\Scripts\Plugins.txt") Then
                Dim p As Process = Process.Start(My.Application.Info.DirectoryPath & "\Scripts\Plugins.txt")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
End Namespace
