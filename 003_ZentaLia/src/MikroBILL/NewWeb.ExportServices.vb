Imports System.Text

Namespace ZentaLia
Partial Class NewWeb


    Public Sub ExportServices2(SQLobj As SQL, Forced As Boolean)
        Try
            LastDBactivity = Now()
            If Not SQLobj.isConnected Then Exit Sub

            SQLobj.SQL_Status = ""

            Dim UniqueSQL As New List(Of String)

            Dim SQL_O As New List(Of Object)
            Dim UI As New List(Of Integer)


            If Forced Or NeedToUpdateServicesAndPools Then
                For i As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                    MakeServiceString(i, SQL_O, UI, UniqueSQL, False)

                    If MyParams.ClientServices(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.ClientServices(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.DelayedPays.Count - 1 To 0 Step -1
                    If MyParams.DelayedPays(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.DelayedPays(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.Turbos.Count - 1 To 0 Step -1
                    If MyParams.Turbos(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.Turbos(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.Reservings.Count - 1 To 0 Step -1
                    If MyParams.Reservings(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.Reservings(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
                    If MyParams.DHCPPools(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeIPpoolString2(MyParams.DHCPPools(i), UniqueSQL, False)
                    End If
                Next
            End If

            If UniqueSQL.Count > 0 Then
                If NeedToUpdateServicesAndPools Then
                    NeedToUpdateServicesAndPools = False
                    SQLobj.ExecuteSQL("DELETE FROM `system_objects` WHERE `object_type` = 4;", False)
                End If
                Dim sb As New StringBuilder
                Dim startItem As Integer = 0
                Dim StartI As Integer = (MyParams.MAX_QUERY_SIZE \ 3)

                For s As Integer = 0 To UniqueSQL.Count - 1
                    Dim p As Integer = 0
                    Dim leee = StartI
                    For y As Integer = 0 To leee
                        p = s + y
                        If p >= UniqueSQL.Count Then
                            s = p
                            Exit For
                        End If
                        sb.Append(UniqueSQL(p) & NewLineConst)
                        If sb.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                    Next
                    SQLobj.ExecuteSQL(sb.ToString, False)
                    sb.Length = 0

                    s = p

                    startItem = s
                Next
                UniqueSQL.Clear()
                UniqueSQL = Nothing

                SQL_O.Clear()
                SQL_O = Nothing
                UI.Clear()
                UI = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeServiceString2(ByVal SVC As Object, ByRef SQL_A As List(Of String), Optional ByVal isTemplate As Boolean = False)
        Try
            Dim JSON As New MyJSONwriter

            With SVC
                JSON.AddParam("Name", .Name)
            End With
            JSON.EndObject(1)
            Dim JS As String = JSON.RedadToEnd

            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & SVC.GUID & ", '" & SVC.Name.Replace("\", "\\").Replace(ControlChars.Quote, "\" & ControlChars.Quote).Replace("'", "\'") & "',3,'" & JS.Replace("\", "\\").Replace("'", "\'") & "', '')" & " ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeIPpoolString2(ByVal IPpool As DHCPpool, ByRef SQL_A As List(Of String), Optional ByVal isTemplate As Boolean = False)
        Try

            Dim JSON As New MyJSONwriter

            With IPpool
                JSON.AddParam("Name", .Name, True)
                JSON.AddParam("IsWhitePool", .IsWhitePool)

                JSON.StartArray("IPrangeItems")
                For Each IPr As IPRange In IPpool.Ranges
                    JSON.StartObject()
                    JSON.AddParam("id", IPr.GUID)
                    JSON.AddParam("FirstIP", IPr.StartIP, True)
                    JSON.AddParam("LastIP", IPr.StopIP, True)
                    JSON.EndObject(1)
                Next
                JSON.EndArray()
            End With
            JSON.EndObject(1)
            Dim JS As String = JSON.RedadToEnd
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & IPpool.GUID & ", '" & IPpool.Name.Replace("\", "\\").Replace(ControlChars.Quote, "\" & ControlChars.Quote).Replace("'", "\'") & "',4,'" & JS.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
