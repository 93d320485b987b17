Imports System.IO
Imports System.Xml

Namespace ZentaLia
' The console's readers of the lists the server sends as XML elements: the plugins (PLUGINS_LIST,
' written by SaveLoadCore3.GetPluginXMLstring), the cashier groups (CASHIERS_LIST, in the form of
' SaveLoadCore3.GetCashierGroupXMLstring) and the router types (ROUTER_TYPES_LIST).
Partial Class SaveLoadCore2

    ''' <summary>
    ''' One PluginItem: Name, ID, PluginType, Enabled (True/False), Icon (base64 of the image),
    ''' Comment, PHP_Command. A missing or unreadable icon leaves a blank one; a record that does
    ''' not convert gives Nothing.
    ''' </summary>
    Public Function GetPluginsFromXML(PluginObj As XmlNode, Optional IsImport As Boolean = False) As Core.Plugin
        Try
            Dim Name As String = "", Comment As String = "", PHP_Command As String = ""
            Dim ID As Long = 0
            Dim PluginType As Core.Plugin.PluginTypes = Core.Plugin.PluginTypes.Unknown
            Dim Enabled As Boolean = True
            Dim Icon As Image = New Bitmap(16, 16)
            If Not IsNothing(PluginObj.Attributes("Name")) Then Name = PluginObj.Attributes("Name").Value
            If Not IsNothing(PluginObj.Attributes("ID")) Then ID = CLng(PluginObj.Attributes("ID").Value)
            If Not IsNothing(PluginObj.Attributes("PluginType")) Then PluginType = CType(CInt(PluginObj.Attributes("PluginType").Value), Core.Plugin.PluginTypes)
            If Not IsNothing(PluginObj.Attributes("Enabled")) Then Enabled = CBool(PluginObj.Attributes("Enabled").Value)
            If Not IsNothing(PluginObj.Attributes("Comment")) Then Comment = PluginObj.Attributes("Comment").Value
            If Not IsNothing(PluginObj.Attributes("PHP_Command")) Then PHP_Command = PluginObj.Attributes("PHP_Command").Value
            Try
                If Not IsNothing(PluginObj.Attributes("Icon")) Then Icon = Image.FromStream(New MemoryStream(Convert.FromBase64String(PluginObj.Attributes("Icon").Value)))
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return New Core.Plugin(Name, ID, Icon, Comment, PHP_Command, PluginType, Enabled)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' One CashierGroupItem: GUID, Name, Comment, CashierPrevilegies, Access (the 7 x 24 grid
    ''' row by row, comma after each cell; hours beyond the list stay allowed), AvailableFrom,
    ''' CashierGroups ("||"), HideObjects, LinkedObjects and LinkedTarifsFromGroups ("|"; entries
    ''' that are no number are skipped), UseMikroREMOTE, UseAPI_Engine, UsePHP_API. Nothing for a
    ''' record that does not convert.
    ''' </summary>
    Public Function GetCashierGroupFromXML(GroupObj As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As Settings.CashierGroupInfo
        Try
            Dim G As New Settings.CashierGroupInfo
            If Not IsNothing(GroupObj.Attributes("GUID")) Then G.GUID = CLng(GroupObj.Attributes("GUID").Value)
            If Not IsNothing(GroupObj.Attributes("Name")) Then G.Name = GroupObj.Attributes("Name").Value
            If Not IsNothing(GroupObj.Attributes("Comment")) Then G.Comment = GroupObj.Attributes("Comment").Value
            If Not IsNothing(GroupObj.Attributes("CashierPrevilegies")) Then G.CashierPermissions = GroupObj.Attributes("CashierPrevilegies").Value
            If Not IsNothing(GroupObj.Attributes("AvailableFrom")) Then G.AvailableFrom = GroupObj.Attributes("AvailableFrom").Value
            For i As Integer = 0 To 6
                For j As Integer = 0 To 23
                    G.Access(i, j) = True
                Next
            Next
            If Not IsNothing(GroupObj.Attributes("Access")) Then
                Dim Acc As String() = GroupObj.Attributes("Access").Value.Split(","c)
                For i As Integer = 0 To 6
                    For j As Integer = 0 To 23
                        If i * 24 + j < Acc.Length AndAlso Acc(i * 24 + j).Length > 0 Then G.Access(i, j) = CBool(Acc(i * 24 + j))
                    Next
                Next
            End If
            If Not IsNothing(GroupObj.Attributes("CashierGroups")) AndAlso GroupObj.Attributes("CashierGroups").Value.Length > 0 Then G.CashierGroups.AddRange(Split(GroupObj.Attributes("CashierGroups").Value, "||"))
            If Not IsNothing(GroupObj.Attributes("HideObjects")) Then
                For Each S As String In GroupObj.Attributes("HideObjects").Value.Split("|"c)
                    If IsNumeric(S) Then G.HideObjects.Add(CULng(S))
                Next
            End If
            If Not IsNothing(GroupObj.Attributes("LinkedObjects")) Then
                For Each S As String In GroupObj.Attributes("LinkedObjects").Value.Split("|"c)
                    If IsNumeric(S) Then G.LinkedObjects.Add(CLng(S))
                Next
            End If
            If Not IsNothing(GroupObj.Attributes("LinkedTarifsFromGroups")) Then
                For Each S As String In GroupObj.Attributes("LinkedTarifsFromGroups").Value.Split("|"c)
                    If IsNumeric(S) Then G.LinkedTarifsFromGroups.Add(CLng(S))
                Next
            End If
            If Not IsNothing(GroupObj.Attributes("UseMikroREMOTE")) Then G.UseMikroREMOTE = CBool(GroupObj.Attributes("UseMikroREMOTE").Value)
            If Not IsNothing(GroupObj.Attributes("UseAPI_Engine")) Then G.UseAPI_Engine = CBool(GroupObj.Attributes("UseAPI_Engine").Value)
            If Not IsNothing(GroupObj.Attributes("UsePHP_API")) Then G.UsePHP_API = CBool(GroupObj.Attributes("UsePHP_API").Value)
            Return G
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' One RouterTypeItem: GUID, Name and Icon (base64 of the image, as the plugins' icons).
    ''' A missing or unreadable icon stays Nothing; a record that does not convert gives Nothing.
    ''' </summary>
    Public Function GetRouterTypeFromXML(TypeObj As XmlNode, Optional IsImport As Boolean = False) As Settings.RouterTypeInfo
        Try
            Dim R As New Settings.RouterTypeInfo
            If Not IsNothing(TypeObj.Attributes("GUID")) Then R.GUID = CLng(TypeObj.Attributes("GUID").Value)
            If Not IsNothing(TypeObj.Attributes("Name")) Then R.Name = TypeObj.Attributes("Name").Value
            Try
                If Not IsNothing(TypeObj.Attributes("Icon")) Then R.Icon = Image.FromStream(New MemoryStream(Convert.FromBase64String(TypeObj.Attributes("Icon").Value)))
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return R
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

End Class
End Namespace
