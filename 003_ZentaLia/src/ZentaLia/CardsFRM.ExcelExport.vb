' Exports the selected rows of the cards list to Excel through late-bound automation and to a text
' file, and reassigns the selected cards to another selling point with batched SQL updates. It
' also opens the card designer and closes the form's SQL connections on exit. The Excel export
' fills a 100-row buffer and writes it to the sheet one block at a time, yielding with
' Application.DoEvents between blocks. During the export it checks the BreakSQL flag after each
' row and can stop early. The selling-point update reuses the SQLobj2 connection and maps list
' rows to card records through CardsIndixes.
Imports MySql.Data.MySqlClient
Imports System.Threading
Imports System.ServiceModel
Imports ZentaLia.RemoteCore
Imports System.Xml.Serialization
Imports ZentaLia.CommonMethods
Imports System.Globalization
Imports System.Text

Namespace ZentaLia
Partial Friend Class CardsFRM
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Errors do not stop this routine because of On Error Resume Next. Instead, Err.Description is
    ''' cleared before each risky step and checked right after it. The thread culture is switched to
    ''' Excel's language for the export and restored at the end.
    ''' </summary>
    Sub WriteExcel()
        If MsgBox(Core.Strings(398), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Return
        On Error Resume Next
        Me.Cursor = Cursors.WaitCursor
        ToolStripProgressBar1.Visible = True
        ' The progress value is set to the loop index i, so the maximum is the last index rather
        ' than the count.
        ToolStripProgressBar1.Maximum = CardsList.SelectedIndices.Count - 1
        ToolStripProgressBar1.Value = 0
        ToolStripButton3.Visible = True
        CardsList.Enabled = False


        Application.DoEvents()
        BreakSQL = False
        ' Clearing the text here means the check below only sees failures from starting Excel
        ' through the culture switch.
        Err.Description = ""
        Dim xlsapp As Object
        xlsapp = CreateObject("Excel.Application")
        xlsapp.Visible = False
        xlsapp.DisplayAlerts = False
        xlsapp.workbooks.add()

        ' Both values are read from Excel. The first chooses the date-format branch near the end.
        ' The second becomes the thread culture, so ShortDatePattern later follows Excel's
        ' language.
        Dim ExcIntVersion As Integer = xlsapp.Application.International(2)
        Dim ExcLanguageID As Integer = xlsapp.LanguageSettings.LanguageID(2)
        Dim ACult As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim ACult1 As CultureInfo = New CultureInfo(ExcLanguageID)
        Thread.CurrentThread.CurrentCulture = ACult1

        If Err.Description.Length > 0 Then
            CardsList.Enabled = True
            ToolStripButton3.Visible = False
            Me.Cursor = Cursors.Default
            MsgBox(Core.Strings(348), MsgBoxStyle.Exclamation)
            Return
        End If

        ' Rowcounter is the next free row in the buffer. CurRecord is the sheet row, starting at
        ' 1, where the next block begins.
        Dim Rowcounter, CurRecord As Integer : Rowcounter = 0 : CurRecord = 1
        Dim SelectedLVItems() As Integer : ReDim SelectedLVItems(CardsList.SelectedIndices.Count - 1) : CardsList.SelectedIndices.CopyTo(SelectedLVItems, 0)
        ' The buffer has 100 rows and 12 columns, but each write targets only A:K. Only the part
        ' of the buffer that the range spans reaches the sheet.
        Dim RowData(,) As Object : ReDim RowData(99, 11)
        xlsapp.ActiveSheet.Range("A1:K1").Font.Bold = True

        ' The header goes into buffer row 0, so it lands in sheet row 1 with the first block.
        RowData(0, 0) = "№" : RowData(0, 1) = Core.Strings(1052) : RowData(0, 2) = Core.Strings(107) : RowData(0, 3) = Core.Strings(108)
        RowData(0, 4) = Core.Strings(135) : RowData(0, 5) = Core.Strings(399) : RowData(0, 6) = Core.Strings(136) : RowData(0, 7) = Core.Strings(400)
        RowData(0, 8) = Core.Strings(137) : RowData(0, 9) = Core.Strings(138) : RowData(0, 10) = Core.Strings(139)
        ' Every column is set to text before writing so that text values stay as typed. The
        ' numeric and date columns are given their own formats after all data is in.
        xlsapp.ActiveSheet.Range("A:Z").NumberFormat = "@"


        Rowcounter += 1

        For i As Integer = 0 To SelectedLVItems.Length - 1
            ' SelectedLVItems is a copy taken before the loop, so the indices stay fixed while
            ' DoEvents runs.
            Dim li As ListViewItem = CardsList.Items(SelectedLVItems(i))
            Dim str1 As String = li.SubItems(0).Text
            Dim strINDEXNum As String = li.SubItems(11).Text
            ' Any non-numeric text becomes 0. The sheet columns take sub-items in the order 0, 11,
            ' 1, 2, 4, 3, 5, 9, 6, 7, 8, which is not the list view's order.
            RowData(Rowcounter, 0) = CDbl(If(IsNumeric(str1), str1, 0))
            RowData(Rowcounter, 1) = CDbl(If(IsNumeric(strINDEXNum), strINDEXNum, 0))
            RowData(Rowcounter, 2) = li.SubItems(1).Text
            RowData(Rowcounter, 3) = li.SubItems(2).Text
            Dim StrLIC As String = li.SubItems(4).Text
            Dim StrSEC As String = li.SubItems(3).Text
            RowData(Rowcounter, 4) = CDbl(If(IsNumeric(StrLIC), StrLIC, 0))
            RowData(Rowcounter, 5) = CDbl(If(IsNumeric(StrSEC), StrSEC, 0))
            RowData(Rowcounter, 6) = li.SubItems(5).Text
            RowData(Rowcounter, 7) = li.SubItems(9).Text
            RowData(Rowcounter, 8) = li.SubItems(6).Text
            RowData(Rowcounter, 9) = li.SubItems(7).Text
            RowData(Rowcounter, 10) = li.SubItems(8).Text
            Rowcounter += 1
            ' The current row is already buffered when the loop exits, so the block after the loop
            ' still writes it.
            If BreakSQL = True Then BreakSQL = False : Exit For

            ' A block is flushed when the buffer is full. For the first block, the header plus 99
            ' cards gives Rowcounter 100 and CurRecord 101, so A1:K100 is written. The next block
            ' gives CurRecord 201 and writes A101:K200.
            If Rowcounter Mod 100 = 0 Then
                ToolStripProgressBar1.Value = i

                CurRecord += Rowcounter
                Err.Description = ""
                xlsapp.ActiveSheet.Range("A" & CurRecord - Rowcounter & ":K" & CurRecord - 1).Value = RowData
                If Err.Description.Length > 0 Then
                    MsgBox(Core.Strings(355), MsgBoxStyle.Exclamation)
                    Exit For
                Else
                    ' The buffer is reused only after a successful write. After a failure the loop
                    ' stops instead.
                    Rowcounter = 0
                    Application.DoEvents()
                End If
            End If
        Next i
        ' This writes the last partial block. With 30 rows left after CurRecord 201, CurRecord
        ' becomes 231 and the range is A201:K230. Older buffer rows beyond row 29 fall outside
        ' that range and are not written.
        If Rowcounter > 0 Then
            CurRecord += Rowcounter
            Err.Description = ""
            xlsapp.ActiveSheet.Range("A" & CurRecord - Rowcounter & ":K" & CurRecord - 1).Value = RowData
            If Err.Description.Length > 0 Then MsgBox(Core.Strings(355), MsgBoxStyle.Exclamation)
            Rowcounter = 0
        End If

        xlsapp.ActiveSheet.Range("A:A").NumberFormat = "0"
        xlsapp.ActiveSheet.Range("B:B").NumberFormat = "0"
        ' Columns E and F show two decimals using GoodDecimalSeparator, while A and B show whole
        ' numbers.
        xlsapp.ActiveSheet.Range("E:E").NumberFormat = "0" & GoodDecimalSeparator & "00"
        xlsapp.ActiveSheet.Range("F:F").NumberFormat = "0" & GoodDecimalSeparator & "00"

        Err.Description = ""
        ' One branch uses a fixed format string. The other builds the format from the current
        ' culture, which is Excel's language after the switch above.
        If ExcIntVersion = 7 Then
            xlsapp.ActiveSheet.Range("I:I").NumberFormat = "ДД.ММ.ГГГГГ ч:мм"
            xlsapp.ActiveSheet.Range("J:J").NumberFormat = "ДД.ММ.ГГГГГ ч:мм"
        Else
            Dim UsedDateFormat As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
            xlsapp.ActiveSheet.Range("I:I").NumberFormat = UsedDateFormat & " HH:mm"
            xlsapp.ActiveSheet.Range("J:J").NumberFormat = UsedDateFormat & " HH:mm"
        End If

        ' The bordered area ends at the last written row. For example, 250 cards plus the header
        ' end with CurRecord 252, so the border covers rows 1 to 251 across 11 columns.
        CreateExcelBorder(xlsapp, CurRecord - 1, 11, True)
        ' Excel stays hidden until this message is dismissed. It is then shown and brought to the
        ' front by its caption.
        MsgBox(Core.Strings(106), MsgBoxStyle.Information)

        xlsapp.Visible = True
        Application.DoEvents()
        AppActivate(xlsapp.Caption)

        ToolStripProgressBar1.Visible = False
        ToolStripButton3.Visible = False
        CardsList.Enabled = True
        Me.Cursor = Cursors.Default

        If Not IsNothing(ACult) Then Thread.CurrentThread.CurrentCulture = ACult
    End Sub

    ''' <summary>
    ''' Collecting twice around WaitForPendingFinalizers also reclaims objects whose finalizers
    ''' released them during the first pass.
    ''' </summary>
    Sub CleanExcelUp()
        On Error Resume Next
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' CardPrintConfig is loaded from MyParams before the designer opens. It is copied back
    ''' afterwards whatever the dialog returns, and the designer reaches this form through CFrm.
    ''' </summary>
    Private Sub Conf_Click(sender As Object, e As System.EventArgs) Handles Conf.Click
        CardPrintConfig = MyParams.CardsDesignerInfo
        Dim frm As New CardsDesign
        frm.CFrm = Me
        frm.ShowDialog()
        MyParams.CardsDesignerInfo = CardPrintConfig
        frm.Dispose()
        frm = Nothing
    End Sub

    ''' <summary>
    ''' Runs the same path as the Excel menu item.
    ''' </summary>
    Private Sub ToolStripButton5_Click(sender As System.Object, e As System.EventArgs)
        ВExcelToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Nothing happens unless at least one row is selected, the user confirms, and a file name is
    ''' chosen.
    ''' </summary>
    Private Sub ToolStripButton6_Click(sender As System.Object, e As System.EventArgs)
        On Error Resume Next
        If CardsList.SelectedIndices.Count = 0 Then MsgBox(Core.Strings(401), MsgBoxStyle.Exclamation) : Exit Sub
        If MsgBox(Core.Strings(402), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
        Dim SFD As New SaveFileDialog
        SFD.Filter = Core.Strings(185)
        If SFD.ShowDialog = DialogResult.OK Then
            CardsList.Enabled = False
            ToolStripProgressBar1.Visible = True
            ToolStripProgressBar1.Maximum = CardsList.SelectedIndices.Count - 1
            ToolStripProgressBar1.Value = 0
            ToolStripButton3.Visible = True

            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()

            ' A free file number is used for the whole write and closed right after. A failed
            ' step leaves its text in Err.Description, which is read right after the write
            ' (before the window's lines below run), and the failure is shown at the end.
            Err.Description = ""
            Dim FileNo As Integer = FreeFile()
            FileOpen(FileNo, SFD.FileName, OpenMode.Output)
            ' The whole text from GetSelectedCardsTXT is written in one call, followed by a line
            ' break.
            PrintLine(FileNo, GetSelectedCardsTXT)
            FileClose(FileNo)
            Dim Failed As Boolean = Err.Description.Length > 0

            CardsList.Enabled = True
            ToolStripProgressBar1.Visible = False
            ToolStripButton3.Visible = False
            CardsList.Enabled = True
            Me.Cursor = Cursors.Default
            If Failed Then MsgBox(Core.Strings(355), MsgBoxStyle.Exclamation) Else MsgBox(Core.Strings(403), MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles CloseBTN.Click
        Me.Close()
    End Sub

    Private Sub ToolStripTextBox1_Click(sender As Object, e As System.EventArgs) Handles SearchBOX.Click
    End Sub

    ''' <summary>
    ''' Clears the card list and closes each SQL connection that is still open. Because of On Error
    ''' Resume Next, a failure in one step does not block the later ones.
    ''' </summary>
    Private Sub CardsFRM_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        Cards.Clear()
        Cards = Nothing
        If Not IsNothing(SQLobj) Then
            If SQLobj.isConnected Then SQLobj.ConnectionClose()
        End If
        If Not IsNothing(SQLobj2) Then
            If SQLobj2.isConnected Then SQLobj2.ConnectionClose()
        End If
    End Sub

    Private Sub CardsList_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CardsList.SelectedIndexChanged
    End Sub

    Private Sub CardsFRM_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        CardPrintConfig = MyParams.CardsDesignerInfo
        ' Keeps the first seven drop-down items in BaseItems. With fewer items, the error is
        ' ignored and the remaining slots stay unset.
        For i As Integer = 0 To 6
            BaseItems(i) = ToolStripSplitButton1.DropDownItems(i)
        Next
    End Sub

    Private Sub ToolStripMenuItem5_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem5.Click
        ' Shares the text-file export path.
        ToolStripButton6_Click(Me, Nothing)
    End Sub

    Private Sub CardsList_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CardsList.MouseMove
        ClearFilter2.Visible = False
    End Sub

    Private Sub ToolStripTextBox1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SearchBOX.MouseMove
        ' The clear button appears only while the mouse is over a search box holding real text,
        ' meaning neither empty nor Core.Strings(127). Moving over the list hides it again.
        If SearchBOX.Text <> Core.Strings(127) And SearchBOX.Text <> "" Then
            ClearFilter2.Visible = True
        Else
            ClearFilter2.Visible = False
        End If
    End Sub

    Private Sub ClearFilter2_Click(sender As System.Object, e As System.EventArgs) Handles ClearFilter2.Click
        SearchBOX.Text = ""
        ' Reapplies the filter with the box empty.
        MakeFilter()
    End Sub

    Private Sub ToolStripTextBox1_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles SearchBOX.KeyUp
    End Sub

    Private Sub ВыбратьПунктПродажиToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ВыбратьПунктПродажиToolStripMenuItem.Click
        Try
            If CardsList.SelectedIndices.Count = 0 Then Return
            Dim lvindexes(CardsList.SelectedIndices.Count - 1) As Integer
            CardsList.SelectedIndices.CopyTo(lvindexes, 0)
            ' The connection is opened only if missing or closed. If it still fails, the user is
            ' warned and nothing is changed.
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = Core.GetNewSQLConnection(False, ToolStripStatusLabel3)
                If Not SQLobj2.isConnected Then
                    MsgBox(Core.Strings(770), MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
            End If
            Dim SF As New SelectSellingPoint
            ' The dialog starts with the first selected row's current selling point.
            SF.OldSelPoint = CardsList.Items(lvindexes(0)).SubItems(10).Text
            If SF.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                ToolStripProgressBar1.Visible = True
                ' The bar spans two phases: building statements, then sending them from
                ' UpdateSQLStrings.Count upwards.
                ToolStripProgressBar1.Maximum = CardsList.SelectedIndices.Count * 2
                ToolStripProgressBar1.Value = 0
                ToolStripButton3.Visible = True
                Application.DoEvents()
                Dim SellingPointID As Integer = -1
                SellingPointID = FindIndexCore.FindSellingPointIndexFromName(SF.SellPointsBOX.Text)
                Dim NewSellPointGUID As Long = 0
                ' An unknown name leaves the GUID at 0.
                If SellingPointID > -1 Then NewSellPointGUID = MyParams.SellingPoints(SellingPointID).GUID
                Dim UpdateSQLStrings As New List(Of String)
                For i = 0 To lvindexes.Length - 1
                    Dim selected As Object = Cards(CardsIndixes(lvindexes(i)))

                    ' One UPDATE is built per card, matching its login and password. Backslashes
                    ' are doubled before quotes are escaped, so the backslashes added for quotes
                    ' are not doubled again.
                    UpdateSQLStrings.Add(String.Concat("UPDATE `cards` SET `selling_point` = " & NewSellPointGUID, " WHERE cardlogin='",
                                                       selected(1).Replace("\", "\\").Replace("'", "\'"), "' and cardpassword='",
                                                       selected(2).Replace("\", "\\").Replace("'", "\'"), "';"))

                    If i Mod 100 = 0 Then ToolStripProgressBar1.Value = i : Application.DoEvents()
                Next

                If UpdateSQLStrings.Count > 0 Then
                    Dim bld As New StringBuilder
                    Dim i As Integer = 0
                    ' Each request holds up to CommandsPerRequest + 1 statements. With 5
                    ' statements and CommandsPerRequest 2, the first request sends 0 to 2. After
                    ' that, w is set to 2 and Next moves it to 3. The second request sends 3 and
                    ' 4, then hits pos 5 and ends the outer loop.
                    Dim CommandsPerRequest As Integer = (MyParams.MAX_QUERY_SIZE \ 3)
                    For w = 0 To UpdateSQLStrings.Count - 1
                        Dim pos As Integer = 0
                        For ia = 0 To CommandsPerRequest
                            pos = w + ia
                            If pos >= UpdateSQLStrings.Count Then
                                w = pos
                                Exit For
                            End If
                            bld.Append(UpdateSQLStrings(pos) & vbCrLf)
                        Next
                        SQLobj2.ExecuteSQL(bld.ToString, False)
                        bld.Length = 0
                        w = pos
                        i = w
                        ToolStripProgressBar1.Value = UpdateSQLStrings.Count + w
                        Application.DoEvents()
                    Next
                End If
                ToolStripProgressBar1.Visible = False
                ToolStripButton3.Visible = False
                CardsFRM_Shown(Me, Nothing)
                ToolStripButton2_Click_1(Me, Nothing)
                Me.Cursor = Cursors.Default
            End If
            SF.Dispose()
            SF = Nothing
        Catch ex As Exception
            ' Any exception from the connection, the dialog or the updates is logged here instead
            ' of reaching the caller.
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
End Class
End Namespace
