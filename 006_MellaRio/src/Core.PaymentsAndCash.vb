' Manages the billing side of the console: it loads payment types from the database into MyParams,
' fills payment combo boxes, and exports selected ListView rows to a tab-separated text file.
' Balance changes and client removals update the local User objects first, then queue a text
' command on SVC_Connector's stacks for the service. GetCashierLVI packs a cashier's settings into
' a ListViewItem, storing most values in the Tag properties of the item and its subitems.
' ReadPaymentParams must run before payments are read, and FillPaymentToCombo calls it itself.
Imports System.IO.Compression
Imports System.Linq
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security
Imports MessagingToolkit.QRCode.Codec
Imports MellaRio.Settings
Imports Newtonsoft.Json
Imports ZedGraph
Imports Ionic.Zip
Partial Module Core
    Friend Sub ReadPaymentParams(ByVal SQLobj As SQL, ByRef NowClosing As Boolean)
        Try
            ' Payment types load once per session; later calls return at once until
            ' PaymentParamsInitialized is cleared.
            If MyParams.PaymentParamsInitialized Then Exit Sub
            ' LoadedInternal is True when the caller supplied no connection, and only then is the
            ' connection closed at the end, so a caller's own connection stays open.
            Dim LoadedInternal As Boolean = IsNothing(SQLobj)
            If Not CheckDB(SQLobj, NowClosing) Then Exit Sub
            If Not IsNothing(SQLobj) Then
                If SQLobj.isConnected Then
                    Dim temp As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT * FROM `payment_params`;", False)
                    ' If the connection dropped during the query, the method leaves before the
                    ' flag is set, so the next call tries again.
                    If Not SQLobj.isConnected Then Exit Sub
                    ' The flag is set before parsing, so a failure further down still leaves
                    ' whatever was loaded counted as initialized.
                    MyParams.PaymentParamsInitialized = True
                    MyParams.Payments.Clear()
                    If Not IsNothing(temp) Then
                        For i = 0 To temp.Count - 1
                            ' A row needs at least four columns: the first three go to
                            ' PaymentTypeInfo and the fourth holds the tags.
                            If temp(i).Length > 3 Then
                                Dim Tags As New Dictionary(Of String, Object)
                                ' Tags are alternating keys and values joined by "||", so
                                ' "a||1||b||2" gives a→"1" and b→"2". A trailing key with no value
                                ' is dropped, and a string without "||" gives no tags.
                                Dim TagStr() As String = Split(temp(i)(3), "||")
                                If TagStr.Length > 1 Then
                                    For si = 0 To TagStr.Length - 1 Step 2
                                        Dim Key As String = TagStr(si)
                                        If TagStr.Length > si + 1 Then
                                            Dim Value As Object = TagStr(si + 1)
                                            ' A repeated key makes Dictionary.Add throw, which the
                                            ' outer Catch logs, and loading stops at that row.
                                            Tags.Add(Key, Value)
                                        End If
                                    Next
                                End If
                                MyParams.Payments.Add(New PaymentTypeInfo(temp(i)(0), temp(i)(1), temp(i)(2), Tags))
                            End If
                        Next
                    End If

                    If Not IsNothing(SQLobj) And LoadedInternal Then
                        Try
                            If Not IsNothing(SQLobj) Then
                                SQLobj.ConnectionClose()
                                SQLobj = Nothing
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

#Region "Billing"
    Friend Sub FillPaymentToCombo(ByVal CurCombo As ComboBox, ByVal PaymentType As PaymentTypeID, ByVal PrevName As String, ByRef NowClosing As Boolean)
        Try

            ' Loads payment types on first use and does nothing after that.
            ReadPaymentParams(Nothing, NowClosing)
            CurCombo.BeginUpdate()
            CurCombo.Items.Clear()
            ' The blank first entry stands for no selected payment.
            CurCombo.Items.Add("")
            For Each Payment In FindIndexCore.GetPaymentsByType(PaymentType)
                CurCombo.Items.Add(Payment.Name)
            Next

            ' Setting Text after filling restores the caller's previous choice.
            CurCombo.Text = PrevName
            CurCombo.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
