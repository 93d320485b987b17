' Handles events for a user-entry form: clipboard copy and paste for IpText, per-field checks that
' pass keystrokes and text to shared checkers, contract-number generation and address
' autocomplete. The address path runs from ADR key events into ProcessAddress. ProcessAddress
' splits the text into up to four parts in AddressArray, picks Stage from the cursor position,
' fills AddressComponents through GetAddressComponents and shows AutoSyntaxFRM with matching
' suggestions. CloseAutoSyntax writes the chosen suggestion back into the part named by Stage. The
' handlers share the fields AddressArray, Stage, AutoSyntaxFRM, CtrlDown and NoProcessFocus, so
' ProcessAddress must run before CloseAutoSyntax for Stage and AddressArray to describe the
' current text.
Imports ZentaLia.Core
Imports ZentaLia.InputCore
Imports System.Windows.Forms
Imports System.Collections.Generic

Namespace ZentaLia
Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the selected text of IpText to the clipboard; On Error Resume Next keeps any
    ''' clipboard failure from reaching the user.
    ''' </summary>
    Private Sub СкопироватьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles СкопироватьToolStripMenuItem.Click
        On Error Resume Next
        If IpText.SelectionLength > 0 Then
            ' SetText raises an error on an empty selection, so the clipboard is only touched
            ' when text is selected.
            Clipboard.Clear()
            Clipboard.SetText(IpText.SelectedText)
        End If
    End Sub

    ''' <summary>
    ''' Pastes clipboard text over the current IpText selection; missing or empty clipboard text
    ''' leaves the field unchanged.
    ''' </summary>
    Private Sub ВставитьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ВставитьToolStripMenuItem.Click
        On Error Resume Next
        Dim MyString As String = ""
        MyString = Clipboard.GetText
        If Not IsNothing(MyString) Then
            If MyString.Length > 0 Then
                IpText.SelectedText = MyString
            End If
        End If
    End Sub

    ''' <summary>
    ''' While PersonalCheck is disabled, a new check is undone at once. Setting Checked to False
    ''' raises this event again, and that nested call reaches ProcessButtons, so ProcessButtons
    ''' still runs once before the outer call exits.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged_1(sender As Object, e As EventArgs) Handles PersonalCheck.CheckedChanged
        If Not PersonalCheck.Enabled Then
            If PersonalCheck.Checked Then
                PersonalCheck.Checked = False
                Exit Sub
            End If
        End If
        ProcessButtons()
    End Sub

    Private Sub DOG_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DOG.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DOG_TextChanged(sender As Object, e As EventArgs) Handles DOG.TextChanged
        On Error Resume Next
        CheckContract(sender)
    End Sub

    Private Sub FIO_KeyPress(sender As Object, e As KeyPressEventArgs) Handles FIO.KeyPress

    End Sub

    ''' <summary>
    ''' Unlike the other text fields, which pass 0 or 2 as the last argument to CheckEtalon, FIO
    ''' passes -1.
    ''' </summary>
    Private Sub FIO_TextChanged(sender As Object, e As EventArgs) Handles FIO.TextChanged
        CheckEtalon(sender, True, -1)
    End Sub

    ''' <summary>
    ''' A synthetic Back key skips the key filter in ProcessAddress, so a double-click always
    ''' rebuilds the suggestions for the current cursor position.
    ''' </summary>
    Private Sub ADR_DoubleClick(sender As Object, e As EventArgs) Handles ADR.DoubleClick
        ProcessAddress(sender, New KeyEventArgs(Keys.Back), sender)
    End Sub

    ''' <summary>
    ''' Holding Ctrl or Shift sets CtrlDown, and ProcessAddress then ignores key-ups. For example,
    ''' in Ctrl+V the key-up of V is ignored, so pasting does not open the popup.
    ''' </summary>
    Private Sub ADR_KeyDown(sender As Object, e As KeyEventArgs) Handles ADR.KeyDown
        If e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.ShiftKey Then
            CtrlDown = True
        End If

        ' When the cursor is not at the start, Up shifts SelectionStart one character right and
        ' Down shifts it one character left, except when Down is pressed just before the last
        ' character.
        If e.KeyCode = Keys.Up And ADR.SelectionStart > 0 Then
            ADR.SelectionStart += 1
        End If
        If e.KeyCode = Keys.Down And ADR.SelectionStart > 0 And ADR.SelectionStart <> ADR.Text.Length - 1 Then
            ADR.SelectionStart -= 1
        End If

    End Sub

    Private Sub ADR_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ADR.KeyPress

    End Sub

    ''' <summary>
    ''' Releasing a modifier only clears CtrlDown; every other key-up re-runs the address
    ''' autocomplete against ADR.
    ''' </summary>
    Private Sub ADR_KeyUp(sender As Object, e As KeyEventArgs) Handles ADR.KeyUp
        If e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.ShiftKey Then
            CtrlDown = False
            Exit Sub
        End If

        ProcessAddress(sender, e, ADR)
    End Sub


    ''' <summary>
    ''' Parses Area.Text into city, street, building and flat, finds the part under the cursor and
    ''' fills, positions and selects the suggestion popup for that part. It is called from key-ups,
    ''' from double-clicks and from CloseAutoSyntax.
    ''' </summary>
    Public Sub ProcessAddress(sender As Object, e As KeyEventArgs, Area As TextBox)
        On Error Resume Next
        ' Skips processing while a modifier key is held down, as set by ADR_KeyDown.
        If CtrlDown Then Exit Sub
        Dim ShowedFromKeyDown As Boolean = False


        ' Down moves focus into the visible popup list. When the popup is hidden, Down marks
        ' ShowedFromKeyDown instead, so the popup is built here and focus is not handed back to
        ' Area at the end.
        If e.KeyData = Keys.Down Then
            If Not IsNothing(AutoSyntaxFRM) Then
                If AutoSyntaxFRM.Visible Then
                    AutoSyntaxFRM.SyntaxBox.Focus()
                Else
                    ShowedFromKeyDown = True
                End If
            Else
                ShowedFromKeyDown = True
            End If
        End If

        ' Back and a Down-opened popup bypass the filter. While the popup is hidden, only Space
        ' and keys whose code, taken through Chr, is in MyParams.EtalonChars go on, and the arrow
        ' keys stop here. While the popup is visible, every key goes on.
        If e.KeyData = Keys.Back Or ShowedFromKeyDown Then
        Else
            If Not IsNothing(AutoSyntaxFRM) Then
                If AutoSyntaxFRM.Visible Then
                Else
                    If Array.IndexOf(MyParams.EtalonChars, Chr(e.KeyCode)) < 0 And e.KeyCode <> Keys.Space Then Exit Sub
                    If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then Exit Sub
                End If
            Else
                If Array.IndexOf(MyParams.EtalonChars, Chr(e.KeyCode)) < 0 And e.KeyCode <> Keys.Space Then Exit Sub
                If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then Exit Sub
            End If

        End If

        CheckEtalon(sender, True, 0)
        ' The end of the selection decides which address part the cursor is in, when it is
        ' compared with ZpointPos below.
        Dim SelPos As Integer = Area.SelectionStart + Area.SelectionLength

        ' Only the first comma position is used; it marks where the first part (the city) ends.
        Dim AddressPattern As List(Of Integer) = GetCharPoss(Area.Text, ","c, 0, Nothing)
        ' Address Pattern
        '------------------------------------------------------------------------------------
        '1) [Индех] городской район / микрорайон /село, ...[улица] ...,... , [дом]-[кв]
        '2) [дом]-[кв]
        '------------------------------------------------------------------------------------

        Stage = 0

        Dim CpmAr As New List(Of Char)
        Dim OnlyCity As Boolean = False

        CpmAr.AddRange(New Char() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", ","})
        ' With no comma at all, the text is treated as a city only and Stage is forced to 0 below.
        If AddressPattern.Count = 0 Then
            AddressPattern.Add(0)
            OnlyCity = True
        End If
        ' 999 marks a part whose end was not found; the Stage search below relies on this value.
        Dim ZpointPos() As Integer = New Integer() {999, 999, 999, 999}
        ' Resets the four parts (0 city, 1 street, 2 building, 3 flat) on every call, so parts
        ' from earlier text never carry over.
        ReDim AddressArray(3)
        ' Strips commas and spaces around the city text taken up to the first comma.
        AddressArray(0) = Mid(Area.Text, 1, AddressPattern(0)).Trim(","c).Trim.Trim(","c)
        ZpointPos(0) = AddressPattern(0)


        Dim ReadNumbers As Boolean = False

        'Разбиваем адрес на обязательные поля. Город - улица (- номер ... возможно)
        For I As Integer = AddressPattern(0) + 1 To Area.Text.Length - 1
            ' CpmAr holds digits and the comma. ReadNumbers turns on at the first non-space
            ' character outside CpmAr, such as a letter of the street. The first digit or comma
            ' after that ends the street.
            Dim CharPos As Integer = CpmAr.IndexOf(Area.Text(I))
            If CharPos > -1 And ReadNumbers Then
                ' A dot just before the digit means the digit is still part of the street name, so
                ' scanning restarts until another non-digit character is found.
                If Area.Text(I - 1) = "." Then
                    ReadNumbers = False
                    Continue For
                Else
                    Dim tmpS As String = ""
                    tmpS = Mid(Area.Text, AddressPattern(0) + 1, I - AddressPattern(0)).Trim
                    Dim CbuildPos As Integer = 0
                    ' Street text of two characters or fewer is not accepted, and scanning goes
                    ' on.
                    If tmpS.Length > 2 Then

                        AddressArray(1) = tmpS
                        ZpointPos(1) = I
                        Dim SpacePos = InStr(I + 1, Area.Text, " ")
                        Dim CommaPos = InStr(I + 1, Area.Text, ",")
                        Dim TirePos As Integer = InStr(I + 1, Area.Text, "-")

                        ' Takes the farthest of the next space, comma and dash (InStr positions
                        ' are 1-based, 0 when absent). If the text between it and the digit is not
                        ' numeric, that delimiter is dropped and the next farthest is tried.
                        ' Example: in "Moscow, Lenina 12-5" the digit is at index 15 and the dash
                        ' at position 18, so the building is "12", ZpointPos(2) is 18 and the flat
                        ' is "5".
                        While True
                            If SpacePos > CommaPos And SpacePos > TirePos Then
                                Dim tmsString As String = Mid(Area.Text, I + 1, SpacePos - I - 1)
                                If Not IsNumeric(tmsString) Then
                                    SpacePos = 0
                                    Continue While
                                End If
                                CbuildPos = SpacePos
                                Exit While
                            End If

                            If CommaPos > SpacePos And CommaPos > TirePos Then
                                Dim tmsString As String = Mid(Area.Text, I + 1, CommaPos - I - 1)
                                If Not IsNumeric(tmsString) Then
                                    CommaPos = 0
                                    Continue While
                                End If

                                CbuildPos = CommaPos
                                Exit While
                            End If

                            If TirePos > SpacePos And TirePos > CommaPos Then
                                Dim tmsString As String = Mid(Area.Text, I + 1, TirePos - I - 1)
                                If Not IsNumeric(tmsString) Then
                                    TirePos = 0

                                Else
                                    CbuildPos = TirePos
                                    Exit While
                                End If
                            Else
                                ' Reached when no delimiter is strictly farthest, which happens
                                ' when all three positions are 0, leaving CbuildPos at 0.
                                Exit While
                            End If

                        End While

                    Else
                        Continue For
                    End If

                    ' A nonzero CbuildPos splits building and flat at the delimiter. Otherwise the
                    ' rest of the text, trimmed of spaces and commas, becomes the building only if
                    ' it is numeric, and its end is set to the text length.
                    If CbuildPos Then
                        AddressArray(2) = Mid(Area.Text, I + 1, CbuildPos - I - 1)
                        ZpointPos(2) = CbuildPos
                        AddressArray(3) = Mid(Area.Text, CbuildPos + 1)
                    Else
                        Dim tmsString As String = Mid(Area.Text, I + 1, Area.Text.Length - 1).Trim(" "c).Trim(","c).Trim(" "c)
                        If IsNumeric(tmsString) Then

                            AddressArray(2) = tmsString
                            ZpointPos(2) = Area.Text.Length
                        End If
                    End If
                End If
                ' The scan stops at the first digit or comma that follows the street, whether or
                ' not a building was found.
                Exit For
            End If
            If Not ReadNumbers And CharPos = -1 And Area.Text(I) <> " " Then
                ReadNumbers = True
            End If
            ' At the last character, with no number reached, the text after the first comma
            ' becomes the street. If the city is still empty, it becomes the city instead; this is
            ' how text without a comma ends up in AddressArray(0).
            If I = Area.Text.Length - 1 Then
                Dim tmpS As String = ""
                tmpS = Mid(Area.Text, AddressPattern(0) + 1, I - AddressPattern(0) + 1).Trim
                If tmpS.Length > 2 Then
                    If AddressArray(0).Length = 0 Then
                        AddressArray(0) = tmpS
                        ZpointPos(0) = I
                    Else
                        AddressArray(1) = tmpS
                        ZpointPos(1) = I
                    End If
                End If
            End If
        Next

        ' Stage 3 means the cursor is past every part, and the popup is hidden below.
        Stage = 3
        If Not OnlyCity Then
            For I As Integer = 0 To 2
                ' The first part whose end is at or after the cursor is chosen. If the building
                ' end is unknown (999) and the character before the cursor is not a space or
                ' comma, Stage drops to 1. Example: for "Moscow, Lenina" with the cursor at the
                ' end, Stage is 1 (street); after a trailing space it becomes 2 (building).
                If SelPos <= ZpointPos(I) Then
                    If ZpointPos(I) = 999 Then
                        If Area.Text.Length > 0 And I > 1 Then
                            If Area.Text(SelPos - 1) <> " " And Area.Text(SelPos - 1) <> "," Then
                                Stage = I - 1
                                Exit For

                            End If
                        End If
                    End If
                    Stage = I
                    Exit For
                End If
            Next I
        Else
            Stage = 0
        End If


        Dim AddType As Integer = 0
        ' A sender whose Name ends in "2" switches the suggestions to each user's Address2 instead
        ' of Address.
        If CStr(sender.name).EndsWith("2") Then AddType = 1
        ' Stage:
        ' 0 - Обрабатываем город
        ' 1 - обрабатываем улицу
        ' 2 - обрабатываем дом, квартиру
        GetAddressComponents(AddressArray(1), AddressArray(0), AddType)

        ' The popup is created lazily and reused until CloseAutoSyntax disposes it.
        If IsNothing(AutoSyntaxFRM) Then AutoSyntaxFRM = New AutoSyntax
        AutoSyntaxFRM.BackLink = Me

        AutoSyntaxFRM.SyntaxBox.BeginUpdate()
        AutoSyntaxFRM.MyItems.Clear()
        Dim SearchKey As String = ""
        Select Case Stage
            Case 0
                ' City and street suggestions are sorted as strings, and the virtual list size is
                ' set to the component count.
                Dim temArr() As String = AddressComponents(0).ToArray
                Array.Sort(temArr)
                AutoSyntaxFRM.MyItems.AddRange(temArr)

                AutoSyntaxFRM.SyntaxBox.VirtualListSize = AddressComponents(0).Count
                SearchKey = AddressArray(0)
            Case 1
                Dim temArr() As String = AddressComponents(1).ToArray
                Array.Sort(temArr)
                AutoSyntaxFRM.MyItems.AddRange(temArr)
                AutoSyntaxFRM.SyntaxBox.VirtualListSize = AddressComponents(1).Count
                SearchKey = AddressArray(1)
            Case 2
                ' Buildings are sorted as numbers when every entry is numeric, so "2" comes before
                ' "10". At the first non-numeric entry, the whole list is sorted as strings
                ' instead and the partly filled number array is discarded.
                Dim temArr() As String = AddressComponents(2).ToArray
                Dim intArr(temArr.Length - 1) As Integer
                For I As Integer = 0 To temArr.Length - 1
                    If IsNumeric(temArr(I)) Then
                        intArr(I) = CInt(temArr(I))
                    Else
                        Array.Sort(temArr)
                        AutoSyntaxFRM.MyItems.AddRange(temArr)
                        GoTo BreakPoint0

                    End If

                Next
                Array.Sort(intArr)
                For Each I As Integer In intArr
                    AutoSyntaxFRM.MyItems.Add(CStr(I))
                Next
BreakPoint0:
                AutoSyntaxFRM.SyntaxBox.VirtualListSize = AddressComponents(2).Count
                SearchKey = AddressArray(2)
            Case Else

                AutoSyntaxFRM.SyntaxBox.EndUpdate()
                AutoSyntaxFRM.Visible = False
                Exit Sub
        End Select
        AutoSyntaxFRM.SyntaxBox.EndUpdate()
        If IsNothing(SearchKey) Then SearchKey = ""
        ' With no suggestions, the popup is hidden instead of being shown empty.
        If AutoSyntaxFRM.SyntaxBox.VirtualListSize = 0 Then
            AutoSyntaxFRM.Visible = False
            AutoSyntaxFRM.SyntaxBox.EndUpdate()
            Exit Sub
        End If

        ' Two system metrics plus 2 pixels give the offset that is added to both coordinates of
        ' the popup position.
        Dim tmY As Integer = GetSystemMetrics(4)
        Dim ThY As Integer = GetSystemMetrics(33)
        tmY = tmY + ThY + 2
        Dim maxItemW As Integer = 1
        For I As Integer = 0 To AutoSyntaxFRM.MyItems.Count - 1
            Dim skkk As Size = TextRenderer.MeasureText(AutoSyntaxFRM.MyItems(I), AutoSyntaxFRM.SyntaxBox.Font)
            If skkk.Width > maxItemW Then maxItemW = skkk.Width
        Next
        ' The horizontal position approximates the caret as 5 pixels per character before
        ' SelectionStart; the vertical position sits 60 pixels below the top of the field.
        AutoSyntaxFRM.Location = New Point(Me.Left + PersonalGroup.Left + tmY + Area.Left + Area.SelectionStart * 5, Me.Top + PersonalGroup.Top + tmY + Area.Top + 60)

        ' Each item takes 18 pixels plus 5 overall; for example, 4 items give a height of 77.
        Dim WdCount As Integer = AutoSyntaxFRM.SyntaxBox.VirtualListSize * 18 + 5
        AutoSyntaxFRM.Size = New Point(maxItemW + 35, WdCount)
        Dim RaiseMe As Boolean = Not AutoSyntaxFRM.Visible
        ' Showing the popup takes focus from ADR; this flag makes ADR_LostFocus ignore that one
        ' focus loss instead of hiding the popup.
        NoProcessFocus = True
        AutoSyntaxFRM.Tag = Area
        AutoSyntaxFRM.Visible = True
        ' After the popup is shown, the width is reset: 30 extra pixels when there are 17 or more
        ' items, 11 otherwise.
        AutoSyntaxFRM.Size = New Point(maxItemW + If(AutoSyntaxFRM.SyntaxBox.VirtualListSize >= 17, 30, 11), WdCount)


        ' An exact match with the typed part is selected and stops prefix matching. Before that,
        ' each item starting with the typed text replaces the selection, so the last prefix match
        ' wins.
        Dim FindIt As Boolean = False
        For I As Integer = 0 To AutoSyntaxFRM.MyItems.Count - 1
            If AutoSyntaxFRM.MyItems(I) = SearchKey Then
                AutoSyntaxFRM.SyntaxBox.SelectedIndices.Clear()
                AutoSyntaxFRM.SyntaxBox.SelectedIndices.Add(I)
                AutoSyntaxFRM.SyntaxBox.Items(I).Focused = True
                AutoSyntaxFRM.SyntaxBox.EnsureVisible(I)
                FindIt = True
            Else

                If Not FindIt Then
                    If SearchKey.Length > 0 Then
                        If Err.Description.Length > 0 Then Dim tyty As String = ""
                        If AutoSyntaxFRM.MyItems(I) Like SearchKey & "*" Then
                            AutoSyntaxFRM.SyntaxBox.SelectedIndices.Clear()
                            AutoSyntaxFRM.SyntaxBox.SelectedIndices.Add(I)

                            AutoSyntaxFRM.SyntaxBox.Items(I).Focused = True
                            AutoSyntaxFRM.SyntaxBox.EnsureVisible(I)
                        End If
                    End If
                End If

            End If

        Next

        ' When typing opens the popup, focus returns to the field so typing can go on.
        If RaiseMe And Not ShowedFromKeyDown Then Area.Focus()

    End Sub

    ''' <summary>
    ''' Rebuilds Area.Text with the chosen suggestion in place of the part named by Stage and keeps
    ''' the other parsed parts. Missing parts are treated as empty strings.
    ''' </summary>
    Friend Sub CloseAutoSyntax(Area As TextBox)
        On Error Resume Next
        For I As Integer = 0 To 3
            If IsNothing(AddressArray(I)) Then AddressArray(I) = ""
        Next
        If AutoSyntaxFRM.SyntaxBox.SelectedIndices.Count > 0 Then
            Dim AddressString As String = ""
            AddressString = AutoSyntaxFRM.MyItems(AutoSyntaxFRM.SyntaxBox.SelectedIndices(0))
            Select Case Stage
                Case 0
                    ' Example: choosing "Moscow" with no other parts gives "Moscow, " with the
                    ' cursor at the end. The popup is then re-run at once with a Back key, which
                    ' yields Stage 1 and street suggestions. The Exit Sub keeps the popup alive
                    ' for that.
                    Area.Text = AddressString & ", "
                    If AddressArray(1).Length > 0 Then Area.Text += AddressArray(1) & " "
                    If AddressArray(2).Length > 0 Then Area.Text += AddressArray(2) & "-"
                    If AddressArray(3).Length > 0 Then Area.Text += AddressArray(3)
                    Area.SelectionStart = AddressString.Length + 2

                    If Area.SelectionStart = Area.Text.Length Then
                        AutoSyntaxFRM.SyntaxBox.VirtualListSize = 0
                        ProcessAddress(Area, New KeyEventArgs(Keys.Back), Area)
                        Exit Sub
                    End If
                Case 1
                    ' The cursor goes after the street and its comma. If nothing follows, building
                    ' suggestions are opened at once in the same way.
                    Area.Text = AddressArray(0) & ", " & AddressString & ", "
                    Dim PreCursorPos As Integer = Area.Text.Length

                    If AddressArray(2).Length > 0 Then Area.Text += AddressArray(2) & "-"
                    If AddressArray(3).Length > 0 Then Area.Text += AddressArray(3)
                    Area.SelectionStart = PreCursorPos
                    If Area.SelectionStart = Area.Text.Length Then
                        AutoSyntaxFRM.SyntaxBox.VirtualListSize = 0
                        ProcessAddress(Area, New KeyEventArgs(Keys.Back), Area)
                        Exit Sub
                    End If

                Case 2
                    Dim PreCursorPos As Integer
                    If AddressArray(0).Length > 0 Then Area.Text = AddressArray(0) & ", "

                    If AddressArray(1).Length > 0 Then Area.Text += AddressArray(1) & " "

                    ' The chosen building is followed by a dash, and the cursor is placed after it
                    ' for the flat.
                    Area.Text += AddressString & "-"
                    PreCursorPos = Area.Text.Length
                    If AddressArray(3).Length > 0 Then Area.Text += AddressArray(3)
                    Area.SelectionStart = PreCursorPos

                ' Any other Stage leaves the text unchanged and does not dispose the popup.
                Case Else
                    Exit Sub
            End Select

        End If
        ' Clearing the reference makes the next ProcessAddress create a fresh popup.
        AutoSyntaxFRM.Dispose()
        AutoSyntaxFRM = Nothing
    End Sub

    ''' <summary>
    ''' Empties or creates each list in AddressComponents, then passes every user's Address or
    ''' Address2 (chosen by AddrType) to GetAddressComponentsFromString together with the current
    ''' street and city.
    ''' </summary>
    Sub GetAddressComponents(CurStreet As String, CurCity As String, AddrType As Integer)
        On Error Resume Next
        For I As Integer = 0 To AddressComponents.Length - 1
            If IsNothing(AddressComponents(I)) Then
                AddressComponents(I) = New System.Collections.Generic.List(Of String)
            Else
                AddressComponents(I).Clear()
            End If

        Next

        If AddrType = 0 Then
            For I As Integer = 0 To UsersArray.Count - 1
                GetAddressComponentsFromString(UsersArray(I).PersonalInfo.Address, CurStreet, CurCity, AddressComponents, "", UsersArray(I))
            Next


        Else
            For I As Integer = 0 To UsersArray.Count - 1
                GetAddressComponentsFromString(UsersArray(I).PersonalInfo.Address2, CurStreet, CurCity, AddressComponents, "", UsersArray(I))
            Next
        End If


    End Sub

    Private Sub BornIn_TextChanged(sender As Object, e As EventArgs) Handles BornIn.TextChanged
        CheckEtalon(sender, True, 0)
    End Sub

    Private Sub PAS_TextChanged(sender As Object, e As EventArgs) Handles PassportVidan.TextChanged
        CheckEtalon(sender, True, 0)
    End Sub

    Private Sub REK_TextChanged(sender As Object, e As EventArgs) Handles REK.TextChanged
        CheckEtalon(sender, True, 2)
    End Sub

    Private Sub PrimText_TextChanged(sender As Object, e As EventArgs) Handles PrimText.TextChanged
        CheckEtalon(sender, True, 0)
    End Sub

    Private Sub BornDate_KeyPress(sender As Object, e As KeyPressEventArgs) Handles BornDate.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub BornDate_TextChanged(sender As Object, e As EventArgs) Handles BornDate.TextChanged
        CheckDate(sender)
    End Sub

    Private Sub ReadMac_Click(sender As Object, e As EventArgs) Handles RefContract.Click

        On Error Resume Next
        ' The contract prefix comes from the group when the group has a non-empty ContractPreffix;
        ' otherwise it comes from the tariff.
        Dim CurTarifInfo As Settings.TarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
        Dim CurGroupInfo As Settings.GroupInfo = FindGroupIndex(GroupsBOX.Text)
        Dim sPref As String = ""
        If Not IsNothing(CurGroupInfo) Then
            If CurGroupInfo.ContractPreffix.Length Then
                sPref = CurGroupInfo.ContractPreffix
                GoTo BreakP4
            End If
        End If

        If Not IsNothing(CurTarifInfo) Then
            sPref = CurTarifInfo.ContractPreffix
        End If
