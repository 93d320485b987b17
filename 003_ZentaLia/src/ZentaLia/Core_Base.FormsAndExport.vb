Partial Module Core

    ''' <summary>
    ''' The name of the configuration folder chosen instead of the standard one (CustomConfDir);
    ''' empty while the standard folder is used.
    ''' </summary>
    Friend CustomConfDirName As String = ""

    ''' <summary>
    ''' Set when a configuration older than format 80 was read: the main window's timer then links
    ''' each client address to its pool once, after the pools are read (PoolReadEnded).
    ''' </summary>
    Friend AddIPandPool As Boolean
    Friend PoolReadEnded As Boolean

    ''' <summary>
    ''' The addresses of this machine's own interfaces, as integers (BG_Class refreshes them).
    ''' </summary>
    Friend AllMyIPs As New List(Of Integer)

    ''' <summary>
    ''' When the update channel was last asked.
    ''' </summary>
    Friend LastCheckUpade As Date

    ''' <summary>
    ''' Set by the web-page copy window while it copies its files.
    ''' </summary>
    Friend Clobal_stop_timer As Boolean

    ''' <summary>
    ''' List-view item states of LVITEM.state and stateMask.
    ''' </summary>
    Friend Enum LVIS_Consts As Integer
        LVIS_FOCUSED = &H1
        LVIS_SELECTED = &H2
        LVIS_CUT = &H4
        LVIS_DROPHILITED = &H8
    End Enum

    ''' <summary>
    ''' The system drive as the main window compares drive names: lower case, without the trailing
    ''' path delimiter ("c:" on Windows, "" for "/").
    ''' </summary>
    Friend ReadOnly Property SysDisk As String
        Get
            Return IO.Path.GetPathRoot(If(IsWin, Environment.SystemDirectory, "/")).ToLower.TrimEnd(PathDelemiter)
        End Get
    End Property

    Private _GetMyData As GetingData
    ''' <summary>
    ''' The "getting data" window shown while a slow request runs; a new one after the last was
    ''' closed.
    ''' </summary>
    Friend ReadOnly Property GetMyData As GetingData
        Get
            If IsNothing(_GetMyData) OrElse _GetMyData.IsDisposed Then _GetMyData = New GetingData
            Return _GetMyData
        End Get
    End Property

    ''' <summary>
    ''' Draws the cell borders of the Excel sheet from 1,1 to Row,Col and sets the column widths;
    ''' the cells get the text format "@" unless OnlyTextFormat.
    ''' </summary>
    Friend Sub CreateExcelBorder(Excel As Object, Row As Integer, Col As Integer, Optional OnlyTextFormat As Boolean = False)
        For i = 1 To Col
            Excel.ActiveSheet.Columns(i).ColumnWidth = 22
        Next
        ' Border indexes 7 through 12 are Excel's left, top, bottom, right, inside-vertical and
        ' inside-horizontal edges, so the whole grid gets lines.
        For b As Integer = 7 To 12
            Dim Border As Object = Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).Borders(b)
            Border.LineStyle = 1
            Border.Weight = 2
            Border.ColorIndex = -4105
        Next
        Try
            If Not OnlyTextFormat Then
                Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).NumberFormat = "@"
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the selected rows of MyList to a tab-separated text file the user picks, under a
    ''' header of all column names. The form's BreakCreation stops the export.
    ''' </summary>
    Friend Sub ExportToTXT(ByVal MyForm As Object, ByVal MyList As ListView, Optional ByVal SkipColumns As Short = 0)
        If MyList.SelectedIndices.Count = 0 Then
            MsgBox(Strings(184), MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim ExportIndexes(MyList.SelectedIndices.Count - 1) As Integer
        MyList.SelectedIndices.CopyTo(ExportIndexes, 0)
        Dim SavePRWindow As New ProgressForm
        Dim NeedToClose As Boolean = False
        Try
            Dim SFD As New SaveFileDialog
            SFD.Filter = Strings(185)
            If SFD.ShowDialog = DialogResult.OK Then
                NeedToClose = True
                CallByName(MyForm, "BreakCreation", CallType.Let, False)
                SavePRWindow.ShowMe(Strings(186), MyForm)
                SavePRWindow.ProgressBar1.Maximum = MyList.SelectedIndices.Count
                CallByName(MyForm, "Cursor", CallType.Let, Cursors.WaitCursor)
                Application.DoEvents()
                Dim TextBuild As New System.Text.StringBuilder
                For i As Integer = 0 To MyList.Columns.Count - 1
                    TextBuild.Append(MyList.Columns(i).Text & Chr(9))
                Next
                TextBuild.Append(vbNewLine)
                For i As Integer = 0 To ExportIndexes.Length - 1
                    If CallByName(MyForm, "BreakCreation", CallType.Get) Then Exit For
                    Dim tmpLVI As ListViewItem = MyList.Items(ExportIndexes(i))
                    Dim TextLine(tmpLVI.SubItems.Count - 1) As String
                    For z = SkipColumns To tmpLVI.SubItems.Count - 1
                        TextLine(z) = tmpLVI.SubItems(z).Text
                    Next
                    TextBuild.AppendLine(Join(TextLine, Chr(9)))
                    SavePRWindow.ProgressBar1.Value = i
                    Application.DoEvents()
                Next
                IO.File.WriteAllText(SFD.FileName, TextBuild.ToString)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
        Try
            SavePRWindow.Close()
        Catch ex As Exception
        End Try
        If NeedToClose Then MsgBox(Strings(187), MsgBoxStyle.Information)
        CallByName(MyForm, "Cursor", CallType.Let, Cursors.Default)
    End Sub

    ''' <summary>
    ''' Starts an activation request. Without IgnoreFirstStep the choice window (ActFRM0) opens,
    ''' whose first choice comes back here with IgnoreFirstStep. The request text names this
    ''' machine's device ID and the activation kind; ActivationFinal sends it by mail or copies it.
    ''' Nothing here changes the licence state.
    ''' </summary>
    Friend Sub StartActivation(ByVal ActivationNumber As Integer, Optional IgnoreFirstStep As Boolean = False)
        Try
            If Not IgnoreFirstStep Then
                Dim Frm0 As New ActFRM0
                Frm0.Tag = ActivationNumber
                Frm0.ShowDialog()
                Frm0.Dispose()
                Exit Sub
            End If
            Dim DevID As String = If(DevEngine.AutorizedID.Length > 0, DevEngine.AutorizedID, DevEngine.AutorizedID2)
            Dim NoProblem As Boolean = MyParams.Activation.NoProblem
            Dim Message As String = If(NoProblem, Strings(148), Strings(29)) & DevID.ToUpper
            Dim Texts As New Dictionary(Of Integer, Integer()) From {{1, {217, 218}}, {2, {1239, 1240}}, {4, {1532, 1531}}, {5, {1546, 1547}}, {7, {1827, 1828}}, {8, {1856, 1857}}, {9, {1862, 1863}}}
            If Texts.ContainsKey(ActivationNumber) Then
                If NoProblem Then
                    Message = Strings(Texts(ActivationNumber)(0)) & DevID.ToUpper
                Else
                    MsgBox(Strings(Texts(ActivationNumber)(1)), MsgBoxStyle.Information)
                End If
            End If
            Dim strCmd As String = "mailto:activation@vendor.example?subject=MikroBILL" & If(Not NoProblem, " Upgrade", " ReUpgrade") & "&body=" & Message.Replace("+", "%2B").Replace("?", "%3F")
            With New ActivationFinal
                .CMD = strCmd
                .BaseCMD = Message
                .ShowDialog()
                .Dispose()
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick an image file for the picture box: the picture shows it and its Tag
    ''' keeps the path.
    ''' </summary>
    Friend Sub LoadPicture(Pic As PictureBox, Title As String)
        Try
            Dim OFD As New OpenFileDialog
            OFD.Title = Title
            OFD.Filter = "*.bmp;*.png;*.jpg;*.jpeg;*.gif;*.ico|*.bmp;*.png;*.jpg;*.jpeg;*.gif;*.ico"
            If OFD.ShowDialog = DialogResult.OK Then
                Pic.Image = Image.FromFile(OFD.FileName)
                Pic.Tag = OFD.FileName
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a file for a web-cabinet page: the label's Tag and Text get its path.
    ''' </summary>
    Friend Sub LoadPHP(Lbl As Label, Title As String)
        Try
            Dim OFD As New OpenFileDialog
            OFD.Title = Title
            If OFD.ShowDialog = DialogResult.OK Then
                Lbl.Tag = OFD.FileName
                Lbl.Text = OFD.FileName
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a folder: the label's Tag and Text get its path.
    ''' </summary>
    Friend Sub SelectDir(Lbl As Label)
        Try
            Dim FBD As New FolderBrowserDialog
            If FBD.ShowDialog = DialogResult.OK Then
                Lbl.Tag = FBD.SelectedPath
                Lbl.Text = FBD.SelectedPath
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Colours a pool name field: bad when empty or when a pool has that name already.
    ''' </summary>
    Friend Sub CheckPoolName(Box As TextBox)
        Dim T As String = Box.Text.Trim
        Box.ForeColor = If(T.Length = 0 OrElse FindPoolIndexFromName(T) > -1, Bad_Data_Color, Good_Data_Color)
    End Sub

    ''' <summary>
    ''' Fills the combo box with the names of the clients whose name holds its typed text (all when
    ''' empty), sorted, after a blank entry; the Show flags keep only clients with a mobile number of
    ''' 5 or more characters or a mail of 4 or more. BreakFillClinetsList stops the fill. Unless
    ''' NoDropDown, the list drops down with the typed text kept.
    ''' </summary>
    Friend Sub FillClientsBox(ClientsBOX As ComboBox, Optional NoDropDown As Boolean = False, Optional ShowUsersOnlyWithMobTel As Boolean = False, Optional ShowUsersOnlyWithEmail As Boolean = False)
        Try
            ClientsBOX.DroppedDown = False
            Dim UsersList As New List(Of String)
            Dim CurFilter As String = ClientsBOX.Text.Trim
            Dim MyFilter As String = CurFilter.ToUpper
            UsersList.Add("")
            For i As Integer = 0 To UsersArray.Count - 1
                Dim U As User = UsersArray(i)
                If Not (ShowUsersOnlyWithMobTel AndAlso U.PersonalInfo.MobileTel.Length < 5) AndAlso Not (ShowUsersOnlyWithEmail AndAlso U.PersonalInfo.Mail.Length < 4) Then
                    If MyFilter.Length = 0 OrElse U.Autorize.Client.ToUpper.Contains(MyFilter) Then UsersList.Add(U.Autorize.Client)
                End If
                If BreakFillClinetsList Then
                    BreakFillClinetsList = False
                    Exit Sub
                End If
                If i Mod 20 = 0 Then Application.DoEvents()
            Next
            Dim CurrentSelectPos As Integer = ClientsBOX.SelectionStart
            UsersList.Sort()
            ClientsBOX.Items.Clear()
            ClientsBOX.Items.AddRange(UsersList.ToArray)
            If Not NoDropDown AndAlso UsersList.Count > 0 Then
                ClientsBOX.DroppedDown = True
                ClientsBOX.Text = CurFilter
                ClientsBOX.SelectionStart = CurFilter.Length
            Else
                ClientsBOX.SelectionStart = CurrentSelectPos
            End If
            ClientsBOX.SelectionLength = 0
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The MAC address of this IP as this machine's ARP table knows it; "" when unknown.
    ''' </summary>
    Friend Function GetMac(IP As String, USR As User, Optional NoAlert As Boolean = False, Optional Connection As Object = Nothing) As String
        Try
            Dim MAC As String = Core_Unix.GetMACfromARP(IP.Trim)
            If Not IsNothing(MAC) Then Return MAC
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Sort comparers of the list windows' keys.
    ''' </summary>
    Friend Function CompareDate(a As DateTime, b As DateTime) As Integer
        Return DateTime.Compare(a, b)
    End Function

    Friend Function CompareDecimal(a As Decimal, b As Decimal) As Integer
        Return Decimal.Compare(a, b)
    End Function

    ''' <summary>
    ''' Ignores case and uses the current culture.
    ''' </summary>
    Friend Function CompareString(a As String, b As String) As Integer
        Return String.Compare(a, b, True)
    End Function

    ''' <summary>
    ''' Stops every router thread: their connections are closed and each MT_Base is told to stop and
    ''' woken, as the exit path does.
    ''' </summary>
    Friend Sub StopAllTikThreads()
        Try
            If IsNothing(MT_ThreadController) Then Exit Sub
            For i As Integer = MT_ThreadController.Count - 1 To 0 Step -1
                Dim CC As MT_ControllerObject = MT_ThreadController(i)
                Try
                    For j As Integer = CC.MT_Base_Obj.MT_Objs.Count - 1 To 0 Step -1
                        CC.MT_Base_Obj.MT_Objs.Item(j).MTik.Close()
                        CC.MT_Base_Obj.MT_Objs.Item(j).MTik2.Close()
                        CC.MT_Base_Obj.MT_Objs.Item(j).MTik4.Close()
                    Next
                Catch ex As Exception
                End Try
                Try
                    CC.MT_Base_Obj.StopThisThread = True
                    CC.MT_Base_Thread.Interrupt()
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the routers of the client's tariff (all routers when the tariff names none) to be
    ''' synced, so a new or changed client reaches them.
    ''' </summary>
    Friend Sub RefreshTiks(USR As User, NeedToSync As Boolean)
        Try
            Dim TarifGUID As Long = USR.Billing.Tarif.GUID
            Dim Linked As Boolean = MyParams.ConnectParams.Exists(Function(C) C.LinkedTarifs.IndexOf(TarifGUID) > -1)
            For Each Obj As MikroTikObjects In MyParams.MTikObjects
                If Not Linked OrElse Obj.MyConnection.LinkedTarifs.IndexOf(TarifGUID) > -1 Then Obj.NeedToSync = NeedToSync
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The window that shows the progress of the last save while the program exits.
    ''' </summary>
    Friend BG_WaitForExit As WaitForExit

    Private _ConfigForm As MyConfig
    ''' <summary>
    ''' The settings window; a new one after the last was closed.
    ''' </summary>
    Friend ReadOnly Property ConfigForm As MyConfig
        Get
            If IsNothing(_ConfigForm) OrElse _ConfigForm.IsDisposed Then _ConfigForm = New MyConfig
            Return _ConfigForm
        End Get
    End Property


    ''' <summary>
    ''' The executable path of another process; "" when it cannot be read.
    ''' </summary>
    Friend Function GetProcessPath(P As Process, NoErrors As Boolean) As String
        Try
            Return P.MainModule.FileName
        Catch ex As Exception
            If Not NoErrors Then ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Reads the plugins into PluginsList: one per folder of Plugins under the common profile
    ''' whose Plugin.cfg names it (NAME, TYPE, ID, COMMENT, PHP_COMMAND, ICON lines, as the plugins
    ''' window reads them); a "Disabled" file in the folder turns the plugin off.
    ''' </summary>
    Friend Sub ReadPlugins()
        Dim NewList As New List(Of Plugin)
        Try
            Dim Root As String = Interaction.Environ("allusersprofile") & "\MikroBILL\Plugins\"
            If IO.Directory.Exists(PreparePath(Root)) Then
                For Each PlugFold As String In IO.Directory.GetDirectories(PreparePath(Root))
                    If Not IO.File.Exists(PlugFold & "\Plugin.cfg") Then Continue For
                    Dim PiName As String = "", PiComment As String = "", PiPHParg As String = ""
                    Dim PiType As Plugin.PluginTypes = Plugin.PluginTypes.Unknown
                    Dim PiID As Integer = 100
                    Dim PiIcon As Image = New Bitmap(16, 16)
                    For Each CLine As String In IO.File.ReadAllLines(PlugFold & "\Plugin.cfg", System.Text.Encoding.Default)
                        Dim SpStr As String() = Split(CLine, "=")
                        If SpStr.Length < 2 Then Continue For
                        Select Case SpStr(0).Trim.ToUpper
                            Case "NAME" : PiName = SpStr(1)
                            Case "TYPE"
                                Select Case SpStr(1).Trim.ToUpper
                                    Case "PAYPLUGIN" : PiType = Plugin.PluginTypes.PayPlugin
                                    Case "WEBPLUGIN" : PiType = Plugin.PluginTypes.WebPlugin
                                    Case "KASSAPLUGIN" : PiType = Plugin.PluginTypes.KassaPlugin
                                End Select
                            Case "ID" : Try : PiID = CInt(SpStr(1)) : Catch ex As Exception : ErrorToLog(ex, "", False, False) : End Try
                            Case "COMMENT" : PiComment = SpStr(1)
                            Case "PHP_COMMAND" : PiPHParg = SpStr(1)
                            Case "ICON"
                                If IO.File.Exists(PlugFold & "\" & SpStr(1)) Then PiIcon = Image.FromFile(PlugFold & "\" & SpStr(1))
                        End Select
                    Next
                    If PiName.Length = 0 Then Continue For
                    Dim NewPlugin As New Plugin(PiName, PiID, PiIcon, PiComment, PiPHParg, PiType, Not IO.File.Exists(PlugFold & "\Disabled"))
                    NewPlugin.Folder = PlugFold
                    NewList.Add(NewPlugin)
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        PluginsList = NewList
    End Sub

    Private ShellIcons As New Dictionary(Of String, Icon)
    ''' <summary>
    ''' The icon the system shows for files with this extension, large (32x32) or small (16x16);
    ''' read once per extension and size. The application icon when the system gives none.
    ''' </summary>
    Friend Function GetIconFromShell(ByVal ext As String, ByVal isLargeIcon As Boolean) As Icon
        Dim Key As String = ext.ToLower & If(isLargeIcon, "|L", "|S")
        Dim IC As Icon = Nothing
        If ShellIcons.TryGetValue(Key, IC) Then Return IC
        Try
            Dim TmpFile As String = IO.Path.Combine(IO.Path.GetTempPath, "icon" & ext)
            If Not IO.File.Exists(TmpFile) Then IO.File.WriteAllBytes(TmpFile, New Byte() {})
            IC = Icon.ExtractAssociatedIcon(TmpFile)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        If IsNothing(IC) Then IC = SystemIcons.Application
        IC = If(isLargeIcon, New Icon(IC, 32, 32), New Icon(IC, 16, 16))
        ShellIcons(Key) = IC
        Return IC
    End Function

    ''' <summary>
    ''' Uploads the folder LocalPath with its files and subfolders to RemotePath over the SFTP
    ''' connection, creating the remote folders that are missing and replacing files there.
    ''' </summary>
    Friend Sub SFTP_UploadDirectory(Client As Renci.SshNet.SftpClient, LocalPath As String, RemotePath As String)
        RemotePath = RemotePath.TrimEnd("/"c)
        If Not Client.Exists(RemotePath) Then Client.CreateDirectory(RemotePath)
        For Each F As String In IO.Directory.GetFiles(LocalPath)
            SFTP_UploadFile(Client, F, RemotePath & "/" & IO.Path.GetFileName(F))
        Next
        For Each D As String In IO.Directory.GetDirectories(LocalPath)
            SFTP_UploadDirectory(Client, D, RemotePath & "/" & IO.Path.GetFileName(D))
        Next
    End Sub

    ''' <summary>
    ''' Splits one address ("city, street house-flat") into city, street, house and the part after
    ''' the house, adding each once to MyAddressComponents (at least seven lists): lists 0 to 2 hold
    ''' the city, street and house texts, lists 4 to 6 the same lower-cased without spaces as keys,
    ''' and list 3 the part after the house with "||" and the client's ShortGUID. An empty CurCity,
    ''' CurStreet or CurHome means no filter at that level; an address without a comma adds nothing.
    ''' </summary>
    Friend Sub GetAddressComponentsFromString(ByVal MyAdr As String, ByVal CurStreet As String, ByVal CurCity As String, ByRef MyAddressComponents() As List(Of String), ByVal CurHome As String, ByVal USR As User)
        Try
            If IsNothing(CurStreet) Then CurStreet = ""
            If IsNothing(CurCity) Then CurCity = ""
            If IsNothing(CurHome) Then CurHome = ""
            Dim R As List(Of Integer) = GetCharPoss(MyAdr, ","c, 0, Nothing)
            If R.Count = 0 Then Exit Sub
            Dim ValidChars As New List(Of Char)({"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, ","c})
            Dim City As String = Mid(MyAdr, 1, R(0)).Trim(","c).Trim.Trim(","c)
            AddAddressComponent(MyAddressComponents, 0, City)
            If City <> CurCity And CurCity.Length > 0 Then Exit Sub
            Dim ReadNumberSection As Boolean = False
            ' The added space gives a house number at the very end a following space.
            MyAdr &= " "
            For I As Integer = R(0) + 1 To MyAdr.Length - 1
                Dim CharPos As Integer = ValidChars.IndexOf(MyAdr(I))
                If CharPos = -1 Then
                    ' The first character that is not a digit, comma or space starts the street name.
                    If Not ReadNumberSection And MyAdr(I) <> " "c Then ReadNumberSection = True
                    Continue For
                End If
                If Not ReadNumberSection Then Continue For
                ' A digit right after a period belongs to the street name.
                If MyAdr(I - 1) = "."c Then
                    ReadNumberSection = False
                    Continue For
                End If
                Dim Str As String = Mid(MyAdr, R(0) + 1, I - R(0)).Trim.Trim("-"c)
                If Str.Length <= 2 Then Continue For
                ' A street ending in a digit is cut back at a space or comma to a prefix that is empty
                ' or equals CurStreet; after three other cut points the address is dropped.
                If IsNumeric(Str(Str.Length - 1)) Then
                    Dim BreakedNameCount As Integer = 0
                    For J As Integer = Str.Length - 2 To 2 Step -1
                        If Str(J) = " "c Or Str(J) = ","c Then
                            Dim Str1 As String = Mid(Str, 1, J).Trim
                            If Str1 = CurStreet Or Str1.Length = 0 Then
                                I -= Str.Length - J
                                Str = Str1
                                Exit For
                            ElseIf BreakedNameCount < 3 Then
                                BreakedNameCount += 1
                            Else
                                Exit Sub
                            End If
                        End If
                    Next
                End If
                If Str <> CurStreet And CurStreet.Length > 0 Then Continue For
                AddAddressComponent(MyAddressComponents, 1, Str)
                ' The rest after the street: "12-5" gives house "12" and "5" for list 3; without a
                ' hyphen it is split at spaces, and a single word is the house alone.
                Dim AddStr As String = Mid(MyAdr, I + 1).Trim(" "c).Trim(","c).Trim(" "c)
                Dim AddStrings() As String = AddStr.Split("-"c)
                If AddStrings.Length < 2 Then AddStrings = AddStr.Split(" "c)
                Dim House As String = AddStrings(0).Trim(","c).Trim("."c)
                AddAddressComponent(MyAddressComponents, 2, House)
                If AddStrings.Length > 1 Then
                    Dim Flat As String = AddStrings(1)
                    If Flat.Length > 0 And (House = CurHome Or CurHome.Length = 0) Then
                        If MyAddressComponents(3).IndexOf(Flat & "||" & USR.Autorize.ShortGUID) < 0 Then MyAddressComponents(3).Add(Flat & "||" & USR.Autorize.ShortGUID)
                    End If
                End If
                Exit For
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the text to list Level (0 city, 1 street, 2 house) of the address components unless
    ''' its key (lower case, no spaces) is in list Level + 4 already.
    ''' </summary>
    Private Sub AddAddressComponent(MyAddressComponents() As List(Of String), Level As Integer, Text As String)
        Dim Key As String = Text.Replace(" ", "").ToLower
        If MyAddressComponents(Level + 4).IndexOf(Key) < 0 Then
            MyAddressComponents(Level).Add(Text)
            MyAddressComponents(Level + 4).Add(Key)
        End If
    End Sub

End Module
