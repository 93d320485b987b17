Imports System.IO
Imports System.Text
Imports System.Xml

Namespace ZentaLia
' The console's piece of the XML writer it shares with the server: the router record the console
' sends with EDIT_MIKROTIK.
Partial Class SaveLoadCore3

    ''' <summary>
    ''' The router's record from its connection: the console holds the connection and its server
    ''' addresses as the server reported them (MIKROTIKS_STATES), not a router object.
    ''' </summary>
    Friend Function GetMikrotikXMLstring(Connection As Settings.Connection) As String
        Return GetMikrotikXMLstring(New MikroTikObjects With {.MyConnection = Connection, .ServerIPList = Connection.ServerIPList})
    End Function
End Class
End Namespace
