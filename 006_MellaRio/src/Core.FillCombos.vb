' WinForms combo boxes are filled from the shared settings lists and the user array, and the same
' module also queues start/stop service commands, shows message boxes, opens a MySQL connection
' behind a wait form, and converts dates to and from second counts. The fill routines share a
' pattern: clear the box, optionally add a blank first entry, add names in list order, then set
' Text or SelectedIndex so the caller's value is selected. Service changes update the user's
' in-memory service list first, then build a command for the service connector.
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports System.Threading
Imports MessagingToolkit.QRCode.Codec
Imports MySqlConnector
Imports Newtonsoft.Json

Partial Module Core


#Region "FillClientsBox"

#End Region
    ''' <summary>
    ''' Rebuilds the client dropdown from UsersArray, keeping only users that pass AcceptFilter
    ''' against the text typed so far. The optional flags drop users whose mobile number is shorter
    ''' than 5 characters or whose mail is shorter than 4. Setting BreakFillClinetsList from
    ''' elsewhere during the DoEvents pauses aborts the fill and leaves the old items in place.
    ''' </summary>
    Friend Sub FillClientsBox(ClientsBOX As ComboBox, Optional NoDropDown As Boolean = False, Optional ShowUsersOnlyWithMobTel As Boolean = False, Optional ShowUsersOnlyWithEmail As Boolean = False)
        Try
            ' Painting of the box is frozen while items change; every exit path below releases it
            ' with LockWindowUpdate(0).
            LockWindowUpdate(ClientsBOX.Handle.ToInt32)
            ClientsBOX.DroppedDown = False
            Dim UsersList As New List(Of String)
            Dim MyFilter = ClientsBOX.Text.ToUpper
            ' The filter text is trimmed and has Ё replaced by Е, because it is written back into
            ' the box after the dropdown opens.
            Dim CurFilter = ClientsBOX.Text.Trim.Replace("Ё", "Е")
            ' The blank entry sorts to the top, so the user can clear the choice.
            UsersList.Add("")
            Dim FilterArr As String() = GetFilterVarianArray(MyFilter, False)
            Dim FilterByChk(FilterArr.Length - 1) As Boolean
            For i = 0 To UsersArray.Count - 1
                If Not (ShowUsersOnlyWithMobTel AndAlso UsersArray(i).PersonalInfo.MobileTel.Length < 5) AndAlso Not (ShowUsersOnlyWithEmail AndAlso UsersArray(i).PersonalInfo.Mail.Length < 4) Then
                    If AcceptFilter(UsersArray(i), "", "", FilterArr, FilterByChk, Nothing, True, False, Nothing, False, -1, False, False) Then UsersList.Add(UsersArray(i).Autorize.Client)
                End If
                ' The abort flag is reset here, so one request stops only one fill.
                If BreakFillClinetsList Then
                    BreakFillClinetsList = False
                    LockWindowUpdate(0)
                    Exit Sub
                End If
                If i Mod WM_ERASEBKGND = 0 Then Application.DoEvents()
            Next
            ' The caret position is saved before Items.Clear, which can move it, and put back
            ' afterwards.
            Dim CurrentSelectPos = ClientsBOX.SelectionStart
            UsersList.Sort()
            ClientsBOX.Items.Clear()
            ClientsBOX.Items.AddRange(UsersList.ToArray)
            ClientsBOX.SelectionLength = 0
            ClientsBOX.SelectionStart = CurrentSelectPos
            If NoDropDown = False Then
                ' Opening the dropdown makes the combo box replace its text with a matching item.
                ' After a few message pumps, the typed text and caret are restored, and a caret at
                ' 0 moves to the end of the text.
                If Not ClientsBOX.DroppedDown And UsersList.Count > 0 Then
                    ClientsBOX.DroppedDown = True
                    Cursor.Current = Cursors.Default
                    For i = 0 To 8
                        Application.DoEvents()
                        Thread.Sleep(1)
                    Next
                    ClientsBOX.Text = CurFilter
                    ClientsBOX.SelectionLength = 0
                    ClientsBOX.SelectionStart = If(CurrentSelectPos = 0, CurFilter.Length, CurrentSelectPos)
                End If
            End If
            LockWindowUpdate(0)
        Catch ex As Exception
            ' The unlock can fail as well; the fill's error is the one logged.
            Try
                LockWindowUpdate(0)
            Catch ex2 As Exception
            End Try
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the service to the user's current services at once, then builds a START_SERVICE command
    ''' with fields joined by Chr(1): keyword, command id, service GUID, user ShortGUID, quantity.
    ''' The command goes to the connector's stack unless the caller passes its own list to collect
    ''' commands.
    ''' </summary>
    Public Sub ProcessServiceEnable(SVC_GUID As Int64, Usr As User, Quantity As Decimal, Optional RetToMeCommand As List(Of ServiceConnector.CMD_Stack_info) = Nothing)
        Try
            Dim CurSvc As New CurServiceInfo(SVC_GUID, Now, "", 0, Now, "")
            Usr.Billing.CurServices.Add(CurSvc)
            ' The id is a random string of 15 digits, converted to Int64 on assignment.
            Dim CMD_ID As Int64 = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            Dim Cmd As New ServiceConnector.CMD_Stack_info("START_SERVICE" + Chr(1) & CMD_ID & Chr(1) & SVC_GUID & Chr(1) & Usr.Autorize.ShortGUID & Chr(1) & Quantity, CMD_ID)
            If IsNothing(RetToMeCommand) Then
                SVC_Connector.CMD_Stack2.Add(Cmd)
            Else
                RetToMeCommand.Add(Cmd)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Removes one current-service entry with this GUID, scanning from the end, so only the last
    ''' match goes. The STOP_SERVICE command is built and queued even when nothing matched.
    ''' ForceScripts is concatenated as its Boolean text.
    ''' </summary>
    Public Sub ProcessServiceDisable(SVC_GUID As Int64, Usr As User, Optional ForceScripts As Boolean = False, Optional RetToMeCommand As List(Of ServiceConnector.CMD_Stack_info) = Nothing)
        Try
            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                If Usr.Billing.CurServices(i).DstGUID = SVC_GUID Then
                    Dim Svc = Usr.Billing.CurServices(i)
                    Usr.Billing.CurServices.Remove(Svc)
                    Exit For
                End If
            Next
            Dim CMD_ID As Int64 = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            Dim Cmd As New ServiceConnector.CMD_Stack_info("STOP_SERVICE" + Chr(1) & CMD_ID & Chr(1) & SVC_GUID & Chr(1) & Usr.Autorize.ShortGUID & Chr(1) & ForceScripts, CMD_ID)
            If IsNothing(RetToMeCommand) Then
                SVC_Connector.CMD_Stack2.Add(Cmd)
            Else
                RetToMeCommand.Add(Cmd)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when a TcpClient can bind to this local port on all interfaces, and False when
    ''' binding throws, for example because the port is taken. The result is returned untyped.
    ''' </summary>
    Friend Function CheckPort(Port As Int32)
        Try
            Dim NewPrt As New TcpClient(New IPEndPoint(IPAddress.Parse("0.0.0.0"), Port))
            NewPrt.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Friend Sub ProcessRootServices(Services As List(Of Settings.CustomServiceInfo), Root As Long, ByRef RootLevel As Integer)
    End Sub
    Private Sub _ProcessRootServices(Services As List(Of Settings.CustomServiceInfo), Root As Long, ByRef RootLevel As Integer)
        Return
    End Sub

#Region "USER&BILLING"
    ''' <summary>
    ''' Without the process-services permission, a fixed array of False is returned. Its third
    ''' element alone reflects the promise-payment permission. Otherwise the user's own state array
    ''' is returned, and a missing user is replaced by a fresh User.
    ''' </summary>
    Friend Function GetTurboAndPromisePay(USR As User, Optional IamAdmin As Boolean = False, Optional IgnoreDisableInTarif As Boolean = False) As Object()
        If Not CheckPermission(CashierPermission.ProcessServices) Then
            Return {False, False, CheckPermission(CashierPermission.PromisePayment), False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False}
        End If
        If IsNothing(USR) Then USR = New User
        Return USR.ActiveState.TurboAndPromisePay
    End Function
