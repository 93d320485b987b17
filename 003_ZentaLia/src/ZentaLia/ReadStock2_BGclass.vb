Namespace ZentaLia
''' <summary>
''' The second step of reading the stock, on a thread of its own after the configuration is read
''' (ReadStock loads the types and items alone): the types' fields (stock_types.fields, field GUIDs
''' separated by commas, described in `fields`), the items' links (stock.linked_to, entries
''' "type|target|field[|count]" separated by "/") and the items' field values (stock.data, a JSON
''' object of field GUID and value).
''' </summary>
Class ReadStock2_BGclass
    Private SQLobj As SQL
    Private Forced As Boolean

    Sub New(SQLobj_ As SQL, Forced_ As Boolean)
        SQLobj = SQLobj_
        Forced = Forced_
    End Sub

    Sub Go()
        Dim OwnSQL As Boolean = IsNothing(SQLobj)
        Try
            If OwnSQL Then SQLobj = New SQL("")
            If Not ReadStock(SQLobj, Forced) Then Exit Sub
            Dim FieldRows = SQLobj.ReadSQLQuery("SELECT * FROM `fields` ORDER BY `pos` ASC;", True)
            Dim TypeRows = SQLobj.ReadSQLQuery("SELECT `id`, `fields` FROM `stock_types`;", True)
            Dim ItemRows = SQLobj.ReadSQLQuery("SELECT `id`, `data`, `linked_to` FROM `stock`;", True)
            If IsNothing(FieldRows) Or IsNothing(TypeRows) Or IsNothing(ItemRows) Then Exit Sub
            Dim AllFields As New Dictionary(Of Long, Settings.Fields)
            For Each R In FieldRows
                AllFields(CLng(R(0))) = New Settings.Fields(CLng(R(0)), CStr(R(1)), CType(CInt(R(2)), FieldTypeInfo), Split(CStr(R(3)), "||"))
            Next
            For Each R In TypeRows
                Dim T = MyParams.StockTypes.Find(Function(X) X.GUID = CLng(R(0)))
                If IsNothing(T) Then Continue For
                T.Fields.Clear()
                For Each G In CStr(R(1)).Split(","c)
                    If IsNumeric(G) AndAlso AllFields.ContainsKey(CLng(G)) Then T.Fields.Add(AllFields(CLng(G)))
                Next
            Next
            For Each R In ItemRows
                Dim I = MyParams.StockItems.Find(Function(X) X.GUID = CLng(R(0)))
                If IsNothing(I) Then Continue For
                I.LinkedTo.Clear()
                For Each L In CStr(R(2)).Split("/"c)
                    Dim P = L.Split("|"c)
                    If P.Length < 3 OrElse Not (IsNumeric(P(0)) And IsNumeric(P(1)) And IsNumeric(P(2))) Then Continue For
                    Dim Count As Decimal = If(P.Length > 3, CDec(P(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)), 1D)
                    I.LinkedTo.Add(New Settings.StockItemInfo.LinkedInfo(CType(CInt(P(0)), Settings.StockItemInfo.LinketToTypeInfo), CLng(P(1)), CLng(P(2)), Count))
                Next
                I.Fields.Clear()
                If CStr(R(1)).Trim.Length = 0 Then Continue For
                Dim Data = Newtonsoft.Json.Linq.JObject.Parse(CStr(R(1)))
                For Each KV In Data
                    If Not IsNumeric(KV.Key) Then Continue For
                    Dim FType As FieldTypeInfo = If(AllFields.ContainsKey(CLng(KV.Key)), AllFields(CLng(KV.Key)).FieldType, FieldTypeInfo.TextValue)
                    I.Fields.Add(New User.PersonalInfo2.FieldsAndValues(CLng(KV.Key), If(IsNothing(KV.Value), "", KV.Value.ToString), FType))
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            If OwnSQL And Not IsNothing(SQLobj) Then SQLobj.ConnectionClose()
        End Try
    End Sub
End Class
End Namespace