#End Region
#Region "Export"
    Sub ExportToTXT(ByVal MyForm As Object, ByVal MyList As ListView, Optional ByVal SkipColumns As Short = 0)
        ' The selected indices are copied before the loop, so the export order follows
        ' SelectedIndices. With nothing selected, the array is empty and the method returns below.
        Dim ExportIndexes(MyList.SelectedIndices.Count - 1) As Integer
        MyList.SelectedIndices.CopyTo(ExportIndexes, 0)
        If MyList.SelectedIndices.Count = 0 Then
            GetYesOrNo(Strings(184), "", MsgBoxStyle.Information, 3, False, Windows.Forms.DialogResult.OK)
            Exit Sub
        End If
        Dim SavePRWindow As New ProgressForm
        Dim NeedToClose As Boolean = False
        Try
            Dim SFD As New SaveFileDialog
            SFD.Filter = Strings(185)
            If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                NeedToClose = True
                ' MyForm must expose writable BreakCreation and Cursor properties, since they are
                ' reached by name at run time.
                CallByName(MyForm, "BreakCreation", CallType.Let, False)
                SavePRWindow.ShowMe(Strings(186), MyForm)
                SavePRWindow.ProgressBar1.Maximum = MyList.SelectedIndices.Count
                CallByName(MyForm, "Cursor", CallType.Let, Cursors.WaitCursor)
                Application.DoEvents()
                ' The file is written through file number 1 and filled in a single PrintLine call
                ' after every row is built.
                FileOpen(1, SFD.FileName, OpenMode.Output)

                Dim TextBuild As New System.Text.StringBuilder
                Dim i As Integer
                ' The header lists every column and ends each name with a tab, SkipColumns
                ' included.
                For i = 0 To MyList.Columns.Count - 1
                    TextBuild.Append(MyList.Columns(i).Text & Chr(9))
                Next
                TextBuild.Append(vbNewLine)
                For i = 0 To ExportIndexes.Length - 1
                    ' Reading BreakCreation on each row lets the form stop the export; rows built
                    ' so far are still written.
                    If CallByName(MyForm, "BreakCreation", CallType.Get) Then Exit For
                    Dim tmpLVI As ListViewItem = MyList.Items(ExportIndexes(i))
                    Dim TextLine(tmpLVI.SubItems.Count - 1) As String

                    ' Skipped subitems stay Nothing, and Join writes them as empty fields, so
                    ' columns still line up with the header. For example, with SkipColumns = 1,
                    ' the row A,B,C is written as an empty field, then B, then C, separated by
                    ' tabs.
                    For z = SkipColumns To tmpLVI.SubItems.Count - 1
                        TextLine(z) = tmpLVI.SubItems(z).Text
                    Next
                    TextBuild.AppendLine(Join(TextLine, Chr(9)))
                    ' Value runs from 0 to Count − 1 against a Maximum of Count, so the bar stops
                    ' one step short.
                    SavePRWindow.ProgressBar1.Value = i
                    Application.DoEvents()
                Next

                PrintLine(1, TextBuild.ToString)
                FileClose(1)
            End If
        Catch ex As Exception
            ' The error is shown here, so no saved message follows.
            NeedToClose = False
            ErrorToLog(ex, "", False, True)
        End Try
        Try
            SavePRWindow.Close()
        Catch ex As Exception

        End Try
        ' This message appears whenever a file name was accepted and no error came, even after a cancel.
        If NeedToClose Then GetYesOrNo(Strings(187), "", MsgBoxStyle.Information, 3, False, Windows.Forms.DialogResult.OK)
        CallByName(MyForm, "Cursor", CallType.Let, Cursors.Default)
    End Sub
#End Region

