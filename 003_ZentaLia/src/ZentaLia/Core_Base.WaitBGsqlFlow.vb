Imports System.IO
Imports System.Text
Imports System.Threading

' Functions of the windows: base64 of windows-1252 text, waiting for a background flow read and a
' yes/no question.
Partial Module Core
    Friend Function GenerateBASE64(SourceText As String) As String
        ' Characters outside windows-1252 cannot be encoded and become '?' before the Base64 step.
        Dim Win1252 = Encoding.GetEncoding("windows-1252")
        Dim ByteStr = Win1252.GetBytes(SourceText)
        Return System.Convert.ToBase64String(ByteStr)
    End Function

    Friend Function WaitBGsqlFlow2(ByVal SQL_BGwrk As SQL_BG_FLOW, ByVal Yell As Boolean, ByVal BackLink As Object, ByVal StatOut As Object) As List(Of FlowStruct2)
        Try
            Dim ReadSQLthr As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL2)
            ReadSQLthr.Start()
            Dim lstLapsTime As DateTime = Now
            ' Unlike WaitBGsql_UnknownMoney, StatOut is used here without a Nothing check, so it
            ' must be supplied.
            StatOut.Text = Strings(206) 'дожидаемся фоновой загрузки)
            Do
                Call Threading.Thread.Sleep(3)
                Dim l As Integer = 0
                If (Now - lstLapsTime).TotalSeconds > 1 Then
                    StatOut.Text &= "."
                    If l > 100 Then
                        StatOut.Text = Strings(206) 'т.к. финальная инфа обновляется при сохранении изменеий в фоне, после целого прохода чтения строк SQL
                        l = 0
                    End If
                    lstLapsTime = Now
                    l += 1
                End If
                If BackLink.NowClosing Then Return Nothing
                System.Windows.Forms.Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone
            Return SQL_BGwrk.ReadedData2
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

End Module
