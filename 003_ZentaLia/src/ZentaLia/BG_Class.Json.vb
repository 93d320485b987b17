Imports Newtonsoft.Json.Linq

Namespace ZentaLia
Partial Class BG_Class

    ''' <summary>
    ''' One value of a JSON answer: the name of the member that holds it and its text.
    ''' </summary>
    Friend Class JSON
        Friend Param_Name As String = ""
        Friend Param_Value As String = ""
        Public Sub New(Param_Name_ As String, Param_Value_ As String)
            Param_Name = Param_Name_
            Param_Value = Param_Value_
        End Sub
    End Class

    ''' <summary>
    ''' Reads a JSON answer (e.g. a TV provider's list of subscriptions) into the flat list of its
    ''' values in document order, each a JSON item (name of its member, value text); a value in an
    ''' array takes the array's member name. Text that is no JSON gives an empty list.
    ''' </summary>
    Friend Function ProcessJSON(Text As String) As List(Of Object)
        Dim Res As New List(Of Object)
        Try
            AddJSONValues(JToken.Parse(Text), "", Res)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Res
    End Function

    Private Sub AddJSONValues(Token As JToken, Name As String, Res As List(Of Object))
        Select Case Token.Type
            Case JTokenType.Object
                For Each P As JProperty In CType(Token, JObject).Properties
                    AddJSONValues(P.Value, P.Name, Res)
                Next
            Case JTokenType.Array
                For Each Item As JToken In CType(Token, JArray)
                    AddJSONValues(Item, Name, Res)
                Next
            Case Else
                Res.Add(New JSON(Name, CStr(CType(Token, JValue).Value)))
        End Select
    End Sub

End Class
End Namespace