#Region "Remove Clients"
    Sub ClientRemoved_Trigger(ByVal Users As List(Of User))
        Try
            ' The command id is a 15-digit string drawn from the ten digit characters, which fits
            ' in a Long.
            Dim CMDGUID As Long = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            Dim REM_USER_STR As New System.Text.StringBuilder
            AddArgsToString(REM_USER_STR, {"REMOVE_USER", CMDGUID})
            ' All removed users go into one REMOVE_USER command, listed by ShortGUID after the
            ' command id. It is queued only after the loop, so an exception partway through queues
            ' nothing for users already removed locally.
            For Each tmpUsr In Users
                RecentlyDeletedList.Add(New RecentlyDeleted(tmpUsr.Autorize.ShortGUID))
                AddArgsToString(REM_USER_STR, {tmpUsr.Autorize.ShortGUID})
                tmpUsr.Billing.RemovedDate = Now
                RemoveUser(tmpUsr)
            Next
            SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info(REM_USER_STR.ToString, CMDGUID))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' RemoveUser releases each of the user's IP addresses back to its DHCP pool, clears search
    ''' data, moves the user to RemovedUsers, and keeps USERS_TOTAL equal to the array count.
    ''' </summary>
    Sub RemoveUser(ByVal Usr As User)
        Try
            Dim PoolGUID As Long = FindIndexCore.FindDHCPPoolGUIDFromClient(Usr)
            For Each tmpIP In Usr.Autorize.IP_MAC
                SetPool(tmpIP.IP, False, PoolGUID)
            Next
            DeInitDeletedSearchUser(Usr)
            MyParams.RemovedUsers.Add(Usr)
            ' The array is locked so that the removal and the recount are seen together by other
            ' threads.
            SyncLock UsersArray
                UsersArray.Remove(Usr)
                USERS_TOTAL = UsersArray.Count
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
#End Region