BreakP4:
        ' A first selected user that is a master clears the contract field and generates nothing.
        If SelectedUsers.Count > 0 Then
            If SelectedUsers(0).Billing.IsMaster Then
                DOG.Text = ""
                Exit Sub
            End If
        End If

        ' True when the login field equals the name field; in that case the old login is moved
        ' into NameText when a new one is assigned.
        Dim bNoName As Boolean = (LoginText.Text = NameText.Text)
        Dim s As String
        Do
            ' ContractN is shared across clicks and is advanced on each attempt. Past 999, the
            ' button does nothing. A candidate that is already used as a login advances the
            ' counter twice.
            If ContractN > 999 Then Exit Sub
            s = CStr(GetFirstFreeContract(False, ContractN))
            ContractN = ContractN + 1


            ' Without LoginEqContract, or when the candidate already equals the login, only DOG is
            ' filled. Otherwise the candidate must be free in FindUSRindex2, and also in
            ' FindUSRindex when bNoName is true, before it becomes the new login.
            If MyParams.LoginEqContract Then
                If s <> LoginText.Text Then
                    Dim fUsr As User = FindUSRindex2(s, Nothing, False, 0, -1)
                    If IsNothing(fUsr) = False Then
                        ContractN = ContractN + 1
                    Else
                        If bNoName Then
                            fUsr = Nothing
                            fUsr = FindUSRindex(s, False, -1, False)
                            If IsNothing(fUsr) = False Then
                                ContractN = ContractN + 1
                            Else
                                Exit Do
                            End If
                        Else
                            GoTo BreakPoint11
                        End If
                    End If
                Else
                    GoTo BreakPoint4
                End If
            Else
                GoTo BreakPoint4
            End If
        Loop

        NameText.Text = LoginText.Text
