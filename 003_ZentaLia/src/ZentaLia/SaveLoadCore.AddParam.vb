' Builds JSON fragments by appending name/value pairs to a caller's StringBuilder, and starts the
' background service threads. AddParam formats one value according to its runtime type.
' GetDropboxSB writes a value plus an options object, building the option list into tmpSB only
' once so later calls can reuse it. InitServicePort signals any existing ServiceBG to restart and
' waits briefly for its connector thread before starting connector and transport threads on a
' fresh instance.
Imports System.Text

Namespace ZentaLia
Partial Class SaveLoadCore
    Public Sub AddParam(ByRef SB As StringBuilder, ParamName As String, ParamValue As Object, Optional AddComma As Boolean = True)
        Try
            ' Strings are escaped and quoted, and Booleans become lowercase true or false. Single
            ' and Decimal swap a comma for a dot, so "1,5" under a comma-decimal culture becomes
            ' 1.5; other types are appended as their default string.
            If TypeOf (ParamValue) Is String Then
                ParamValue = """" & EncodeJSON(EscapeString(CStr(ParamValue))) & """"
            ElseIf TypeOf (ParamValue) Is Boolean Then
                ParamValue = ParamValue.ToString.ToLower
            ElseIf TypeOf (ParamValue) Is Single Or TypeOf (ParamValue) Is Decimal Then
                ParamValue = ParamValue.ToString.Replace(",", ".")
            End If
            ' Pass AddComma False for the last pair in an object so no trailing comma is left.
            SB.Append("""" & EncodeJSON(EscapeString(ParamName)) & """:" & ParamValue & If(AddComma, ",", ""))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetDropboxSB(ByRef SB As StringBuilder, Obj As Object, ParamName As String, ParamValue As String, ByRef tmpSB As StringBuilder, Optional AddComma As Boolean = True)
        Try
            ' tmpSB is ByRef and built only when Nothing, so a caller passing the same builder
            ' again skips rebuilding the option list.
            If IsNothing(tmpSB) Then
                tmpSB = New StringBuilder
                Dim MaxInt As Integer = Obj.Count - 1
                For i1 As Integer = 0 To MaxInt
                    ' String items use the same text for text and value; other items use Name as
                    ' text and an unquoted GUID as value.
                    If TypeOf (Obj(i1)) Is String Then
                        Dim xInfo As String = EncodeJSON(EscapeString(CStr(Obj(i1))))
                        tmpSB.Append("{""text"":""" & xInfo & """, ""value"":""" & xInfo & """},")
                    Else
                        tmpSB.Append("{""text"":""" & EncodeJSON(EscapeString(CStr(Obj(i1).Name))) & """, ""value"":" & Obj(i1).GUID & "},")
                    End If
                Next
            End If
            ParamName = EncodeJSON(EscapeString(ParamName))
            SB.Append("""" & ParamName & """:""" & EncodeJSON(EscapeString(ParamValue)) & """,")
            ' TrimEnd drops the comma after the last option; an empty Obj gives "Option":[].
            SB.Append("""" & ParamName & "OBJ"":{""Option"":[" & tmpSB.ToString.TrimEnd(","c) & "]")
            SB.Append("}" & If(AddComma, ",", ""))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub AddDbgCashier()
        Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Threads start only when not importing. Both run on the same ServiceBG instance. A server
    ''' already running ends first, so one server serves the ports.
    ''' </summary>
    Public Sub InitServicePort(IsImport As Boolean)
        Try
            If IsImport = False Then
                If Not IsNothing(SVCc) Then
                    SVCc.NeedToRestart = True
                    SVCc.NeedToRestart2 = True
                    ' Join waits at most 2000 ms, then the new instance is created regardless.
                    If Not IsNothing(SVC_Connector_Thread) Then SVC_Connector_Thread.Join(2000)
                End If
                SVCc = New ServiceBG
                SVC_Connector_Thread = New Threading.Thread(AddressOf SVCc.GoConector)
                Try
                    ' A failure to set the thread name is ignored so the thread still starts.
                    SVC_Connector_Thread.Name = "SVC_connector"
                Catch ex As Exception
                End Try
                SVC_Connector_Thread.Priority = Threading.ThreadPriority.AboveNormal
                SVC_Connector_Thread.Start()

                SVC_Connector_Thread2 = New Threading.Thread(AddressOf SVCc.GoTCPTransport)
                Try
                    SVC_Connector_Thread2.Name = "SVC_transport"
                Catch ex As Exception
                End Try
                SVC_Connector_Thread2.Priority = Threading.ThreadPriority.AboveNormal
                SVC_Connector_Thread2.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