#Region "Change Ballance"
    ''' <summary>
    ''' Cashier and PaymentType are the server's: the server takes the cashier of this console's
    ''' logon and the cash payment type.
    ''' </summary>
    Sub AddCash(ByVal Usr As User, ByVal PaySize As Decimal, ByVal ZeroBallance As Boolean, ByVal StartOn1st As Boolean, ByVal Comment As String, ByRef DataAlarm As Boolean, Optional ByVal Cashier As Settings.CashierInfo = Nothing, Optional ByVal NoSendSMS As Boolean = False, Optional ByVal PaymentType As Integer = -1)
        Try
            Dim NewCmd As New System.Text.StringBuilder
            ' The local balance changes at once, and the service gets the same amount through
            ' USERS_ADD_CASH with a fresh command id.
            Usr.Billing.LastCashAdd = Now
            Usr.Billing.Money += PaySize
            AddArgsToString(NewCmd, {Usr.Autorize.ShortGUID, PaySize, ZeroBallance, StartOn1st, Comment, NoSendSMS})
            Dim CMDGUID As Long = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' This queue is locked here, while SetCashDiff and ClientRemoved_Trigger add to
            ' CMD_Stack2 without a lock.
            SyncLock SVC_Connector.CMD_Stack2
                SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info("USERS_ADD_CASH" & Chr(1) & CMDGUID & Chr(1) & NewCmd.ToString, CMDGUID))
            End SyncLock

            ProcessUserState(Usr)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Sub SetCash(ByVal Usr As User, ByVal PaySize As Decimal, ByVal DBActions As Boolean)
        Try
            ' Either permission is enough; the method leaves only when the cashier has neither.
            If Not CheckPermission(CashierPermission.EditMoneyStat) And Not CheckPermission(CashierPermission.ChangeBallance) Then Exit Sub

            ' The flag is raised only around the Money assignment and reset right after, so it
            ' covers this one change.
            Usr.Billing.NoSendSMSAfterChangeBallance = True
            Usr.Billing.Money = PaySize
            Usr.Billing.NoSendSMSAfterChangeBallance = False
            Dim NewCmd As New System.Text.StringBuilder
            AddArgsToString(NewCmd, {PaySize, DBActions, "", Usr.Autorize.ShortGUID})
            ' SetCash goes on CMD_Stack as a bare string with no command id. Its trailing Chr(1)
            ' is trimmed, while AddCash and SetCashDiff use CMD_Stack2 with an id.
            SVC_Connector.CMD_Stack.Add("USERS_SET_CASH" & Chr(1) & NewCmd.ToString.TrimEnd(Chr(1)))

            ProcessUserState(Usr)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Sub SetCashDiff(ByVal Usr As User, ByVal PaySize As Decimal)
        Try
            If Not CheckPermission(CashierPermission.EditMoneyStat) And Not CheckPermission(CashierPermission.ChangeBallance) Then Exit Sub

            Usr.Billing.NoSendSMSAfterChangeBallance = True
            ' SetCashDiff adds a signed difference to the balance, while SetCash replaces the
            ' balance outright.
            Usr.Billing.Money += PaySize
            Usr.Billing.NoSendSMSAfterChangeBallance = False
            Dim NewCmd As New System.Text.StringBuilder
            AddArgsToString(NewCmd, {PaySize, Usr.Autorize.ShortGUID})
            Dim CMDGUID As Long = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info("USERS_SET_CASH_DIFF" & Chr(1) & CMDGUID & Chr(1) & NewCmd.ToString.TrimEnd(Chr(1)), CMDGUID))

            ProcessUserState(Usr)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Builds a row with the columns login, parent group, full name, telephone, email and comment.
    ''' Settings with no column of their own travel in Tag values, and the result is Nothing after
    ''' an error.
    ''' </summary>
    Friend Function GetCashierLVI(ByVal Cashier As CashierInfo, Optional ByVal Quick As Boolean = False) As ListViewItem
        Try
            With Cashier
                Dim StartDate As Date = Now
                Dim NewLVI As New ListViewItem(.CashierLogin, 0)
                NewLVI.Tag = .CashierPermissions
                Dim Subi As New ListViewItem.ListViewSubItem(NewLVI, If(IsNothing(.ParentCashierGroup), "", .ParentCashierGroup.Name))
                Dim TempPerm As New System.Text.StringBuilder
                ' Quick skips the permission scan, leaving the parent-group subitem's Tag as an
                ' empty string.
                If Not Quick Then
                    For Each tmpPerm In .CashierGroups
                        ' Each entry splits on "**" and must begin with a numeric GUID longer than
                        ' five digits. It is kept if it matches a tariff, a group, the null tariff
                        ' or group, or 12211221122112.
                        Dim Args() As String = Split(tmpPerm, "**")
                        If IsNumeric(Args(0)) Then
                            Dim TargetGUID As Long = CLng(Args(0))
                            If TargetGUID.ToString.Length > 5 Then
                                Dim tmpTar As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(TargetGUID, 0)
                                Dim tmpGrp As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(TargetGUID, 0, Nothing)
                                If Not IsNothing(tmpTar) Or Not IsNothing(tmpGrp) Or TargetGUID = NullTarif.GUID Or TargetGUID = NullGroup.GUID Or TargetGUID = 12211221122112 Then
                                    ' A matched tariff is stored as its bare GUID, while other
                                    ' kept entries are stored whole. For example, "123456**x"
                                    ' naming tariff 123456 becomes "123456||".
                                    If Not IsNothing(tmpTar) Then
                                        TempPerm.Append(tmpTar.GUID & "||")
                                    Else
                                        TempPerm.Append(tmpPerm & "||")
                                    End If

                                End If
                            End If
                        End If
                    Next
                End If

                Subi.Tag = TempPerm.ToString
                NewLVI.SubItems.Add(Subi)
                Subi = New ListViewItem.ListViewSubItem(NewLVI, .CashierFIO)
                Subi.Tag = .GUID
                NewLVI.SubItems.Add(Subi)
                Subi = New ListViewItem.ListViewSubItem(NewLVI, .CashierTel)
                Subi.Tag = ._UseMikroREMOTE
                NewLVI.SubItems.Add(Subi)
                NewLVI.SubItems.Add(New ListViewItem.ListViewSubItem(NewLVI, .CashierEmail))
                Dim HideObjText As New System.Text.StringBuilder
                For Each tmpObj In Cashier.HideObjects
                    HideObjText.Append(tmpObj & "|")
                Next
                Dim ToolPanel As New System.Text.StringBuilder
                For Each tmpObj In Cashier.ToolPanel
                    ToolPanel.Append(tmpObj & "|")
                Next
                ' Extra settings go into an eight-element array, in a fixed order that readers of
                ' this Tag must follow; the hidden-object and tool-panel lists are "|"-joined
                ' StringBuilders.
                NewLVI.SubItems(0).Tag = {._UseAPI_Engine, .PersonalParams, .Enabled, .CashierPassword, .AvailableFrom, HideObjText, ToolPanel, ._Access}


                NewLVI.ForeColor = If(.Enabled, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
                NewLVI.SubItems.Add(New ListViewItem.ListViewSubItem(NewLVI, .Comment))
                ' MasterGUID takes precedence over NetMasterGUID; with neither above 999, the
                ' image stays at index 0.
                If Cashier.MasterGUID > 999 Then
                    NewLVI.ImageIndex = 1
                ElseIf Cashier.NetMasterGUID > 999 Then
                    NewLVI.ImageIndex = 2
                End If
                Dim AddDate As Single = (Now - StartDate).TotalSeconds
                Return NewLVI
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Nothing
    End Function
End Module