#End Region

    ''' <summary>
    ''' The caption defaults to a fixed title unless Cap is non-empty, and the message passes
    ''' through ReplaceResourceStrings. In async mode, the dialog runs modally on its own STA thread
    ''' and the function returns Cancel at once. Only the sync mode returns the user's actual
    ''' choice.
    ''' </summary>
    Friend Function ShowMsg(Msg As String, Optional Cap As String = "", Optional AsyncForm As Boolean = True, Optional Alert As Boolean = False, Optional OkCancel As Boolean = False, Optional ReturnType As ScriptMSG.ReturnObjInfo = ScriptMSG.ReturnObjInfo.NoReturn, Optional ShowAfter As Integer = -1) As DialogResult
        Try
            Dim Msg2 As New ScriptMSG
            Msg2.Text = "MikroBILL"
            If Cap.Length > 0 Then Msg2.Text = Cap
            Msg2.ReturnType = ReturnType
            Msg2.Alert = Alert
            Msg2.LblMsg.Text = ReplaceResourceStrings(Msg)
            Msg2.OkCancel = OkCancel
            Msg2.ShowAfter = ShowAfter
            If AsyncForm Then
                Dim t As Thread
                t = New Thread(
                    Sub()
                        Msg2.ShowDialog()
                    End Sub)
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
            Else
                Return Msg2.ShowDialog
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return DialogResult.Cancel
    End Function
    Friend Sub ProcessUserState(Usr As User)
        Try
            Dim d1 = Today.AddYears(-333)
            Dim d2 = Today.AddYears(+333)
            If IsDate(Usr.Autorize.Date1) Then d1 = CDate(Usr.Autorize.Date1)
            If IsDate(Usr.Autorize.Date2) Then d2 = CDate(Usr.Autorize.Date2)
            ' StatusON is recomputed from the user's data at the current time.
            Usr.Billing.StatusON = GetUserStatusON_NEW(Usr, Now)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' True only when the tariff allows one delayed fee per month and a promise payment already
    ''' falls in the current billing period.
    ''' </summary>
    Friend Function OnlyAdminPromisePay(Usr As User) As Boolean
        ' The billing month is shifted forward by FeeDivSecs2 for postfee tariffs and backward by
        ' FeeDivSecs otherwise. For example, a shift of one day on the 1st of a month for a
        ' prepaid tariff gives the previous month.
        Dim CurMonth = If(Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.Postfee, Now.AddSeconds(Usr.Billing.FeeDivSecs2).Month, Now.AddSeconds(-Usr.Billing.FeeDivSecs).Month)
        Dim CurYear = If(Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.Postfee, Now.AddSeconds(Usr.Billing.FeeDivSecs2).Year, Now.AddSeconds(-Usr.Billing.FeeDivSecs).Year)
        Dim CurPromisePayState As Boolean = False
        ' Tariffs whose cost type is below percent compare calendar month and year. The others
        ' count as in-period when the last start is at or after FeeTime, and fewer days than the
        ' previous month's length have passed since FeeTime.
        If Usr.Billing.Tarif.DayOrMonthCost < Settings.Tarif.PayInfoType.percent Then
            CurPromisePayState = Usr.Billing.DelayedPayPrevStart.Month = CurMonth And Usr.Billing.DelayedPayPrevStart.Year = CurYear
        Else
            If Usr.Billing.DelayedPayPrevStart <> Date.MaxValue Then
                Dim BaseDate = Now.AddMonths(-1)
                Dim DaysInMonth = Date.DaysInMonth(BaseDate.Year, BaseDate.Month)
                CurPromisePayState = Usr.Billing.DelayedPayPrevStart >= Usr.Billing.FeeTime And (Now - Usr.Billing.FeeTime).TotalDays < DaysInMonth
            End If
        End If

        If Usr.Billing.Tarif.DelayedFee.DelayedFeeOnlyOneInMonth Then
            If CurPromisePayState Then Return True
        End If
        Return False
    End Function
    Friend Sub FillSkladTypes(sList As ComboBox, Name As String, Optional WithoutZeroValue As Boolean = False)
        Try
            sList.Items.Clear()
            If Not WithoutZeroValue Then sList.Items.Add("")
            For i = 0 To MyParams.StockTypes.Count - 1
                Dim CurLanIP = MyParams.StockTypes(i)
                sList.Items.Add(CurLanIP.Name)
            Next
            sList.Text = Name
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Friend Sub FillLans(lList As ComboBox, LanName As String)
        Try
            ' The existing first item is kept across the refill, so the box must already hold at
            ' least one item; otherwise the error is logged.
            Dim FirstVar As String = lList.Items(0)
            lList.Items.Clear()
            lList.Items.Add(FirstVar)
            For i = 0 To MyParams.LansList.Count - 1
                Dim CurLanIP = MyParams.LansList(i)
                lList.Items.Add(CurLanIP.Name)
            Next
            ' This fixed LanName value selects the kept first item instead of matching by text.
            If LanName = "12211221122112" Then
                lList.SelectedIndex = 0
            Else
                lList.Text = LanName
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub FillPools(pList As ComboBox, PoolName As String, Optional SaveFirstTwo As Boolean = False)
        Try
            pList.BeginUpdate()
            ' With SaveFirstTwo, items 0 and 1 survive and pools are appended after them;
            ' otherwise only a blank entry precedes them.
            If Not SaveFirstTwo Then
                pList.Items.Clear()
                pList.Items.Add("")
            Else
                For i = pList.Items.Count - 1 To 2 Step -1
                    pList.Items.RemoveAt(i)
                Next
            End If
            For i = 0 To MyParams.DHCPPools.Count - 1
                Dim CurLanIP = MyParams.DHCPPools(i)
                pList.Items.Add(CurLanIP.PoolName)
            Next
            pList.Text = PoolName
            pList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    Friend Sub FillMasters(pList As ComboBox, MasterName As String, ByRef AllMasters As List(Of Settings.MasterInfo))
        Try
            pList.Items.Clear()
            pList.Items.Add("")
            ' AllMasters becomes a new list in the same order as the box, so box index minus one
            ' gives the matching master.
            AllMasters = New List(Of Settings.MasterInfo)
            AllMasters.AddRange(MyParams.TicketsMasters)
            For i = 0 To AllMasters.Count - 1
                Dim CurLanIP = AllMasters(i)
                pList.Items.Add(CurLanIP.FIO2)
            Next
            pList.Text = MasterName
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    Friend Sub FillServices(pList As ComboBox, ServiceName As String)
        Try
            pList.Items.Clear()
            pList.Items.Add("")
            For i = 0 To MyParams.ClientServices.Count - 1
                Dim CurLanIP = MyParams.ClientServices(i)
                pList.Items.Add(CurLanIP.Name)
            Next
            pList.Text = ServiceName
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows an optional wait form and runs MySQLConnectorBG.Go on a background thread. The UI
    ''' thread keeps pumping messages every millisecond until that thread stops. Nothing is returned
    ''' if the caller sets NowClosing, passed ByRef and read on each pass, or the wait form's
    ''' BackLink is set.
    ''' </summary>
    Friend Function GetNewSQLConnection(Optional IsNetFlowDB As Boolean = False, Optional BackLabel As Object = Nothing, Optional ByRef NowClosing As Boolean = False, Optional ShowGetingData As Boolean = True,
                                        Optional NoSSL As Boolean = False) As SQL
        Dim NewWait As GetingData = Nothing
        Try
            If ShowGetingData Then
                NewWait = New GetingData
                NewWait.BackLink = NowClosing
                NewWait.Label1.Text = "MySQL. " & Strings(1057) & "."
                NewWait.ShowDelay = 1200
                NewWait.Show()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Try
            If Not IsNothing(BackLabel) Then BackLabel.text = Strings(1057) & " "
            Application.DoEvents()
            Dim MyC As New MySQLConnectorBG(IsNetFlowDB, NoSSL)
            Dim thx = New Thread(AddressOf MyC.Go)
            thx.Start()
            Dim LastTextLenth As Integer
            Do
                Thread.Sleep(1)
                Application.DoEvents()
                If Not IsNothing(BackLabel) Then
                    ' About every 500 loop passes a dot is appended to the label, and the label is
                    ' blanked once its text exceeds 35 characters.
                    If LastTextLenth > 500 Then
                        BackLabel.text = BackLabel.text & "."
                        If BackLabel.text.ToString.Length > 35 Then BackLabel.text = ""
                        LastTextLenth = 0
                    End If
                    LastTextLenth += 1
                End If
                If NowClosing Or (ShowGetingData AndAlso NewWait.BackLink) Then
                    Try
                        If ShowGetingData Then NewWait.Close()
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False)
                    End Try

                    Return Nothing
                End If
            Loop Until thx.ThreadState = Threading.ThreadState.Stopped
            If Not IsNothing(BackLabel) Then BackLabel.text = ""
            Try
                ' Disposed: Close left the box of the monthly report (shown on the report's own
                ' thread as its dialog opens) on screen, and neither its Cancel nor Alt+F4 closed it.
                If ShowGetingData Then NewWait.Dispose()
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try

            ' The connection, or Nothing, is whatever the background Go left in Ret.
            Return MyC.Ret
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Whole seconds since Date.MinValue. DateFromBinary reverses this, except that one fixed count
    ''' maps to Date.MaxValue, and an out-of-range count yields Date.MinValue.
    ''' </summary>
    Friend Function DateToBinary(MyData As Date) As Int64
        Dim MyNewData = CLng((MyData - Date.MinValue).TotalSeconds)
        Return MyNewData
    End Function
    Friend Function DateFromBinary(MyData As Int64) As DateTime
        Try
            If MyData <> 315537897600 Then Return Date.MinValue.AddSeconds(MyData) Else Return Date.MaxValue
        Catch
        End Try
        Return Date.MinValue
    End Function
