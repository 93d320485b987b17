Imports System.Data.Common
Imports MySqlConnector
Imports Newtonsoft.Json
Namespace ZentaLia

Partial Class UpdateDBWorker



  Private Sub UpdateFrom145(SQLobj As SQL)

    Try

      If SQLobj.isConnected = False Then
        Dim ResetMainLoad = New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) & Core_Base.NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
        If Not IsNothing(ResetMainLoad) Then Parent.CMD_Stack.Add(ResetMainLoad)
        Exit Sub
      End If

      If MyParams.UseMySQL Then
        SQLobj.ExecuteSQL("UPDATE trafstat SET user_name='0' WHERE user_name='[MainLoad]'")
        SQLobj.ExecuteSQL("ALTER TABLE trafstat CHANGE user_name user_name BIGINT")
      Else
        SQLobj.ExecuteSQL("UPDATE trafstat SET user_name='0' WHERE user_name='[MainLoad]'")
        SQLobj.ExecuteSQL("ALTER TABLE trafstat ALTER COLUMN user_name FLOAT")
      End If

    Catch ex As Exception
      ErrorToLog(ex, )
    End Try
  End Sub
  Private Sub UpdateFrom144(SQLobj As SQL)

    Try
      If SQLobj.isConnected = False Then
        Dim ResetMainLoad = New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) & Core_Base.NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
        If Not IsNothing(ResetMainLoad) Then Parent.CMD_Stack.Add(ResetMainLoad)
        Exit Sub
      End If

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN stopdate")
      SQLobj.ExecuteSQL("ALTER TABLE stat ADD stopdate TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN contract")
      SQLobj.ExecuteSQL("ALTER TABLE stat ADD contract TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN shortguid")
      SQLobj.ExecuteSQL("ALTER TABLE stat ADD shortguid TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN client_name2")
      SQLobj.ExecuteSQL("ALTER TABLE stat ADD client_name2 TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN tarif_guid")
      SQLobj.ExecuteSQL("ALTER TABLE stat ADD tarif_guid TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE tarifs DROP COLUMN tarif_guid")
      SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD tarif_guid TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE tarifs DROP COLUMN user_pay")
      SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD user_pay TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE tarifs DROP COLUMN port_pay")
      SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD port_pay TEXT(255)")

      Dim moneys = SQLobj.ReadSQLQuery("SELECT * FROM moneys")
      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE moneys DROP COLUMN actball")
      SQLobj.ExecuteSQL("ALTER TABLE moneys ADD actball TEXT(255)")
      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE moneys DROP COLUMN client_login")
      SQLobj.ExecuteSQL("ALTER TABLE moneys ADD client_login TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE moneyofday DROP COLUMN client_login")
      SQLobj.ExecuteSQL("ALTER TABLE moneyofday ADD client_login TEXT(255)")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE cards DROP COLUMN cardpar2")
      SQLobj.ExecuteSQL("ALTER TABLE cards ADD cardpar2 TEXT(255)")

      SQLobj.ExecuteSQL("DROP TABLE onoffline;")
      SQLobj.ExecuteSQL("CREATE TABLE onoffline (`user_name` " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", `actiontime` DATETIME, `value1` INT, `user_login` TEXT);")

      SQLobj.ExecuteSQL("DROP TABLE trafstat;")
      SQLobj.ExecuteSQL("CREATE TABLE trafstat (user_name " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", in_traf " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", out_traf " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", traftime DATETIME, user_login TEXT);")

      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE addcash DROP COLUMN comment")
      SQLobj.ExecuteSQL("ALTER TABLE addcash ADD comment TEXT")
      If MyParams.UseMySQL = False Then SQLobj.ExecuteSQL("ALTER TABLE addcash DROP COLUMN actiondate")
      SQLobj.ExecuteSQL("ALTER TABLE addcash ADD actiondate DATETIME")

      If MyParams.UseMySQL = True Then
        SQLobj.ExecuteSQL("CREATE INDEX ind8 ON onoffline (user_name);")
        SQLobj.ExecuteSQL("CREATE INDEX ind9 ON trafstat (user_name);")
      Else
        SQLobj.ExecuteSQL("CREATE INDEX ind8 ON onoffline (user_name ASC);")
        SQLobj.ExecuteSQL("CREATE INDEX ind9 ON trafstat (user_name ASC);")
      End If

      Dim moneydata = SQLobj.ReadSQLQuery("SELECT * FROM moneyofday")

      Dim OldData As New SQL(PreparePath(ConfPath & "\TrafStat.mdb"), False, , , True)
      Dim onoffline = OldData.ReadSQLQuery("SELECT * FROM onoffline")
      Dim trafsats = OldData.ReadSQLQuery("SELECT * FROM trafstat")

      If IsNothing(moneys) Then moneys = New List(Of Object())
      If IsNothing(moneydata) Then moneydata = New List(Of Object())
      If IsNothing(onoffline) Then onoffline = New List(Of Object())
      If IsNothing(trafsats) Then trafsats = New List(Of Object())

      For p As Integer = 0 To moneys.Count - 1
        Dim Usr = FindUSRindex2(moneys(p)(0))
        If Not IsNothing(Usr) Then
          Dim MoneyTime As String = ""
          If IsDate(moneys(p)(1)) Then
            MoneyTime = CDate(moneys(p)(1)).ToString("yyyy-MM-dd HH:mm:ss")
          Else
            MoneyTime = Now.ToString("yyyy-MM-dd HH:mm:ss")
          End If

          SQLobj.ExecuteSQL("UPDATE moneys SET user_name='" & Usr.Autorize.ShortGUID & "', client_login = '" & EscapeString(Usr.Autorize.Login) & "' WHERE user_name='" & EscapeString(Usr.Autorize.Login) & "' and moneytime='" & MoneyTime & "'")
        End If
      Next
      For p As Integer = 0 To moneydata.Count - 1
        Dim Usr = FindUSRindex2(moneydata(p)(0))
        If Not IsNothing(Usr) Then
          Dim MoneyTime As String = ""
          If IsDate(moneydata(p)(1)) Then
            MoneyTime = CDate(moneydata(p)(1)).ToString("yyyy-MM-dd HH:mm:ss")
          Else
            MoneyTime = Now.ToString("yyyy-MM-dd HH:mm:ss")
          End If

          SQLobj.ExecuteSQL("UPDATE moneyofday SET user_name='" & Usr.Autorize.ShortGUID & "', client_login = '" & EscapeString(Usr.Autorize.Login) & "' WHERE user_name='" & EscapeString(Usr.Autorize.Login) & "' and day='" & MoneyTime & "'")
        End If
      Next
      For p As Integer = 0 To onoffline.Count - 1
        Dim Usr = FindUSRindex2(onoffline(p)(0))
        If Not IsNothing(Usr) Then
          SQLobj.ExecuteSQL("INSERT onoffline VALUES (" & Usr.Autorize.ShortGUID & ", '" & CDate(onoffline(p)(1)).ToString("yyyy-MM-dd HH:mm:ss") & "','" & CStr(onoffline(p)(2)) & "','" & EscapeString(Usr.Autorize.Login) & "' );")
        End If
      Next
      For p As Integer = 0 To trafsats.Count - 1
        Dim Usr = FindUSRindex2(trafsats(p)(0))
        If Not IsNothing(Usr) Then
          SQLobj.ExecuteSQL("INSERT trafstat VALUES (" & Usr.Autorize.ShortGUID & "," & CStr(trafsats(p)(1)) & "," & CStr(trafsats(p)(2)) & ", '" & CDate(trafsats(p)(3)).ToString("yyyy-MM-dd HH:mm:ss") & "','" & EscapeString(Usr.Autorize.Login) & "' );")
        End If
      Next

    Catch ex As Exception
      ErrorToLog(ex)
    End Try

  End Sub
  Friend Sub UpdTickets2(ByVal SQLobj As SQL)
    Try
      Dim ticketslist = SQLobj.ReadSQLQuery("SELECT `id`, `ticketmaster` FROM `tickets` WHERE LENGTH(`ticketmaster`) > 0;")
      For Each Ticket In ticketslist
        Dim NewMaster = FindMasterIndex2(Ticket(1))
        If Not IsNothing(NewMaster) Then
          SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketmaster` = " & NewMaster.GUID & " WHERE `id` = " & Ticket(0) & ";")
        Else
          SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketmaster` = 0 WHERE `id` = " & Ticket(0) & ";")
        End If
      Next

      SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketmaster` = 0 WHERE LENGTH(`ticketmaster`) = 0;")
      SQLobj.ExecuteSQL("ALTER TABLE `tickets` MODIFY COLUMN `ticketmaster` bigint(18) NOT NULL DEFAULT 0 AFTER `ticketcomment`;")

    Catch ex As Exception
      ErrorToLog(ex, , True)
    End Try
  End Sub
  Friend Sub UpdTickets(ByVal SQLobj As SQL)
    Try
      Dim ticketslist = SQLobj.ReadSQLQuery("SELECT `ticketcreator`, `id` FROM `tickets`;")
      For jj As Integer = 0 To ticketslist.Count - 1
        Dim Cash = FindCashierIndexFromLogin(ticketslist(jj)(0))
        If IsNothing(Cash) Then
          Cash = FindCashierIndexFromName(ticketslist(jj)(0))
          If IsNothing(Cash) Then
            If IsNumeric(ticketslist(jj)(0)) Then Cash = FindCashierIndexFromGUID(ticketslist(jj)(0))
          End If
        End If
        SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketcreator` = " & If(IsNothing(Cash), "0", Cash.GUID) & " WHERE `id` = " & ticketslist(jj)(1))
      Next
      SQLobj.ExecuteSQL("ALTER TABLE `tickets` MODIFY COLUMN `ticketcreator` bigint(18) UNSIGNED NOT NULL AFTER `user_login`;")
    Catch ex As Exception
      ErrorToLog(ex, , True)
    End Try

  End Sub

End Class

End Namespace
