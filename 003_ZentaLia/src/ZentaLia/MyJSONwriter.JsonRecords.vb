Imports Newtonsoft.Json

Namespace ZentaLia

    ''' <summary>
    ''' Builds the JSON records that the web cabinet reads from `system_objects`. The root object is
    ''' open from the start; callers add members, nested objects and arrays, close the root with
    ''' EndObject and take the text with RedadToEnd. The option lists of dropdowns have the form
    ''' "Name":"value","NameOBJ":{"Option":[{"text":...,"value":...}]}, as GetDropboxSB writes them.
    ''' </summary>
    Friend Class MyJSONwriter
        Private SB As New Text.StringBuilder
        Friend writer As JsonTextWriter

        Sub New()
            writer = New JsonTextWriter(New IO.StringWriter(SB))
            writer.WriteStartObject()
        End Sub

        ''' <summary>
        ''' Adds a member. AsString writes the value as a JSON string; otherwise numbers and
        ''' booleans are written as such.
        ''' </summary>
        Sub AddParam(ParamName As String, ParamValue As Object, Optional AsString As Boolean = False)
            writer.WritePropertyName(ParamName)
            WriteItem(ParamValue, AsString)
        End Sub

        Private Sub WriteItem(Value As Object, AsString As Boolean)
            If IsNothing(Value) Then
                If AsString Then writer.WriteValue("") Else writer.WriteNull()
            ElseIf AsString Then
                writer.WriteValue(CStr(Value))
            ElseIf TypeOf Value Is [Enum] Then
                writer.WriteValue(Convert.ToInt64(Value))
            Else
                writer.WriteValue(Value)
            End If
        End Sub

        ''' <summary>Starts a nested object; without a name it is an item of the open array.</summary>
        Sub StartObject(Optional ParamName As String = Nothing)
            If Not IsNothing(ParamName) Then writer.WritePropertyName(ParamName)
            writer.WriteStartObject()
        End Sub

        ''' <summary>Closes Count objects (and any array still open inside them).</summary>
        Sub EndObject(Optional Count As Integer = 1)
            For i As Integer = 1 To Count
                writer.WriteEndObject()
            Next
        End Sub

        Sub StartArray(ParamName As String)
            writer.WritePropertyName(ParamName)
            writer.WriteStartArray()
        End Sub

        Sub EndArray()
            writer.WriteEndArray()
        End Sub

        ''' <summary>
        ''' Writes a small object from name and value pairs: {"id":"5"} from ("id", "5"). With an
        ''' odd number of items the first is the member name the object is written under, e.g.
        ''' ("77", "name", "Main") gives "77":{"name":"Main"}.
        ''' </summary>
        Sub WriteShortObject(ParamArray Items() As Object)
            Dim First As Integer = 0
            If Items.Length Mod 2 = 1 Then
                writer.WritePropertyName(CStr(Items(0)))
                First = 1
            End If
            writer.WriteStartObject()
            For i As Integer = First To Items.Length - 2 Step 2
                writer.WritePropertyName(CStr(Items(i)))
                WriteItem(Items(i + 1), False)
            Next
            writer.WriteEndObject()
        End Sub

        ''' <summary>
        ''' Writes the selected value of a dropdown and its option list. Items are strings (text
        ''' and value alike) or objects with Name (MasterInfo: FIO2) and GUID. SelectedAsText and
        ''' ValueAsText write the selected value and the objects' GUIDs as JSON strings; otherwise
        ''' as numbers.
        ''' </summary>
        Sub WriteDropdownObject(ParamName As String, Selected As Object, Items As IEnumerable, Optional SelectedAsText As Boolean = True, Optional ValueAsText As Boolean = True)
            writer.WritePropertyName(ParamName)
            If SelectedAsText OrElse Not IsNumeric(Selected) Then
                writer.WriteValue(CStr(Selected))
            ElseIf CDec(Selected) = Math.Truncate(CDec(Selected)) Then
                writer.WriteValue(CLng(Selected))
            Else
                writer.WriteValue(CDec(Selected))
            End If
            writer.WritePropertyName(ParamName & "OBJ")
            writer.WriteStartObject()
            writer.WritePropertyName("Option")
            writer.WriteStartArray()
            If Not IsNothing(Items) Then
                For Each Item As Object In Items
                    writer.WriteStartObject()
                    writer.WritePropertyName("text")
                    If TypeOf Item Is String Then
                        writer.WriteValue(CStr(Item))
                        writer.WritePropertyName("value")
                        writer.WriteValue(CStr(Item))
                    Else
                        If TypeOf Item Is MasterInfo Then writer.WriteValue(CStr(Item.FIO2)) Else writer.WriteValue(CStr(Item.Name))
                        writer.WritePropertyName("value")
                        If ValueAsText Then writer.WriteValue(CStr(Item.GUID)) Else writer.WriteValue(CLng(Item.GUID))
                    End If
                    writer.WriteEndObject()
                Next
            End If
            writer.WriteEndArray()
            writer.WriteEndObject()
        End Sub

        ''' <summary>A dropdown whose options come from one of the fixed class lists (GetPriority_List, GetSQkind_List).</summary>
        Sub WriteClassDropdownObject(ParamName As String, Selected As Object, Items As IEnumerable, Optional SelectedAsText As Boolean = True)
            WriteDropdownObject(ParamName, Selected, Items, SelectedAsText)
        End Sub

        ''' <summary>Closes what is still open and returns the text.</summary>
        Function RedadToEnd() As String
            writer.Close()
            Return SB.ToString
        End Function
    End Class

End Namespace
