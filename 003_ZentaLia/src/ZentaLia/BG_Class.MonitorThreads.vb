Imports System.Threading

Namespace ZentaLia
Partial Class BG_Class

    ''' <summary>
    ''' The SMS monitor the background core runs.
    ''' </summary>
    Friend SMS_Monitor As SMSMonitor

    ''' <summary>
    ''' The thread that resolves host names (GoIP_Resolve).
    ''' </summary>
    Friend Resolve_Thread As Thread

    Private _TIProc As Thread
    ''' <summary>
    ''' The traffic inspector monitor's thread; a new one once the last has ended.
    ''' </summary>
    Friend ReadOnly Property TIProc As Thread
        Get
            If IsNothing(_TIProc) OrElse (_TIProc.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Then
                _TIProc = New Thread(Sub() BG_TI.Go())
            End If
            Return _TIProc
        End Get
    End Property

    ''' <summary>
    ''' The packages of a TV provider's subscription list with their channels, for the channel
    ''' tree: each item is {package id, package name, list of the channel values (name, image)}.
    ''' A "name" with an "image" before the next "name" is a channel; one without is a package.
    ''' </summary>
    Friend Function MakeSmotreshkaChannelsList(JSONResult As List(Of Object)) As List(Of Object)
        Dim Res As New List(Of Object)
        Try
            Dim Items As List(Of JSON) = JSONResult.OfType(Of JSON).ToList
            Dim LastID As String = ""
            Dim Cur As Object() = Nothing
            For i = 0 To Items.Count - 1
                Dim It = Items(i)
                Select Case It.Param_Name.ToLower
                    Case "id"
                        LastID = It.Param_Value
                    Case "name"
                        Dim IsChannel As Boolean = False
                        For j = i + 1 To Items.Count - 1
                            Dim N = Items(j).Param_Name.ToLower
                            If N = "name" Then Exit For
                            If N = "image" Then IsChannel = True : Exit For
                        Next
                        If IsChannel Then
                            If Not IsNothing(Cur) Then CType(Cur(2), List(Of Object)).Add(It)
                        Else
                            Cur = New Object() {LastID, It.Param_Value, New List(Of Object)}
                            Res.Add(Cur)
                        End If
                    Case "image"
                        If Not IsNothing(Cur) Then CType(Cur(2), List(Of Object)).Add(It)
                End Select
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Res
    End Function

End Class
End Namespace
