' Saves the add/edit client form: a Tag of 0 adds one new client, and a Tag of 1 applies the form
' to every client in SelectedUsers. For a new client it checks the input, the tariff and the
' activation limit, builds a User from the form through GetUserInfo, gives it a ShortGUID no other
' client holds, appends it to UsersArray, writes it to the database and clears the form for the
' next entry. For a bulk edit it replaces each selected client in UsersArray, queues disconnects
' for changed IPs, resets fee dates and router traffic when the tariff changes, and saves each
' one. ChangePool reads the previous address from IpText.Tag and the new one from IpText.Text to
' keep the DHCP pool flags in step.
Namespace ZentaLia
Partial Class AddUsr
    Inherits System.Windows.Forms.Form

    <STAThread>
    Friend Overloads Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If Not IsNothing(AutoSyntaxFRM) Then
                AutoSyntaxFRM.Visible = False
            End If

            ' BreakAction is cleared before any GetUserInfo call, and the checks after each call
            ' leave the handler as soon as it is set.
            BreakAction = False
            ' With the login box locked and the user frame open, the login is copied from the
            ' name.
            If Not LoginText.Enabled And UserFrame.Enabled Then LoginText.Text = NameText.Text
            If Not CheckInput() Then
                BreakCreation = True : Exit Sub
            End If
            ' Trim(" ") removes only spaces from both ends, not tabs or line breaks.
            IpText.Text = IpText.Text.Trim(" ")

            Dim T As Integer

            Dim PT As TimeSpan
            Dim i As Integer
            Dim s As List(Of String)
            Dim OldTarifNAme As String
            ' Any Tag other than 0 takes the edit branch, but only Tag 1 changes clients there.
            If Me.Tag = 0 Then 'Добавляется новый клиент
                ' Creation is refused when the chosen tariff is marked TIGroup, but only when TI
                ' sync is on, TISyncDirection is False and the TI connection may delete users.
                If MyParams.BillParams.SyncToTI AndAlso MyParams.BillParams.TISyncDirection = False Then
                    If MyParams.TIConnectionInfo.CanDeleteUsers Then
                        Dim TI As Settings.TarifInfo = FindIndexCore.FindTarifIndex(TarifsBOX.Text, False, Nothing)
                        If Not IsNothing(TI) Then
                            If TI.TIGroup Then
                                BreakCreation = True
                                MsgBox(Core.Strings.Item(302), MsgBoxStyle.Exclamation)
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                ' This is reached when the client count is at or above the limit; for example, a
                ' limit of 100 with 100 clients shows the limit between strings 99 and 100.
                If MyParams.Activation.USR_LIM <= UsersArray.Count Then
                    BreakCreation = True
                    MsgBox(Core.Strings.Item(99) & " " & MyParams.Activation.USR_LIM & " " & Core.Strings.Item(100), MsgBoxStyle.Information)
                End If


                MyParams.LastDialInClient = DialIn_.SelectedIndex

                If LoginText.Text.Length = 0 Then LoginText.Text = NameText.Text

                ' Index -1 is passed because the new client has no position in UsersArray yet; the
                ' edit branch passes the real index.
                Dim client As User = GetUserInfo(New User, -1)


                If BreakAction Then
                    BreakAction = False
                    Exit Sub
                End If

                ' When IpText.Left is below 7, FixedMAC is cleared; the edit branch applies the
                ' same test.
                If IpText.Left < 7 Then
                    client.Billing.FixedMAC = False
                End If

                client.Billing.CreationDate = Now


                client.Billing.StatusON = True

                client.Billing.SMSFirstSend = True
                client.Billing.SMSSecondSend = True

                ' An unknown group name falls back to NullGroup.
                Dim grR = FindIndexCore.FindGroupIndex(GroupsBOX.Text)
                If Not IsNothing(grR) Then
                    client.Billing.Group = grR
                Else
                    client.Billing.Group = NullGroup
                End If

                ' Dial-in indexes 0 and 1 turn dial-in off, and 2 or more turn it on.
                If DialIn_.SelectedIndex < 2 Then
                    client.Autorize.DialIn = False
                Else
                    client.Autorize.DialIn = True
                End If

                ' The loop calls GetRandomString with length 15 and the digits 0 to 9 until no
                ' existing client has that ShortGUID.
                While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(client.Autorize.ShortGUID, 0, Nothing))
                    client.Autorize.ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                End While

                AddSMSServiceForClient(client)

                ' The client joins UsersArray before the pool flags change and before the database
                ' write.
                UsersArray.Add(client)

                RefreshWorkparams(client.Billing.Tarif, client.Billing.Group)
                ' ChangePool reads IpText.Tag and IpText.Text, so it has to run before IpText is
                ' cleared below.
                ChangePool()
                UpdateUserInDB(client, False, Nothing, False, True)


                MacText.Text = ""
                NameText.Text = ""
                LoginText.Text = ""
                PassText.Text = ""
                IpText.Text = ""
                ' With GenCrendals on, MainFRM fills in fresh credentials for the next client;
                ' otherwise focus returns to the name box.
                If MyParams.BillParams.GenCrendals Then
                    MainFRM.GenNewCrendals(Me, NumOfLogin)
                Else
                    NameText.Select()
                End If


                RefreshTiks(client, True)
                ' The additional IP, MAC, comment, date, login and password lists are emptied so
                ' they are not carried over to the next client.
                AddintionalIP.Clear()
                AddintionalMAC.Clear()
                AddintionalComments.Clear()
                AddintionalCreationDate.Clear()
                AddintionalLogins.Clear()
                AddintionalPasss.Clear()

                LastCreatedUserTime = Now

                ShowPersonalInfo()
                ' This builds a new array with bounds 0 to 3 whose slots start as Nothing.
                AddressComponents = New List(Of String)(3) {}

            Else
                If Me.Tag = 1 Then 'Объединенное изменение всех выбранных клиентов
                    Me.Visible = False
                    Dim st As DateTime = Now
                    IPIndex = 0
                    For i = 0 To SelectedUsers.Count - 1
                        ' A selected client that is no longer in UsersArray gives -1 and is
                        ' skipped.
                        T = UsersArray.IndexOf(SelectedUsers(i))
                        If T >= 0 AndAlso T <= UsersArray.Count - 1 Then
                            OldTarifNAme = UsersArray(T).Billing.Tarif.Name
                            ' s keeps the IPs from before the edit so that changes can be spotted
                            ' after GetUserInfo.
                            s = New List(Of String)
                            For q = 0 To UsersArray(T).Autorize.IP_MAC.Count - 1
                                s.Add(UsersArray(T).Autorize.IP_MAC(q).IP)
                            Next
                            Dim client As User = GetUserInfo(UsersArray(T), T)

                            ' Leaving here stops the whole batch; clients saved in earlier passes
                            ' stay saved.
                            If BreakAction Then
                                BreakAction = False
                                Exit Sub
                            End If

                            Dim WasConnected As Boolean = UsersArray(T).ActiveState.Connected
                            For y = 0 To UsersArray(T).Autorize.IP_MAC.Count - 1
                                If WasConnected And UsersArray(T).Autorize.DialIn Then
                                    If s.Count > y Then
                                        If Not UsersArray(T).Autorize.IP_MAC.Item(y).IP = s(y) And UsersArray(T).Autorize.IP_MAC.Item(y).IP.Length > 6 And s(y).Length > 6 Then
                                            'принудительное отключение сотрудника
                                            Dim str = "DISCONNECT=" & UsersArray(T).ActiveState.ID(y) & "||" & True
                                            UsersArray(T).ActiveState.Connected = False
                                            MyParams.ActionStack.Add(str)
                                        End If
                                    End If
                                End If
                            Next

                            ' The stored client is replaced by the object that GetUserInfo built.
                            UsersArray(T) = client
                            If IpText.Left < 7 Then
                                UsersArray(T).Billing.FixedMAC = False
                            Else
                                ' Otherwise, a client without a fixed MAC takes the MakeFixedMac
                                ' setting.
                                If UsersArray(T).Billing.FixedMAC = False Then UsersArray(T).Billing.FixedMAC = MakeFixedMac
                            End If
                            ' A tariff change is detected by name. Unless DayOrMonthCost is 2,
                            ' FeeDate becomes today, or yesterday when FeeDivSecs2 is nonzero and
                            ' below 40000. FeeTime becomes today plus FeeDivSecs seconds, so 3600
                            ' gives 01:00.
                            If OldTarifNAme <> UsersArray(T).Billing.Tarif.Name Then
                                If UsersArray(T).Billing.Tarif.DayOrMonthCost <> 2 Then
                                    Dim CurTime As DateTime = Today
                                    If UsersArray(T).Billing.FeeDivSecs2 <> 0 And UsersArray(T).Billing.FeeDivSecs2 < 40000 Then
                                        CurTime = CurTime.AddDays(-1).Date
                                    End If
                                    UsersArray(T).Billing.FeeDate = CurTime
                                    UsersArray(T).Billing.FeeTime = Today.AddSeconds(UsersArray(T).Billing.FeeDivSecs)
                                End If
                                ' Traffic is reset with -1, -1 on each linked router that has a
                                ' connection; an error on one router is swallowed and the loop
                                ' moves on to the next.
                                For tn = 0 To MyParams.MTikObjects.Count - 1
                                    Try
                                        If UsersArray(T).Billing.LinkedToTik2(tn, False) Then
                                            If Not IsNothing(MyParams.MTikObjects(tn)) Then
                                                If Not IsNothing(MyParams.MTikObjects(tn).MyConnection) Then
                                                    UsersArray(T).Billing.SetUserMikrotikTraffic(-1, -1, MyParams.MTikObjects(tn).MyConnection.GUID)
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next
                            End If
                            ' Clients on archive tariffs leave the pool flags and DHCP pool
                            ' untouched.
                            If UsersArray(T).Billing.Tarif.Archive = False Then
                                ChangePool()
                            End If

                            ' IpText.Tag holds the previous IP. When it changed, the old address
                            ' is released and the new one is taken, but only in a pool with a GUID
                            ' above 0.
                            If IpText.Tag <> IpText.Text AndAlso UsersArray(T).Billing.Tarif.Archive = False Then
                                Dim PoolGUID = FindIndexCore.FindDHCPPoolGUIDFromClient(UsersArray(T))
                                If PoolGUID > 0 Then
                                    SetPool(IpText.Tag, False, PoolGUID)
                                    SetPool(IpText.Text, True, PoolGUID)
                                End If

                            End If

                            ' Pending window messages are processed on every tenth client (i = 0,
                            ' 10, 20 …) during long batches.
                            If i Mod 10 = 0 Then Application.DoEvents()

                            ' The edit trigger fires only for batches of five clients or fewer.
                            If SelectedUsers.Count <= 5 Then
                                ClientEdited_Trigger(UsersArray.Item(T), False)
                            End If
                            RefreshTiks(client, True)
                            UpdateUserInDB(UsersArray(T), False, Nothing, False, True)
                        End If
                    Next

                    PT = Now - st
                    Dim TotalTime As Integer = PT.TotalMilliseconds

                    Me.Visible = False : MacText.Text = ""
                End If

                ' These lines run after every edit-branch save, including Tag values other than 1.
                NameText.ForeColor = Bad_Data_Color
                LoginText.ForeColor = Bad_Data_Color
                IpText.ForeColor = Bad_Data_Color
                NameText.SelectAll()
                NameText.Select()
            End If

            ' LastRefStates is kept while TemporaruStopActions is set.
            If Not TemporaruStopActions Then MyParams.LastRefStates = Nothing
            ' The main list is filled again, so the new or edited client shows there at once.
            If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
            UsrLbl.Visible = True : Timer1.Enabled = True
            ' A bulk edit closes the form, but adding a client keeps it open for the next entry.
            If Me.Tag = 1 Then Me.Close()
        Catch ex As Exception
            ' Any failure marks the save as broken for callers that read BreakCreation.
            BreakCreation = True
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the pool entry matching IpText.Tag to Status False and the one matching IpText.Text to
    ''' True, skipping any address that FindPoolIndex cannot find (-1). When both are the same
    ''' address, that entry ends as True. Nothing happens while DHCP_POOL is Nothing, and errors are
    ''' only logged.
    ''' </summary>
    Private Sub ChangePool()
        Try
            If Not IsNothing(DHCP_POOL) Then
                Dim i = FindIndexCore.FindPoolIndex(CStr(IpText.Tag))
                If i > -1 Then
                    DHCP_POOL.Item(i).Status = False
                End If
                i = FindIndexCore.FindPoolIndex(IpText.Text)
                If i > -1 Then
                    DHCP_POOL.Item(i).Status = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)

        End Try
    End Sub
End Class
End Namespace