#Region "UNIXtime"
    Friend Function DateToUNIXtime(MyData As Date) As Int64
        ' Dates before BaseDate give 0; otherwise the result is seconds since 1970-01-01, so
        ' 1970-01-02 gives 86400.
        If MyData < BaseDate Then Return 0
        Dim MyNewData = CLng((MyData - #01/01/1970#).TotalSeconds)
        Return MyNewData
    End Function
    ''' <summary>
    ''' The same offset in milliseconds, without the BaseDate cutoff.
    ''' </summary>
    Friend Function DateToUNIXtime2(MyData As Date) As Int64
        Dim MyNewData = CLng((MyData - #01/01/1970#).TotalMilliseconds)
        Return MyNewData
    End Function
    Friend Function DateFromUNIXtime(Seconds As Int64) As DateTime
        Return (New DateTime(1970, 1, 1, 0, 0, 0)).AddSeconds(Seconds)
    End Function
    ''' <summary>
    ''' The argument is added as milliseconds, mirroring DateToUNIXtime2.
    ''' </summary>
    Friend Function DateFromUNIXtime2(Seconds As Int64) As DateTime
        Return (New DateTime(1970, 1, 1, 0, 0, 0)).AddMilliseconds(Seconds)
    End Function

    ''' <summary>
    ''' Days are counted from BaseDate, not from 1970-01-01.
    ''' </summary>
    Friend Function DaysFromUNIXtime(Days As Integer) As DateTime
        Return BaseDate.AddDays(Days)
    End Function

#End Region

#Region "Traffic"
    ''' <summary>
    ''' Only traffic-type fields are listed. TrafFields is refilled in the same order, so Box index
    ''' i and TrafFields(i) describe the same field. The field whose GUID equals SelItem is
    ''' selected, else the first item.
    ''' </summary>
    Public Sub FillFields(Box As ComboBox, TrafFields As List(Of Settings.Fields), SelItem As Int64)
        Try
            TrafFields.Clear()
            Box.Items.Clear()

            For i = 0 To MyParams.FieldsList.Count - 1
                Dim FI = MyParams.FieldsList(i)
                If FI.FieldType = FieldTypeInfo.Traffic Then
                    Box.Items.Add(FI.FieldName)
                    TrafFields.Add(FI)
                    If FI.GUID = SelItem Then Box.SelectedIndex = Box.Items.Count - 1
                End If
            Next
            If Box.Items.Count > 0 And Box.SelectedIndex = -1 Then Box.SelectedIndex = 0
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
#End Region
#Region "ListViewHelper"
    ''' <summary>
    ''' Returns an item with empty text, image index 0, and one empty subitem per extra column.
    ''' SubItems then has as many entries as the list has columns, so any column index can be set
    ''' directly.
    ''' </summary>
    Public Function RetGoodItem(DstList As ListView) As ListViewItem
        Dim LWI As New ListViewItem("", 0)
        Try
            For i = 1 To DstList.Columns.Count - 1
                LWI.SubItems.Add(New ListViewItem.ListViewSubItem(LWI, ""))
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return LWI
    End Function
#End Region
    ''' <summary>
    ''' Builds the column name in bijective base 26: each step takes (i-1) Mod 26 as a letter offset
    ''' from the User_Credit character code and divides down. For example, 28 gives offset 1 then
    ''' offset 0, so two characters, with the offset-0 one first. Zero or negative input gives an
    ''' empty string.
    ''' </summary>
    Friend Function GetExcelColumnName(ByVal colIndex As Integer) As String
        Dim i = colIndex
        Dim Letter As String = String.Empty
        Dim modd As Integer
        While (i > 0)
            modd = (i - 1) Mod 26
            Letter = Chr(User_Credit + modd) & Letter
            i = (i - modd) \ 26
        End While
        Return Letter
    End Function

End Module