BreakPoint11:
        LoginText.Text = s


BreakPoint4:
        ' The final candidate is written to DOG in every path that reaches this line.
        DOG.Text = If(s.Length > 0, s, "")

    End Sub

    Private Sub Button3_Click_1(sender As Object, e As EventArgs) Handles Button19.Click
        PickPastDate(BornDate)
    End Sub

    Private Sub MobTel_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MobTel.KeyPress
        ' Phone keystrokes are limited to digits, space, comma and plus.
        Dim sa() As String = New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", " ", ",", "+"}
        CheckMyEtalon(sender, sa, e)
    End Sub

    Private Sub MobTel_TextChanged(sender As Object, e As EventArgs) Handles MobTel.TextChanged
        Dim sa() As String = New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", " ", ",", "+"}
        ' Colors the text as good or bad data using the same character set as the key filter.
        MobTel.ForeColor = If(CheckEtalon2(MobTel.Text, sa), Good_Data_Color, Bad_Data_Color)
    End Sub

    Private Sub HomeTel_KeyPress(sender As Object, e As KeyPressEventArgs) Handles HomeTel.KeyPress
        Dim sa() As String = New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", " ", ",", "+"}
        CheckMyEtalon(sender, sa, e)
    End Sub

    Private Sub SMSto_Click(sender As Object, e As EventArgs) Handles SMSto.Click
        ShowSMSWindow(MobTel.Text, Me.Tag = 0)
    End Sub

    Private Sub PersonalCheck_Click(sender As Object, e As EventArgs) Handles PersonalCheck.Click
        ' Stores the checkbox state in MyParams so it persists beyond this form.
        MyParams.ShownedPersonalInfo = PersonalCheck.Checked
    End Sub

    Private Sub UsrLbl_Click(sender As Object, e As EventArgs) Handles UsrLbl.Click

    End Sub
    Private Sub UsrLbl_VisibleChanged(sender As Object, e As EventArgs) Handles UsrLbl.VisibleChanged
        ' Label29 is shown exactly when UsrLbl is hidden.
        Label29.Visible = Not UsrLbl.Visible
    End Sub

    Private Sub Button20_Click(sender As Object, e As EventArgs) Handles Button20.Click
        Try
            Dim MyProcess As New Process
            ' Removing trailing slashes from PaySite avoids a double slash before "/map". The
            ' address is URI-escaped, and any failure is logged instead of shown.
            MyProcess.StartInfo.FileName = MyParams.PaySite.TrimEnd("/"c) & "/map/index.php?addr=" & Uri.EscapeDataString(ADR.Text) & "&client=" & NameText.Tag
            MyProcess.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the popup when ADR loses focus to a window other than the popup. The one-time
    ''' NoProcessFocus flag swallows the focus loss caused by showing the popup.
    ''' </summary>
    Private Sub ADR_LostFocus(sender As Object, e As EventArgs) Handles ADR.LostFocus
        On Error Resume Next
        If Not IsNothing(AutoSyntaxFRM) Then
            Dim foregr As IntPtr = GetForegroundWindow()
            If foregr <> AutoSyntaxFRM.Handle Then
                If NoProcessFocus Then
                    NoProcessFocus = False
                    Exit Sub
                End If

                AutoSyntaxFRM.Visible = False
            End If
        End If

    End Sub
    Private Sub ADR_MarginChanged(sender As Object, e As EventArgs) Handles ADR.MarginChanged

    End Sub

    Private Sub ADR_TextChanged(sender As Object, e As EventArgs) Handles ADR.TextChanged

    End Sub

    ''' <summary>
    ''' Clicking the frame hides the address popup through the same logic as a focus loss.
    ''' </summary>
    Private Sub UserFrame_Click(sender As Object, e As EventArgs) Handles UserFrame.Click
        ADR_LostFocus(Me, Nothing)
    End Sub

    Private Sub UserFrame_Enter(sender As Object, e As EventArgs) Handles UserFrame.Enter

    End Sub

    Private Sub GroupBox2_Click(sender As Object, e As EventArgs) Handles GroupBox2.Click
        ADR_LostFocus(Me, Nothing)
    End Sub

    Private Sub GroupBox2_Enter(sender As Object, e As EventArgs) Handles GroupBox2.Enter

    End Sub

End Class
End Namespace
