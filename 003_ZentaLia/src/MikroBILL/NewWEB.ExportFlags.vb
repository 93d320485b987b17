' Holds flags and timestamps shared across the NewWeb partial class, and hides the process's
' console window through the Win32 GetConsoleWindow and ShowWindow calls.
Imports System.Text.RegularExpressions
Imports System.Text

Namespace ZentaLia
Partial Class NewWeb

    Friend FirstUsersExported As Boolean = False

    ''' <summary>
    ''' Date.MinValue is earlier than any real timestamp.
    ''' </summary>
    Friend lastArchiveUsersProcessed As Date = Date.MinValue

    ''' <summary>
    ''' -1 matches no hour of the day (0–23).
    ''' </summary>
    Private PrevCashiersHour As Integer = -1
    Friend NeedToUpdateServicesAndPools As Boolean = False

End Class

Class OnlyAPI
    Private Const SW_HIDE = 0
    Private Const SW_SHOW = 5

    Declare Function GetConsoleWindow Lib "kernel32" Alias "GetConsoleWindow" () As IntPtr
    Declare Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Int32) As Boolean

    Friend Sub HideConsole()
        Try
            Dim ConsoleWindow As IntPtr = GetConsoleWindow()
            ' GetConsoleWindow returns a zero handle when the process has no console, so
            ' ShowWindow is skipped in that case.
            If ConsoleWindow <> IntPtr.Zero Then ShowWindow(ConsoleWindow, SW_HIDE)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class

End Namespace
