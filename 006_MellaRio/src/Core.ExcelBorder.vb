' Excel formatting, error display and raw file reading helpers for the shared Core module.
' CreateExcelBorder formats a block of the active sheet of a late-bound Excel object. _MsgBox2 and
' MsgBox3 show an exception to the user, through ErrBox or GetYesOrNo respectively. GetFileString
' turns a file's bytes into a string, one character per byte.
Imports System.Data.SqlClient
Imports System.IO
Imports System.ServiceProcess
Imports Ionic.Zip
Imports System.Text
Imports System.Data.OleDb


Partial Module Core

#Region "Excel"

    ''' <summary>
    ''' Отрисовка границы ячейки таблицы в Excel ячеек с 1,1 до Row,Col
    ''' </summary>
    Friend Sub CreateExcelBorder(Excel As Object, Row As Integer, Col As Integer, Optional OnlyTextFormat As Boolean = False)
        ' Every column from 1 to Col gets the width held in User_Cash0.
        For i = 1 To Col
            Excel.ActiveSheet.Columns(i).ColumnWidth = User_Cash0
        Next
        ' Six border indices of the range from (1,1) to (Row,Col) each get line style 1, weight 2
        ' and colour index -4105. In Excel's XlBordersIndex, 7 to 10 are the outer edges and 11 is
        ' the inside vertical lines.
        Dim b1 As Object = Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).Borders(7)
        b1.LineStyle = 1
        b1.Weight = 2
        b1.ColorIndex = -4105
        Dim b2 As Object = Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).Borders(8)
        b2.LineStyle = 1
        b2.Weight = 2
        b2.ColorIndex = -4105
        Dim b3 As Object = Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).Borders(9)
        b3.LineStyle = 1
        b3.Weight = 2
        b3.ColorIndex = -4105
        Dim b4 As Object = Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).Borders(10)
        b4.LineStyle = 1
        b4.Weight = 2
        b4.ColorIndex = -4105
        Dim b5 As Object = Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).Borders(11)
        b5.LineStyle = 1
        b5.Weight = 2
        b5.ColorIndex = -4105
        Dim b6 As Object = Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).Borders(ClientDate_2)
        b6.LineStyle = 1
        b6.Weight = 2
        b6.ColorIndex = -4105
        ' The text format "@" is applied only when OnlyTextFormat is False. A failure here is
        ' logged and not rethrown, while border errors reach the caller.
        Try
            If Not OnlyTextFormat Then
                Excel.ActiveSheet.Range(Excel.ActiveSheet.Cells(1, 1), Excel.ActiveSheet.Cells(Row, Col)).NumberFormat = "@"
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


#End Region


#Region "Msg"


    Friend Sub _MsgBox2(ex As Exception)
        Try
            ' In service mode no dialog is shown.
            If MyParams.ServiceMode Then Return
            Dim a As New ErrBox
            Dim t As New IO.FileInfo(Application.ExecutablePath)
            ' The header shows the assembly name, its version and the executable's last write
            ' time, so the build that failed can be identified.
            a.ErrText.Text = My.Application.Info.AssemblyName & " " & My.Application.Info.Version.ToString & " [" & t.LastWriteTime & "]" & vbCrLf & ex.Message
            a.FullErrText.Text = ex.StackTrace
            a.ShowDialog()
            a.Dispose()
            a = Nothing
        Catch
            ' If the dialog itself fails, the original exception is logged instead.
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Friend Sub MsgBox3(ex As Exception)
        GetYesOrNo(ex.Message & vbCrLf & vbCrLf & "Stack:" & vbCrLf & ex.StackTrace, "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
    End Sub

#End Region


    Friend Function GetFileString(FilePath As String) As String
        If IsNothing(FilePath) Then Return ""
        ' Null paths and paths shorter than four characters give an empty string without touching
        ' the disk.
        If FilePath.Length < 4 Then Return ""

        Dim FS As New FileStream(FilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim reslt() As Byte = Nothing
        Try
            Dim BinR As New BinaryReader(FS)
            ' An empty file gives ReDim reslt(-1), an empty array, so the result is "".
            ReDim reslt(CInt(FS.Length) - 1)
            BinR.Read(reslt, 0, reslt.Length)
        Finally
            FS.Close()
        End Try

        Dim StrB As New StringBuilder(reslt.Length)
        For Each b As Byte In reslt
            ' Each byte becomes one Chr character, so bytes 65 and 66 give "AB".
            StrB.Append(Chr(b))
        Next

        Return StrB.ToString
    End Function

End Module
