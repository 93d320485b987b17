Imports System.IO
Imports System.Text
Imports System.Xml

Namespace ZentaLia
' The cashier group record of the XML writer, which both consoles and the server build: the
' console sends it with EDIT_CASHIER_GROUP, the server with its cashier list (CASHIERS_LIST).
Partial Class SaveLoadCore3

    ''' <summary>
    ''' One CashierGroupItem element, written as the cashier's (GetCashierXMLstring): the access
    ''' grid flattened row by row with a comma after each cell, the object lists joined with "|",
    ''' the groups with "||"; flags as -1 or 0. Errors give "".
    ''' </summary>
    Friend Function GetCashierGroupXMLstring(Group As Settings.CashierGroupInfo) As String
        Try
            Dim Grid As New StringBuilder
            For ix As Integer = 0 To Group.Access.GetLength(0) - 1
                For i2 As Integer = 0 To Group.Access.GetLength(1) - 1
                    Grid.Append(Int(Group.Access(ix, i2)) & ",")
                Next
            Next

            Dim MS As New MemoryStream
            Dim xmlW As New XmlTextWriter(MS, Enc)
            xmlW.WriteStartElement("CashierGroupItem")
            xmlW.WriteAttributeString("GUID", Group.GUID)
            xmlW.WriteAttributeString("Name", Group.Name)
            xmlW.WriteAttributeString("Comment", Group.Comment)
            xmlW.WriteAttributeString("CashierPrevilegies", Group.CashierPermissions)
            xmlW.WriteAttributeString("Access", Grid.ToString)
            xmlW.WriteAttributeString("AvailableFrom", Group.AvailableFrom)
            xmlW.WriteAttributeString("CashierGroups", Join(Group.CashierGroups.ToArray, "||"))
            xmlW.WriteAttributeString("HideObjects", Join(Group.HideObjects.ConvertAll(Function(O) CStr(O)).ToArray, "|"))
            xmlW.WriteAttributeString("LinkedObjects", Join(Group.LinkedObjects.ConvertAll(Function(O) CStr(O)).ToArray, "|"))
            xmlW.WriteAttributeString("LinkedTarifsFromGroups", Join(Group.LinkedTarifsFromGroups.ConvertAll(Function(O) CStr(O)).ToArray, "|"))
            xmlW.WriteAttributeString("UseMikroREMOTE", Int(Group.UseMikroREMOTE))
            xmlW.WriteAttributeString("UseAPI_Engine", Int(Group.UseAPI_Engine))
            xmlW.WriteAttributeString("UsePHP_API", Int(Group.UsePHP_API))
            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

End Class
End Namespace
