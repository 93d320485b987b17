''' <summary>
''' The window of one payment plug-in (a row of `payment_params`: its number, name, payment system
''' and parameters). It shows the panel of its payment system only; each box of the panel is a
''' parameter stored under the box's name ("key||value||key||value", as the server reads them), the
''' payment systems or tariffs a fiscal device or bank serves go under the name of their list,
''' joined by "*". OK writes the row to the database and asks the server to read the plug-ins again
''' (UPDATE_PAYMENT_PARAMS).
''' </summary>
Partial Class AddPayment

    ''' <summary>
    ''' The plug-in the window edits; Nothing while it makes a new one.
    ''' </summary>
    Friend Payment As PaymentTypeInfo

    ''' <summary>
    ''' Opens the window on the panel of PaymentType, with the parameters of Pay (a new plug-in for
    ''' Nothing). Call it before ShowDialog.
    ''' </summary>
    Friend Sub EditPayment(PaymentType As PaymentTypeID, Optional Pay As PaymentTypeInfo = Nothing)
        CurPaymentType = PaymentType
        Payment = Pay
        BusinessRUpaymentSystems = New List(Of PaymentTypeID)
        InitPROpaymentSystems = New List(Of PaymentTypeID)
        KITonlinePaymentSystems = New List(Of PaymentTypeID)
        KITterminalFAPaymentSystems = New List(Of PaymentTypeID)
        GreeceGovFiscalizePaymentSystems = New List(Of PaymentTypeID)
        ModulKassaPaymentSystems = New List(Of PaymentTypeID)
        KaspiTariffsAndGroups = New List(Of Long)
        RNKBTariffsAndGroups = New List(Of Long)
        Dim P As Panel = CurPanel()
        For Each C As Control In MainPanel.Controls
            C.Visible = C Is P
        Next
        If IsNothing(P) Then Exit Sub
        P.Location = New Point(0, 0)
        If IsNothing(Pay) Then Exit Sub
        NameBox(P).Text = Pay.Name
        For Each C In Fields(P)
            If Not Pay.Params.ContainsKey(C.Name) Then Continue For
            Dim V As String = CStr(Pay.Params(C.Name))
            If TypeOf C Is CheckBox Then
                CType(C, CheckBox).Checked = CBool(V)
            ElseIf TypeOf C Is RadioButton Then
                CType(C, RadioButton).Checked = CBool(V)
            ElseIf TypeOf C Is ComboBox Then
                If IsNumeric(V) AndAlso CInt(V) < CType(C, ComboBox).Items.Count Then CType(C, ComboBox).SelectedIndex = CInt(V)
            Else
                C.Text = V
            End If
        Next
        Dim Key As String = ""
        Dim L As IList = PanelList(Key)
        If Not IsNothing(L) AndAlso Pay.Params.ContainsKey(Key) Then
            For Each Part In CStr(Pay.Params(Key)).Split("*"c)
                If IsNumeric(Part) Then L.Add(If(TypeOf L Is List(Of Long), CObj(CLng(Part)), CObj(CType(CInt(Part), PaymentTypeID))))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The panel of the payment system: its type's name followed by "Panel", but for the few named
    ''' otherwise.
    ''' </summary>
    Private Function CurPanel() As Panel
        Dim PanelName As String = CurPaymentType.ToString
        Select Case CurPaymentType
            Case PaymentTypeID.Yandex_Kassa : PanelName = "YaKassa"
            Case PaymentTypeID.BusinessRU : PanelName = "Business"
        End Select
        Return TryCast(MainPanel.Controls(PanelName & "Panel"), Panel)
    End Function

    ''' <summary>
    ''' The box of the plug-in's name: the panel's …NameText, or its …Name where it has none.
    ''' </summary>
    Private Function NameBox(P As Panel) As TextBox
        Dim Boxes = P.Controls.OfType(Of TextBox)()
        Return If(Boxes.FirstOrDefault(Function(B) B.Name.EndsWith("NameText")), Boxes.FirstOrDefault(Function(B) B.Name.EndsWith("Name")))
    End Function

    ''' <summary>
    ''' The boxes, check boxes, options and lists of the panel and of the groups in it, but its name
    ''' box.
    ''' </summary>
    Private Function Fields(P As Control) As List(Of Control)
        Dim Res As New List(Of Control)
        Dim NB As TextBox = If(TypeOf P Is Panel AndAlso P Is CurPanel(), NameBox(CType(P, Panel)), Nothing)
        For Each C As Control In P.Controls
            If TypeOf C Is TextBox Or TypeOf C Is CheckBox Or TypeOf C Is RadioButton Or TypeOf C Is ComboBox Then
                If C IsNot NB Then Res.Add(C)
            ElseIf C.HasChildren Then
                Res.AddRange(Fields(C))
            End If
        Next
        Return Res
    End Function

    ''' <summary>
    ''' The list of payment systems (or tariffs and groups) the panel's plug-in serves, with the name
    ''' it is stored under; Nothing for a payment system without one.
    ''' </summary>
    Private Function PanelList(ByRef Key As String) As IList
        Select Case CurPaymentType
            Case PaymentTypeID.BusinessRU : Key = "BusinessRUpaymentSystems" : Return BusinessRUpaymentSystems
            Case PaymentTypeID.InitPRO : Key = "InitPROpaymentSystems" : Return InitPROpaymentSystems
            Case PaymentTypeID.KITonline : Key = "KITonlinePaymentSystems" : Return KITonlinePaymentSystems
            Case PaymentTypeID.KITterminalFA : Key = "KITterminalFAPaymentSystems" : Return KITterminalFAPaymentSystems
            Case PaymentTypeID.GreeceGov : Key = "GreeceGovFiscalizePaymentSystems" : Return GreeceGovFiscalizePaymentSystems
            Case PaymentTypeID.Kaspi : Key = "KaspiTariffsAndGroups" : Return KaspiTariffsAndGroups
            Case PaymentTypeID.RNKB : Key = "RNKBTariffsAndGroups" : Return RNKBTariffsAndGroups
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The name must be there and no other plug-in of the payment system may have it; a bad name is
    ''' shown in the bad-data colour and refused with a message.
    ''' </summary>
    Private Function CheckPayment() As Boolean
        Dim P As Panel = CurPanel()
        If IsNothing(P) Then Return False
        Dim NB As TextBox = NameBox(P)
        Dim Other As PaymentTypeInfo = FindIndexCore.FindPaymentByName(NB.Text.Trim, CurPaymentType)
        Dim Good As Boolean = NB.Text.Trim.Length > 0 AndAlso (IsNothing(Other) OrElse Other Is Payment)
        NB.ForeColor = If(Good, Good_Data_Color, Bad_Data_Color)
        If Not Good Then
            MsgBox(If(NB.Text.Trim.Length = 0, Strings(234), Strings(7)), MsgBoxStyle.Exclamation)
            NB.Focus()
        End If
        Return Good
    End Function

    ''' <summary>
    ''' Writes the plug-in to `payment_params` (a new one gets a new number) and tells the server.
    ''' </summary>
    Friend Function SavePayment() As Boolean
        If Not CheckPayment() Then Return False
        Dim P As Panel = CurPanel()
        Dim Tags As New List(Of String)
        For Each C In Fields(P)
            Tags.Add(C.Name)
            If TypeOf C Is CheckBox Then
                Tags.Add(CStr(CType(C, CheckBox).Checked))
            ElseIf TypeOf C Is RadioButton Then
                Tags.Add(CStr(CType(C, RadioButton).Checked))
            ElseIf TypeOf C Is ComboBox Then
                Tags.Add(CStr(CType(C, ComboBox).SelectedIndex))
            Else
                Tags.Add(C.Text.Trim)
            End If
        Next
        Dim Key As String = ""
        Dim L As IList = PanelList(Key)
        If Not IsNothing(L) Then
            Tags.Add(Key)
            Tags.Add(Join(L.Cast(Of Object).Select(Function(X) CStr(CLng(X))).ToArray, "*"))
        End If
        Dim SQLobj As SQL = Nothing
        If Not CheckDB(SQLobj, NowClosing) Then Return False
        Dim GUID As Long = If(IsNothing(Payment), CLng(GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)), Payment.GUID)
        SQLobj.ExecuteSQLparams("REPLACE INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (@p0, @p1, @p2, @p3);", False, GUID, NameBox(P).Text.Trim, CInt(CurPaymentType), Join(Tags.ToArray, "||"))
        Dim Ok As Boolean = SQLobj.SQL_Status = "ОК"
        SQLobj.ConnectionClose()
        If Not Ok Then Return False
        MyParams.PaymentParamsInitialized = False
        SVC_Connector.Send("UPDATE_PAYMENT_PARAMS")
        Return True
    End Function

    ''' <summary>
    ''' Picks what the plug-in serves from a checked list: payment systems (cash at the cashier's
    ''' and the systems of the plug-ins there are) or tariffs and groups.
    ''' </summary>
    Private Sub PickList(Anchor As Control)
        Dim Key As String = ""
        Dim L As IList = PanelList(Key)
        If IsNothing(L) Then Exit Sub
        ReadPaymentParams(Nothing, NowClosing)
        Dim Items As New List(Of ListViewItem)
        If TypeOf L Is List(Of Long) Then
            For Each T In MyParams.Tarifs
                Items.Add(New ListViewItem(T.Name) With {.Tag = T.GUID, .Checked = L.Contains(T.GUID)})
            Next
            For Each G In MyParams.Groups
                Items.Add(New ListViewItem(G.Name) With {.Tag = G.GUID, .Checked = L.Contains(G.GUID)})
            Next
        Else
            For Each T In MyParams.Payments.Select(Function(X) X.PaymentType).Prepend(PaymentTypeID.Cashier).Distinct
                Items.Add(New ListViewItem(T.ToString) With {.Tag = T, .Checked = L.Contains(T)})
            Next
        End If
        PickChecked(Items, Anchor)
        L.Clear()
        For Each I In Items.Where(Function(X) X.Checked)
            L.Add(I.Tag)
        Next
    End Sub

#Region "Buttons"
    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        Try
            If Not SavePayment() Then Exit Sub
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Checks the name as OK would, without saving.
    ''' </summary>
    Private Sub CheckButton_Click(sender As Object, e As EventArgs) Handles CheckButton.Click
        If CheckPayment() Then GetYesOrNo(Strings(85), "", MsgBoxStyle.Information, 3, False, DialogResult.OK)
    End Sub

    Private Sub PaymentSystemsBTN_Click(sender As Object, e As EventArgs) Handles BusinessRUpaymentSystemsBTN.Click, InitPROpaymentSystemsBTN.Click
        PickList(CType(sender, Control))
    End Sub
#End Region

#Region "Input checks"
    Private Sub VivaWallet_SourceCode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles VivaWallet_SourceCode.KeyPress, iPayLegalID.KeyPress, iPayMerchantID.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub VivaWallet_SourceCode_TextChanged(sender As Object, e As EventArgs) Handles VivaWallet_SourceCode.TextChanged
        CheckInt(sender, True, 9999, 0)
    End Sub
#End Region

End Class
