Namespace ZentaLia
''' <summary>
''' Interpreter of the router scripts (ScriptInfo.Text). Callers hand over the text with its line
''' feeds turned into ";", so each editor line is one statement and a statement's index + 1 is the
''' line number drawn in the editor margin. Script functions are the API_ functions of ApiCore:
''' NAME(...) calls API_NAME.
''' </summary>
Partial Friend Class ScriptEngine
    Implements IDisposable

    Enum PtrType
        SSH = 0
        Telnet
        FTP
    End Enum

    ''' <summary>
    ''' A connection opened by a script. The script holds Ptr and hands it to the API functions,
    ''' which find the object again with FindObjIndex.
    ''' </summary>
    Friend Class CreatedObjectsInfo
        Friend Ptr As Integer
        Friend PtrType As ScriptEngine.PtrType
        Friend Obj As Object
        Friend Login As String = ""
        Friend Pass As String = ""

        Public Sub New(Ptr_ As Integer, PtrType_ As ScriptEngine.PtrType, Obj_ As Object, Login_ As String, Pass_ As String)
            Ptr = Ptr_
            PtrType = PtrType_
            Obj = Obj_
            Login = Login_
            Pass = Pass_
        End Sub
    End Class

    ''' <summary>
    ''' The script's GUID. Texts that are no number (an unsaved script) give 0.
    ''' </summary>
    Friend GUID As Long = 0
    Friend ScriptText As String = ""
    Friend Variables As New List(Of VariablesInfo)
    Friend CreatedObjects As New List(Of CreatedObjectsInfo)
    ''' <summary>
    ''' The terminal that started the script. API_Alert sends to it.
    ''' </summary>
    Friend ConnectedTerminal As Settings.ConnectedTerminalInfo
    ''' <summary>
    ''' Set for a run that answers a waiting request: API_Alert then answers WaiterID on
    ''' ConnectedTerminal instead of sending ALERT_GOOD.
    ''' </summary>
    Friend RemoteAlerts As List(Of String)
    Friend WaiterID As Long = -1
    ''' <summary>
    ''' Set for scripts of a removed-client trigger: the client functions then look the login up
    ''' among the removed clients.
    ''' </summary>
    Friend FromRemoveUserTrigger As Boolean = False
    ''' <summary>
    ''' When set, RunScript keeps the variables the caller added (CLIENTEXT, EXTARGS) and does
    ''' not scan the text for VAR declarations.
    ''' </summary>
    Friend NoScanVariables As Boolean = False
    Friend BreakScript As Boolean = False

    Friend IsEror As Boolean = False
    Friend ErrorMesage As String = ""
    ''' <summary>
    ''' Index of the statement that failed (the margin line is ErrorPosY + 1).
    ''' </summary>
    Friend ErrorPosY As Integer = -1
    ''' <summary>
    ''' Text of the statement that failed.
    ''' </summary>
    Friend EndCMD As String = ""

    ''' <summary>
    ''' Breakpoints as 1-based line numbers, the editor's own list. Only the editor sets it.
    ''' </summary>
    Friend MyBreakPoints As List(Of Int32)
    ''' <summary>
    ''' Position in MyBreakPoints of the breakpoint the run stands at, -1 in step mode between
    ''' breakpoints.
    ''' </summary>
    Friend CurBreakpoint As Integer = -1
    ''' <summary>
    ''' 1-based line of the statement being run.
    ''' </summary>
    Friend CurStr As Integer = -1
    Friend NowInBreakpoint As Boolean = False
    Friend StartFromBreakpoint As Boolean = False
    Friend StepByStepMode As Boolean = False

    ''' <summary>
    ''' The GUID text as given, to find the editor window whose ScriptText.Tag holds it.
    ''' </summary>
    Private GUIDText As String = ""

    Friend Sub New(Script As String, GUID_ As String, Optional RemoteAlerts_ As List(Of String) = Nothing, Optional ConnectedTerminal_ As Settings.ConnectedTerminalInfo = Nothing)
        If IsNothing(Script) Then Script = ""
        If IsNothing(GUID_) Then GUID_ = ""
        ScriptText = Script
        GUIDText = GUID_
        If IsNumeric(GUID_) Then GUID = CLng(GUID_)
        RemoteAlerts = RemoteAlerts_
        ConnectedTerminal = ConnectedTerminal_
    End Sub

    ''' <summary>
    ''' Thread entry: runs the script, then closes the connections it opened.
    ''' </summary>
    Friend Sub GO_Sub()
        Try
            RunScript()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Dispose()
    End Sub

    ''' <summary>
    ''' A copy that shares the variables and objects. The editor evaluates words on it while the
    ''' run stands at a breakpoint, so the run's own error state stays as it is.
    ''' </summary>
    Friend Function Clone() As ScriptEngine
        Return CType(Me.MemberwiseClone, ScriptEngine)
    End Function

    ''' <summary>
    ''' Stops the run and closes the connections the script opened.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BreakScript = True
        For i As Integer = CreatedObjects.Count - 1 To 0 Step -1
            Try
                Dim Obj As Object = CreatedObjects(i).Obj
                Select Case CreatedObjects(i).PtrType
                    Case PtrType.SSH
                        Dim SSH As Renci.SshNet.SshClient = CType(Obj, Renci.SshNet.SshClient)
                        If SSH.IsConnected Then SSH.Disconnect()
                        SSH.Dispose()
                    Case PtrType.Telnet
                        CType(Obj, TelnetConnections).Close()
                End Select
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Next
        CreatedObjects.Clear()
    End Sub

    ''' <summary>
    ''' Index in CreatedObjects of the object with this handle, -1 if there is none.
    ''' </summary>
    Friend Function FindObjIndex(Ptr As Integer) As Integer
        For i As Integer = 0 To CreatedObjects.Count - 1
            If CreatedObjects(i).Ptr = Ptr Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The smallest handle from 1 up that no object of this engine holds (0 means "failed" to
    ''' the scripts).
    ''' </summary>
    Friend Function GetUniquePtr() As Integer
        Dim Ptr As Integer = 1
        Do While FindObjIndex(Ptr) > -1
            Ptr += 1
        Loop
        Return Ptr
    End Function

    ''' <summary>
    ''' Index of the script's own variable (names ignore case), -1 if there is none. GVI gets the
    ''' index of the global variable of that name in MyParams.GlobalVariables, or -1.
    ''' </summary>
    Friend Function FindVariableIndex(Name As String, ByRef GVI As Integer) As Integer
        GVI = -1
        Dim Res As Integer = -1
        For i As Integer = 0 To Variables.Count - 1
            If String.Equals(Variables(i).Name, Name, StringComparison.OrdinalIgnoreCase) Then Res = i : Exit For
        Next
        If Not IsNothing(MyParams) AndAlso Not IsNothing(MyParams.GlobalVariables) Then
            For i As Integer = 0 To MyParams.GlobalVariables.Count - 1
                If String.Equals(MyParams.GlobalVariables(i).Name, Name, StringComparison.OrdinalIgnoreCase) Then GVI = i : Exit For
            Next
        End If
        Return Res
    End Function

    ''' <summary>
    ''' The script's own variable of that name, else the global one, else Nothing.
    ''' </summary>
    Friend Function FindVariable(Name As String) As VariablesInfo
        Dim GVI As Integer = -1
        Dim VI As Integer = FindVariableIndex(Name, GVI)
        If VI > -1 Then Return Variables(VI)
        If GVI > -1 Then Return MyParams.GlobalVariables(GVI)
        Return Nothing
    End Function

    ''' <summary>
    ''' VAR: adds the script's own variable, or gives an existing one the value when the
    ''' declaration carries one (so CLIENTEXT set by the caller survives "VAR CLIENTEXT").
    ''' </summary>
    Private Sub DeclareVariable(Name As String, Value As Object, HasValue As Boolean)
        Dim GVI As Integer = -1
        Dim VI As Integer = FindVariableIndex(Name, GVI)
        If VI < 0 Then
            Variables.Add(New VariablesInfo(Name, Value))
        ElseIf HasValue Then
            Variables(VI).Value = Value
        End If
    End Sub

    ''' <summary>
    ''' Assignment: the script's own variable, else the global one, else a new own variable.
    ''' </summary>
    Private Sub SetVariable(Name As String, Value As Object)
        Dim V As VariablesInfo = FindVariable(Name)
        If IsNothing(V) Then
            Variables.Add(New VariablesInfo(Name, Value))
        Else
            V.Value = Value
        End If
    End Sub

End Class
End Namespace
