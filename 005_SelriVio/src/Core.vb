Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' The shared globals and helpers that the installer's forms call. The values of a run come from
''' the installer config file (NullForm.ReadInstallConfig).
''' </summary>
Module Core
    Friend MyParams As New Settings
    Friend WinCore As WinuxCore
    Friend Property Strings As List(Of String)

    Friend ExecutablePath As String = ""
    Friend ConfPath As String = ""
    Friend BaseName As String = ""
    Friend NewLineConst As String = Environment.NewLine
    Friend DPI_Scale As Single = 1
    Friend CREATE_DB_Q As String() = {}

    Friend QUIET_START As Boolean = False
    Friend NO_SAVE_ON_THIS_EXIT As Boolean = False
    Friend HideSplash As Boolean = False
    Friend ThisIsFirstStart As Boolean = False
    Friend CustomConfDir As Boolean = False
    Friend INSTAL_SVC_ONLY As Boolean = False
    Friend CurBadRemote As Boolean = False
    Friend Clobal_stop_timer As Boolean = False

    Friend BreakUploading As Boolean = False
    Friend FilesCopied As Integer = 0
    Friend CurSFTPFilesUploaded As Long = 0
    Friend CurSFTPFileUploading As String = ""

    ''' <summary>
    ''' Highest message index the table holds, plus one.
    ''' </summary>
    Private Const StringsCount As Integer = 2000

    ''' <summary>
    ''' Fills the message table. Its texts are not part of this program, so every entry is a
    ''' placeholder that names its index, e.g. Strings(1280) = "Strings(1280)".
    ''' </summary>
    Friend Sub InitStrings()
        Dim S As New List(Of String)(StringsCount)
        For i As Integer = 0 To StringsCount - 1
            S.Add("Strings(" & i & ")")
        Next
        Strings = S
    End Sub

    ''' <summary>
    ''' Shows CustomMSG and returns True for OK. With Counter above 0 the box closes by itself
    ''' after the countdown with DefAction; -1 waits for the user.
    ''' </summary>
    Friend Function GetYesOrNo(Msg As String, Caption As String, Style As MsgBoxStyle, Counter As Integer, ShowInTaskbar As Boolean, DefAction As DialogResult) As Boolean
        Using F As New CustomMSG
            F.Counter = Counter
            F.DefAction = DefAction
            F.OkCancel = (Style And MsgBoxStyle.OkCancel) = MsgBoxStyle.OkCancel
            F.ShowInTaskbar = ShowInTaskbar
            Select Case Style And (MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Information)
                Case MsgBoxStyle.Critical, MsgBoxStyle.Exclamation
                    F.Logo.Image = My.Resources.error_5680
                Case MsgBoxStyle.Question
                    F.Logo.Image = My.Resources.gtk_dialog_question_5125
                Case Else
                    F.Logo.Image = My.Resources.Information64
            End Select
            F.Text = Caption
            F.LblMsg.Text = Msg
            Return F.ShowDialog() = DialogResult.OK
        End Using
    End Function

    ''' <summary>
    ''' The log file: SelriVio.log in ConfPath, or beside the program while ConfPath is not known.
    ''' </summary>
    Friend Function LogFile() As String
        If ConfPath.Length > 0 Then Return PreparePath(ConfPath & "\SelriVio.log")
        Return PreparePath(My.Application.Info.DirectoryPath & "\SelriVio.log")
    End Function

    Friend Sub WriteToLog(Msg As String)
        Try
            SyncLock LogLock
                File.AppendAllText(LogFile, Date.Now & " || " & Msg & vbCrLf, New UTF8Encoding(False))
            End SyncLock
        Catch
        End Try
    End Sub
    Private ReadOnly LogLock As New Object

    ''' <summary>
    ''' Writes the error to the log; ShowDebugWindow also shows it in a message box.
    ''' </summary>
    Friend Sub ErrorToLog(ex As Exception, Optional OtherText As String = "", Optional NoWebLog As Boolean = False, Optional ShowDebugWindow As Boolean = False, Optional Silent As Boolean = False)
        Try
            WriteToLog(ex.Message & If(OtherText.Length > 0, vbCrLf & OtherText, "") & vbCrLf & ex.StackTrace)
            If ShowDebugWindow And Not Silent Then GetYesOrNo(ex.Message, "", MsgBoxStyle.Critical, -1, False, DialogResult.OK)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Turns every separator of the other platform into this platform's.
    ''' </summary>
    Friend Function PreparePath(DstPath As String) As String
        Try
            Dim right_slash As String = Path.DirectorySeparatorChar
            Dim WrongSlash As String = If(right_slash = "\", "/", "\")
            Return DstPath.Replace(WrongSlash, right_slash)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return DstPath
    End Function

    Friend Function DateFromBinary(MyData As Int64) As DateTime
        Try
            If MyData <> 315537897600 Then Return Date.MinValue.AddSeconds(MyData) Else Return Date.MaxValue
        Catch
        End Try
        Return Date.MinValue
    End Function

    Friend Function DateToUNIXtime(MyData As Date) As Int64
        If MyData < #01/01/1970# Then Return 0
        Return CLng((MyData - #01/01/1970#).TotalSeconds)
    End Function

    Friend Function GetBaseConfPath() As String
        Try
            Return Environ("allusersprofile") & "\"
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return "c:\ProgramData\"
    End Function

    ''' <summary>
    ''' Sets the thread's UI culture from MyParams.Language ("ru", "uk", "en"), so the form's
    ''' resources load in that language. An empty or unknown language keeps the culture.
    ''' </summary>
    Friend Sub ReadTranslation(FRM As Object)
        Try
            If MyParams.Language.Length > 0 Then
                Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(MyParams.Language)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Module
