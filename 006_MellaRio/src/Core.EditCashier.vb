' Moves cashier and cashier-group data between a list row and the AddKassir edit dialog, and also
' holds small setters for personal billing values and a clipboard export of list rows.
' EditCashierFromLVI unpacks the row's text, tags and the object array in SubItems(0).Tag into the
' dialog, shows it, and on OK packs the edits back into the same row. GetCashierFromLVI then reads
' that row into a Settings.CashierInfo, so both methods must agree on which column and array slot
' holds each value. The edited cashier or group is serialized by SaveLoadCore3 and queued on
' SVC_Connector.CMD_Stack as a command name and XML joined by Chr(1). Errors are logged through
' ErrorToLog rather than raised.
Imports MellaRio.Strings
Imports MellaRio.Settings
Imports MellaRio.ImportNetRealm.EditNRusers
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports Ionic.Zip
Imports System.Net.Sockets
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports MikroREMOTE
Imports System.ServiceProcess

Partial Module Core

    ''' <summary>
    ''' Row layout used here: Text is the login; SubItems(0).Tag is an object array of API flag,
    ''' personal params, enabled flag, password, available-from text, element hash list, previous
    ''' GUID list and Access array (slots 0 to 7); SubItems(1).Tag holds "||"-joined group and
    ''' tariff tags; SubItems(2).Tag the GUID; SubItems(3).Tag the MikroREMOTE flag; LVI.Tag the
    ''' "||"-joined privilege flags. The row and Cashier change only when the dialog returns OK.
    ''' With IsGroup set, ParentCashierGroup must be supplied, since its fields are written on save.
    ''' </summary>
    Friend Sub EditCashierFromLVI(LVI As ListViewItem, ByRef Cashier As Settings.CashierInfo, TP As Toponyms, SQLobj As SQL, Optional IsGroup As Boolean = False, Optional ParentCashierGroup As Settings.CashierGroupInfo = Nothing)
        Try
            Dim SetForm As New AddKassir
            SetForm.Tag = 1
            SetForm.TP = TP
            SetForm.SQLobj = SQLobj

            Dim Splitter() As String = {"||"}

            Dim PrevGUIDS_list As New Generic.List(Of ULong)

            ' A failure anywhere while filling the dialog is logged at the outer Catch and the
            ' dialog still opens with what was loaded so far. For example, an Access array in slot
            ' 7 shorter than SetForm.Access makes Array.Copy throw, which also leaves every
            ' privilege checkbox unset.
            Try
                ' The same "||"-joined tag is rebuilt from the checked tariff and group rows when
                ' the dialog is saved.
                SetForm.SelectedGroups.AddRange(Split(LVI.SubItems(1).Tag, Splitter(0)))

                If IsGroup Then
                    SetForm.Name2.Tag = LVI.Text
                    SetForm.Name2.Text = LVI.Text
                    SetForm.Comment2.Text = LVI.SubItems(5).Text
                    SetForm.AvailableFrom2.Text = LVI.SubItems(0).Tag(4)
                Else
                    SetForm.ChaiserLogin.Tag = LVI.Text
                    SetForm.ChaiserLogin.Text = LVI.Text
                    SetForm.Comment.Text = LVI.SubItems(5).Text
                    SetForm.AvailableFrom.Text = LVI.SubItems(0).Tag(4)
                End If

                SetForm.ChaiserPassword.Text = LVI.SubItems(0).Tag(3)
                SetForm.ChaiserFIO.Text = LVI.SubItems(2).Text

                SetForm.CashierTel.Text = LVI.SubItems(3).Text
                SetForm.CashierEmail.Text = LVI.SubItems(4).Text
                SetForm.MikroRemoteCashier.Checked = LVI.SubItems(3).Tag
                SetForm.API_EngineCashier.Checked = LVI.SubItems(0).Tag(0)
                SetForm.OnOff.Checked = LVI.SubItems(0).Tag(2)

                ' Copies exactly SetForm.Access.Length elements, so slot 7 must hold at least that
                ' many.
                Array.Copy(LVI.SubItems(0).Tag(7), SetForm.Access, SetForm.Access.Length)

                Dim PrevGUIDS As String = LVI.SubItems(0).Tag(6).ToString

                Dim PrevGUIDSlist() As String = PrevGUIDS.Split("|")

                ' Only numeric parts are kept, so empty parts from a trailing "|" are dropped;
                ' these GUIDs are written back unchanged into slot 6 on save.
                For Each PrevGUIDpart As String In PrevGUIDSlist
                    Try
                        If IsNumeric(PrevGUIDpart) Then PrevGUIDS_list.Add(PrevGUIDpart)
                    Catch ex As Exception

                    End Try
                Next

                Splitter(0) = "||"

                ' Each entry is "True" or "False" at the index of a privilege ID, matching the
                ' string built from Perms below.
                Dim CashierCmnts() As String = Split(LVI.Tag, Splitter(0))

                For I As Integer = 0 To CashierCmnts.Length - 1
                    Try
                        If CashierCmnts(I).Length > 0 Then
                            ' Text that is not a Boolean throws here; the error is logged at the
                            ' inner Catch and the loop moves on to the next index.
                            If CType(CashierCmnts(I), Boolean) Then
                                For P As Integer = 0 To SetForm.PermissionsList.Items.Count - 1
                                    ' Exit Try leaves both searches once the ID is found in the
                                    ' first list, so an ID present in both lists is checked only
                                    ' in the first.
                                    If Cashiers_PrivIDs1(P) = I Then
                                        SetForm.PermissionsList.Items(P).Checked = True
                                        Exit Try
                                    End If
                                Next

                                For P As Integer = 0 To SetForm.PermissionsList2.Items.Count - 1
                                    If Cashiers_PrivIDs2(P) = I Then
                                        SetForm.PermissionsList2.Items(P).Checked = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False)
                    End Try
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try

            ' The GUID in SubItems(2).Tag finds the stored cashier; when it is found, the dialog
            ' gets it as CurCashier and, for a plain cashier, its parent group.
            Dim PrevGUID As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(CLng(LVI.SubItems(2).Tag))

            If Not IsNothing(PrevGUID) Then SetForm.CurCashier = PrevGUID

            If IsGroup Then
                SetForm.Text = Strings(1832)

                SetForm.SetCashierGroupPanel()
            Else
                SetForm.Text = Strings(606)

                SetForm.ParentCashierGroup = PrevGUID.ParentCashierGroupGUID
            End If

            If SetForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                'UI settings
                Dim TMP_strn As New StringBuilder
                ' Each unchecked element contributes its tag's hash plus "|", e.g. "123|456|",
                ' which becomes slot 5 of the row tag.
                For Each ElementLVI As ListViewItem In SetForm.ElementsList.Items
                    If Not ElementLVI.Checked Then TMP_strn.Append(GetInt64HashCode(ElementLVI.Tag) & "|")
                Next

                Dim GUIDsList As New StringBuilder
                For Each GUID As ULong In PrevGUIDS_list
                    GUIDsList.Append(GUID & "|")
                Next

                LVI.Text = SetForm.ChaiserLogin.Text
                LVI.SubItems(1).Text = SetForm.ChaiserPassword.Text
                LVI.SubItems(2).Text = SetForm.ChaiserFIO.Text

                LVI.SubItems(3).Text = SetForm.CashierTel.Text
                LVI.SubItems(4).Text = SetForm.CashierEmail.Text

                LVI.SubItems(3).Tag = SetForm.MikroRemoteCashier.Checked

                ' Slot 1 (personal params) is carried over from the old tag because the dialog
                ' does not edit it.
                LVI.SubItems(0).Tag = New Object() {SetForm.API_EngineCashier.Checked, LVI.SubItems(0).Tag(1), SetForm.OnOff.Checked, SetForm.ChaiserPassword.Text, If(IsGroup, SetForm.AvailableFrom2.Text, SetForm.AvailableFrom.Text), TMP_strn.ToString, GUIDsList, SetForm.Access}

                LVI.SubItems(5).Text = If(IsGroup, SetForm.Comment2.Text, SetForm.Comment.Text)

                Dim LVIcmnts As New StringBuilder
                Dim GroupsList As New StringBuilder
                For I As Integer = 0 To SetForm.TarifsList.CheckedItems.Count - 1
                    GroupsList.Append(SetForm.TarifsList.CheckedItems(I).Tag & "||")
                Next
                For I As Integer = 0 To SetForm.GroupsList.CheckedItems.Count - 1
                    GroupsList.Append(SetForm.GroupsList.CheckedItems(I).Tag & "||")
                Next
                Dim IDs1() As Integer = {29}

                ' Perms holds a slot for each row of both lists and each privilege the cashier
                ' had (the row's Tag, read above), so every ID of Cashiers_PrivIDs1/2 and ID 29
                ' fit.
                Dim OwnPerms() As String = Split(LVI.Tag, Splitter(0))
                Dim Perms(Math.Max(SetForm.PermissionsList.Items.Count + SetForm.PermissionsList2.Items.Count, OwnPerms.Length - 1)) As Boolean

                ' A checked row keeps its privilege and the checkbox loops below clear the others;
                ' a privilege no row shows stays as the cashier had it (True past his list).
                For I As Integer = 0 To Perms.Length - 1
                    ' An entry reading "False" yields False; "True" or an empty entry, such as the
                    ' one after the trailing "||", yields True.
                    Perms(I) = I >= OwnPerms.Length OrElse OwnPerms(I) <> CStr(False)
                Next

                ' Privilege 29 is cleared here and the loops below only ever clear, so it always
                ' ends False whatever its checkbox shows.
                For Each ID As Integer In IDs1
                    Perms(ID) = False
                Next

                Dim DescriptionStr As New StringBuilder

                For I As Integer = 0 To SetForm.PermissionsList.Items.Count - 1
                    DescriptionStr.AppendLine(Cashiers_PrivIDs1(I) & " = " & SetForm.PermissionsList.Items(I).Text)
                    ' Only unchecked rows write to Perms; checked rows keep the True set above.
                    If Not SetForm.PermissionsList.Items(I).Checked Then Perms(Cashiers_PrivIDs1(I)) = False
                Next

                For I As Integer = 0 To SetForm.PermissionsList2.Items.Count - 1
                    DescriptionStr.AppendLine(Cashiers_PrivIDs2(I) & " = " & SetForm.PermissionsList2.Items(I).Text)
                    If Not SetForm.PermissionsList2.Items(I).Checked Then Perms(Cashiers_PrivIDs2(I)) = False
                Next

                For I As Integer = 0 To Perms.Length - 1
                    ' Produces "True||False||...||" with a trailing separator, the form the
                    ' loading loop at the top splits.
                    LVIcmnts.Append(Perms(I) & "||")
                Next

                LVI.Tag = LVIcmnts.ToString
                ' Trims the trailing separators left by the two loops above.
                LVI.SubItems(1).Tag = GroupsList.ToString.TrimEnd("|")

                ' These two values are kept from the caller's object because GetCashierFromLVI
                ' fills them from row tags, and they are restored onto the rebuilt cashier.
                Dim InitialColumnsParams As String = Cashier.InitialColumnsParams
                Dim PersonalParams As String = Cashier.PersonalParams

                ' Cashier is ByRef, so the caller receives this newly built object.
                Cashier = GetCashierFromLVI(LVI)

                If Not IsGroup Then
                    ' Master GUIDs are not stored in the row, so they come from the cashier found
                    ' by GUID before the dialog opened.
                    Cashier.MasterGUID = PrevGUID.MasterGUID
                    Cashier.NetMasterGUID = PrevGUID.NetMasterGUID
                End If
                Cashier.InitialColumnsParams = InitialColumnsParams
                Cashier.PersonalParams = PersonalParams
                Cashier.ParentCashierGroupGUID = SetForm.ParentCashierGroup

                Dim Saver As New SaveLoadCore3

                If IsGroup Then
                    ParentCashierGroup.Name = SetForm.Name2.Text
                    ' Permissions, access, groups and flags are taken from the cashier just built
                    ' from the row, so a group gets exactly what the dialog produced for it.
                    ParentCashierGroup.CashierPermissions = Cashier.CashierPermissions
                    ParentCashierGroup.Access = Cashier._Access
                    ParentCashierGroup.AvailableFrom = SetForm.AvailableFrom2.Text
                    ParentCashierGroup.CashierGroups = Cashier.CashierGroups
                    ParentCashierGroup.Comment = SetForm.Comment2.Text

                    ParentCashierGroup.HideObjects = Cashier._HideObjects_
                    ParentCashierGroup.LinkedObjects = Cashier._LinkedObjects
                    ParentCashierGroup.LinkedTarifsFromGroups = Cashier._LinkedTarifsFromGroups
                    ParentCashierGroup.UseAPI_Engine = Cashier._UseAPI_Engine
                    ParentCashierGroup.UseMikroREMOTE = Cashier._UseMikroREMOTE
                    ParentCashierGroup.UsePHP_API = Cashier._UsePHP_API

                    ' The queued entry is the command name, a Chr(1) separator, then the XML of
                    ' the group or cashier.
                    SVC_Connector.CMD_Stack.Add("EDIT_CASHIER_GROUP" & Chr(1) & Saver.GetCashierGroupXMLstring(ParentCashierGroup))
                Else
                    SVC_Connector.CMD_Stack.Add("EDIT_CASHIER" & Chr(1) & Saver.GetCashierXMLstring(Cashier))
                End If

                Saver = Nothing
            End If

            SetForm.Dispose()
            SetForm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a CashierInfo from a row laid out as EditCashierFromLVI writes it. The row is changed
    ''' in place: a missing GUID tag becomes "" and then 0, so the GUID passed on is always numeric.
    ''' On any error the failure is logged and Nothing is returned.
    ''' </summary>
    Friend Function GetCashierFromLVI(CIitm As ListViewItem) As Settings.CashierInfo
        Dim ParsedGroups As Generic.List(Of String)

        Try
            ParsedGroups = New Generic.List(Of String)

            Dim Splitter() As String = {"||"}

            If IsNothing(CIitm.SubItems(2).Tag) Then CIitm.SubItems(2).Tag = ""
            ' Leading and trailing "|" are trimmed before splitting on "||", so a tag such as
            ' "A||B||" yields A and B.
            ParsedGroups.AddRange(Split(CIitm.SubItems(1).Tag.Trim("|"), Splitter(0)))

            If Not IsNumeric(CIitm.SubItems(2).Tag) Then CIitm.SubItems(2).Tag = 0

            Dim MessagesCashierIDs As New Generic.List(Of ULong)

            ' Slot 5 is read as a "|"-separated list and only numeric parts are kept, e.g.
            ' "12|x|34|" gives 12 and 34.
            Dim MessagesCashierIDs_arr() As String = CIitm.SubItems(0).Tag(5).ToString.Split("|")

            For Each Messageentry As String In MessagesCashierIDs_arr
                If IsNumeric(Messageentry) Then MessagesCashierIDs.Add(Messageentry)
            Next

            Dim PrevCashierIDs As New Generic.List(Of ULong)

            Dim PrevCashierIDs_arr() As String = CIitm.SubItems(0).Tag(6).ToString.Split("|")

            For Each Entry As String In PrevCashierIDs_arr
                If IsNumeric(Entry) Then PrevCashierIDs.Add(Entry)
            Next

            Return New Settings.CashierInfo(CIitm.Text,
                                            CIitm.SubItems(0).Tag(3),
                                            CIitm.Tag,
                                            ParsedGroups,
                                            CIitm.SubItems(2).Text,
                                            CIitm.SubItems(2).Tag,
                                            CIitm.SubItems(3).Text,
                                            CIitm.SubItems(4).Text,
                                            MessagesCashierIDs,
                                            PrevCashierIDs,
                                            0, 0, CIitm.SubItems(0).Tag(7)) With {.UseMikroREMOTE = CIitm.SubItems(3).Tag, .InitialColumnsParams = CIitm.SubItems(4).Tag,
                                                       .UseAPI_Engine = CIitm.SubItems(0).Tag(0),
                                                       .PersonalParams = CIitm.SubItems(0).Tag(1),
                                                       .Enabled = CIitm.SubItems(0).Tag(2),
                                                       .Comment = CIitm.SubItems(5).Text,
                                                       .AvailableFrom = CIitm.SubItems(0).Tag(4)}
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the personal credit settings onto the user's billing data; a failure is logged and
    ''' the values set before it stay in place.
    ''' </summary>
    Friend Sub SetPersonalCredit(Usr As User, Algoritm As Integer, CreditSize As Decimal, PersonalCreditPlaneDisable As Boolean, PersonalCreditDisableTime As Date, DisableWithTariffChange As Boolean)
        Try
            Usr.Billing.PersonalCreditAlgoritm = Algoritm
            Usr.Billing.PersonalCredit = CreditSize
            Usr.Billing.PersonalCreditPlaneDisable = PersonalCreditPlaneDisable
            Usr.Billing.PersonalCreditDisableTime = PersonalCreditDisableTime
            Usr.Billing.PersonalCreditDisableAtTariffChanged = DisableWithTariffChange
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as SetPersonalCredit for the personal fee values, including whether services
    ''' are part of the fee.
    ''' </summary>
    Friend Sub SetPersonalPlat(Usr As User, Algoritm As Integer, PlatSize As Decimal, PersonalFeePlaneDisable As Boolean, PersonalFeeDisableTime As Date, PersonalFeeWithServices As Boolean, DisableWithTariffChange As Boolean)
        Try
            Usr.Billing.PersonalFeeAlgoritm = Algoritm
            Usr.Billing.PersonalFee = PlatSize
            Usr.Billing.PersonalFeePlaneDisable = PersonalFeePlaneDisable
            Usr.Billing.PersonalFeeDisableTime = PersonalFeeDisableTime
            Usr.Billing.PersonalFeeWithServices = PersonalFeeWithServices
            Usr.Billing.PersonalFeeDisableAtTariffChanged = DisableWithTariffChange
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes personal fee settings onto a single service entry rather than the user's billing
    ''' data.
    ''' </summary>
    Friend Sub SetServicePersonalPlat(SVC_Handler As CurServiceInfo, Algoritm As Integer, PlatSize As Decimal, PersonalFeePlaneDisable As Boolean, PersonalFeeDisableTime As Date, PersonalFeeDisableAtTariffChanged As Boolean)
        Try
            SVC_Handler.PersonalFeeAlgoritm = Algoritm
            SVC_Handler.PersonalFee = PlatSize
            SVC_Handler.PersonalFeePlaneDisable = PersonalFeePlaneDisable
            SVC_Handler.PersonalFeeDisableTime = PersonalFeeDisableTime
            SVC_Handler.PersonalFeeDisableAtTariffChanged = PersonalFeeDisableAtTariffChanged
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' For type 0 the speed is clamped to 0 to 100 after taking its absolute value, e.g. -150
    ''' becomes 150 and then 100. Other types store SpeedSize unchanged.
    ''' </summary>
    Friend Sub SetPersonalSpeed(Usr As User, UsePersonalGuarantieedSpeed As Boolean, Algoritm As Integer, SpeedSize As Single)
        Try
            Usr.Billing.UsePersonalGuarantieedSpeed = UsePersonalGuarantieedSpeed
            Usr.Billing.PersonalGuarantieedType = Algoritm
            If Usr.Billing.PersonalGuarantieedType = 0 Then
                If SpeedSize < 0 Then SpeedSize = -SpeedSize
                If SpeedSize > 100 Then SpeedSize = 100
            End If
            Usr.Billing.PersonalGuarantieedSpeed = SpeedSize
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected rows to the clipboard as tab-separated text, one line per row, taking
    ''' only the subitems whose indices are in HedersList, in that order. For example, HedersList
    ''' {0, 2} on a row "a", "b", "c" gives "a", a tab, then "c". With nothing selected, a message
    ''' is shown and nothing is copied.
    ''' </summary>
    Public Sub ExportToBuffer(MyForm As Object, MyList As ListView, HedersList() As Integer)

        If MyList.SelectedIndices.Count = 0 Then
            Call GetYesOrNo(Strings(188), "",
                            MsgBoxStyle.Information, 3, False, DialogResult.OK)
        Else

            Try
                ' MyForm is late-bound, so any object with a Cursor property works. The cursor is
                ' restored after the Try block, whether or not an error occurred.
                MyForm.Cursor = Cursors.WaitCursor
                Application.DoEvents()

                Const SEPERATOR As String = vbTab

                Dim TMP_Strns As New StringBuilder

                ' The upper bound Count - 1 gives one slot per selected index, and rows are
                ' visited in SelectedIndices order.
                Dim SelectedInx(MyList.SelectedIndices.Count - 1) As Integer
                MyList.SelectedIndices.CopyTo(SelectedInx, 0)

                For I As Integer = 0 To SelectedInx.Length - 1
                    Dim ELV As ListViewItem = MyList.Items(SelectedInx(I))

                    Dim SplittedString(HedersList.Length - 1) As String
                    Dim _Inx = 0

                    For Each Inx As Integer In HedersList
                        ' Each index in HedersList must exist among the row's subitems, otherwise
                        ' the error is logged and shown and nothing is copied.
                        SplittedString(_Inx) = ELV.SubItems(Inx).Text
                        _Inx += 1
                    Next

                    TMP_Strns.AppendLine(Join(SplittedString, SEPERATOR))

                    ' Lets the UI repaint during long selections.
                    Application.DoEvents()
                Next

                CopyToClipboard(TMP_Strns.ToString)
            Catch ex As Exception
                ErrorToLog(ex, "", False, True)
                Call GetYesOrNo(ex.Message, "",
                            MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
            End Try

            MyForm.Cursor = Cursors.Default
        End If
    End Sub

End Module
