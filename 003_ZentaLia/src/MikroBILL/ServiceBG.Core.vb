' Splits a packed command array into sub-commands separated by vbNullChar and hands each one to
' ServiceBG.ProcessCommand2, alongside module-wide lists of connected terminals and a shared
' ServiceBG instance.
Imports System.Threading

Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "GLOBAL VARS DIM"
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Public ConnectedTerminals As New List(Of Settings.ConnectedTerminalInfo)
    Public ConnectedPHPTerminals As New List(Of Settings.ConnectedPHPTerminalInfo)
    Friend SVCc As New ServiceBG


    ''' <summary>
    ''' Reads from StartPos up to the second-to-last element and stops at the first vbNullChar.
    ''' StartPos is moved to that separator, or to Length when none is found.
    ''' </summary>
    Friend Function GetCommandFromArray(ByRef MyCommand() As String, ByRef StartPos As Integer) As String()
        Dim Result As New List(Of String)
        Try
            For i = StartPos To MyCommand.Length - 2
                If MyCommand(i) = vbNullChar Then
                    StartPos = i
                    Return Result.ToArray
                End If
                Result.Add(MyCommand(i))
            Next
            StartPos = MyCommand.Length
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result.ToArray
    End Function
#End Region

    Friend Sub Service_COMMAND_PACK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' Element 0 is skipped, and since cacheStart is passed ByRef, Next steps past each
            ' separator. For example, {"X","a","b",NUL,"c",NUL} yields {"a","b"} and then {"c"}.
            For cacheStart = 1 To MyCommand.Length - 1
                Dim tmp_s() As String = GetCommandFromArray(MyCommand, cacheStart)
                SBG.ProcessCommand2(tmp_s, ConnectedTerminal)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
