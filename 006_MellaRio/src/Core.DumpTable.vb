' Helpers for a desktop database tool: a flat JSON builder, SQL literal escaping, an administrator
' check that gates the network installer dialog, a dump of one table to a restorable SQL script,
' and syncing of saved column lists in MyParams with the current column set. DumpTable relies on
' EscapeString for every value and reads SQLobj.Columns after each ReadSQLQuery call. Most errors
' are caught and passed to ErrorToLog rather than rethrown.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography
Imports Ionic.Zip
Imports MySqlConnector
Imports MellaRio.Nas
Imports Newtonsoft.Json
Imports System.Text
Imports System.Windows.Forms

Partial Module Core

#Region "Public vars"
#End Region

	''' <summary>
	''' Only entries with a numeric key are written, with backslashes and double quotes escaped and
	''' the last comma trimmed, so {"1":"a","x":"b"} gives {"1":"a"}. A dictionary with no numeric
	''' keys gives "{}", and an exception gives "".
	''' </summary>
	Public Function GetJSON(NewParams As Dictionary(Of String, String)) As String
		Try
			Dim JSB As New StringBuilder
			For Each P As KeyValuePair(Of String, String) In NewParams
				If IsNumeric(P.Key) Then JSB.Append("""" & P.Key & """:""" & P.Value.Replace("\", "\\").Replace("""", "\""") & """,")
			Next
			Return "{" & JSB.ToString.TrimEnd(","c) & "}"
		Catch ex As Exception
			Core.ErrorToLog(ex, "", False, False)
		End Try
		Return ""
	End Function

	''' <summary>
	''' Backslashes are escaped before quotes so the backslashes added for quotes are not doubled,
	''' e.g. O'Neil becomes O\'Neil inside a single-quoted SQL literal. A null input throws and
	''' returns "".
	''' </summary>
	Friend Function EscapeString(S As String) As String
		Try
			Return S.Replace("\", "\\").Replace("'", "\'")
		Catch ex As Exception
			Core.ErrorToLog(ex, "", False, False)
			Return ""
		End Try
	End Function

	''' <summary>
	''' Without administrator rights a message is shown and End stops the whole process. Otherwise
	''' the install dialog opens modally, with Fast passed on as AutoStart.
	''' </summary>
	Friend Sub InstallNet(Quit As Boolean, Optional Fast As Boolean = False)
		Try
			If Not IsIadmin() Then
				Core.GetYesOrNo(Strings(612).Replace("MikroBILL", "MikroREMOTE"), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
				End
			End If
			Dim F As New NetInstall
			F.Quit = Quit
			F.AutoStart = Fast
			F.ShowDialog()
		Catch ex As Exception
			Core.ErrorToLog(ex, "", False, True)
		End Try
	End Sub

	''' <summary>
	''' Any failure while reading the Windows identity counts as not an administrator.
	''' </summary>
	Friend Function IsIadmin() As Boolean
		Try
			Dim v_identity As New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent)
			Return v_identity.IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Writes a script with header comments, an optional DB_VER upsert, DROP, CREATE and SET NAMES,
	''' then one INSERT ... SET statement per row, reading rows in pages of 15000.
	''' </summary>
	Public Sub DumpTable(SQLobj As SQL, Tablename As String, ExtPath As String)
		Try
			' Doubling backticks keeps the name valid inside the backtick-quoted identifiers used
			' below.
			If Tablename IsNot Nothing Then Tablename = Tablename.Replace("`", "``")
			Dim BOM As New System.Text.UTF8Encoding(False)
			If File.Exists(ExtPath) Then Kill(ExtPath)
			Dim CountToDump As Integer = CInt(SQLobj.ReadSQLQuery("SELECT COUNT(1) FROM `" & Tablename & "`", False)(0)(0))
			' The second column of the SHOW CREATE TABLE row holds the statement, and it may
			' arrive as bytes rather than a string.
			Dim createTableCode As Object = SQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & Tablename & "`", False)(0)(1)
			Dim SrcVarchar As String = ""
			If TypeOf (createTableCode) Is Byte() Then
				SrcVarchar = GetStringFromByteArray(createTableCode, True) & ";"
			Else
				SrcVarchar = createTableCode & ";"
			End If
			' 999 means no version was read, and in that case the DB_VER upsert line is left out
			' of the script.
			Dim DBVer As Integer = 999
			Try
				DBVer = CInt(SQLobj.ReadSQLQuery("SELECT `param_value` FROM `workparams` WHERE `param_name`='DB_VER';", False)(0)(0))
			Catch ex As Exception
			End Try
			' A status text longer than 5 characters, or a statement shorter than 10 characters,
			' is logged and ends the dump after the old file was deleted but before a new one is
			' written.
			If IsNothing(SrcVarchar) Or SQLobj.SQL_Status.Length > 5 Then
				WriteToLog("Can`t get 'CREATE' SQL code for table `" & Tablename & "`!") : Exit Sub
			ElseIf Not IsNothing(SrcVarchar) AndAlso SrcVarchar.Length < 10 Then
				WriteToLog("Can`t get 'CREATE' SQL code for table `" & Tablename & "`!") : Exit Sub
			Else
				' Line breaks are flattened so the CREATE statement stays on one script line.
				SrcVarchar = SrcVarchar.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
			End If
			Dim Linebuff As New System.Text.StringBuilder
			Dim Linebuff2 As New System.Text.StringBuilder
			Linebuff.Append("# MikroBILL v." & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & vbCrLf)
			Linebuff.Append("# " & Strings(889) & vbCrLf)
			If DBVer <> 999 Then Linebuff.Append("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DBVer & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DBVer & "';" & vbCrLf)
			Linebuff.Append("DROP TABLE IF EXISTS `" & Tablename & "`;" & vbCrLf)
			Linebuff.Append(SrcVarchar & vbCrLf)
			Linebuff.Append("SET NAMEs " & Core.DBCharset & ";" & vbCrLf)
			' UTF8Encoding(False) writes no byte order mark, whatever the variable name suggests.
			Using FS As New StreamWriter(ExtPath, False, BOM)
				' Offsets run 0, 15000, 30000 and so on up to CountToDump, so 32000 rows are read
				' in three pages. The header lines still in Linebuff go out with the first page
				' that has rows.
				For I As Integer = 0 To CountToDump Step 15000
					Dim SQLResult As Object = Nothing
					SQLResult = SQLobj.ReadSQLQuery("SELECT * FROM `" & Tablename & "` LIMIT " & I & "," & 15000, False)
					If Not IsNothing(SQLResult) Then
						If SQLResult.Count > 0 Then
							For Each SQLRow As Object In SQLResult
								Linebuff.Append("INSERT INTO `" & Tablename & "` SET ")
								Linebuff2.Length = 0
								' Column names come from SQLobj.Columns, which is filled by the
								' last ReadSQLQuery call in the same order as the row values.
								For j As Integer = 0 To SQLobj.Columns.Count - 1
									' Every value except NULL is quoted, numbers included.
									Dim qV As String = "'"
									If IsDBNull(SQLRow(j)) OrElse SQLRow(j) Is Nothing Then Linebuff2.Append("`" & SQLobj.Columns(j) & "` = NULL,") : Continue For
									If TypeOf (SQLRow(j)) Is DateTime Then
										SQLRow(j) = CDate(SQLRow(j)).ToString("yyyy-MM-dd HH:mm:ss")
									ElseIf TypeOf (SQLRow(j)) Is Boolean Then
										SQLRow(j) = Int(SQLRow(j))
									ElseIf TypeOf (SQLRow(j)) Is Integer Or TypeOf (SQLRow(j)) Is Long Or TypeOf (SQLRow(j)) Is Single Or TypeOf (SQLRow(j)) Is Double Or TypeOf (SQLRow(j)) Is Short Then
										SQLRow(j) = SQLRow(j).ToString.Replace(",", ".")
									End If
									' Line breaks become a literal \n and null characters are
									' dropped, so each INSERT stays on one line.
									Linebuff2.Append("`" & SQLobj.Columns(j) & "` = " & qV & EscapeString(SQLRow(j).ToString).Replace(vbCrLf, "\n").Replace(vbLf, "\n").Replace(vbCr, "\n").Replace(vbNullChar, "") & qV & ",")
								Next
								Linebuff.Append(Linebuff2.ToString.TrimEnd(","c) & ";" & vbCrLf)
							Next
							' Each page is written and the buffer cleared so memory stays bounded.
							' DoEvents keeps the window responsive during long dumps.
							FS.Write(Linebuff.ToString)
							Linebuff.Length = 0 : Linebuff.Clear()
							System.Windows.Forms.Application.DoEvents()
						End If
					End If
				Next
				' If no page returned rows, the header is still buffered and is written here, so
				' the script still drops and recreates the empty table.
				If Linebuff.Length > 0 Then FS.Write(Linebuff.ToString) : Linebuff.Length = 0
				FS.Close()
			End Using
		Catch ex As Exception
			Core.ErrorToLog(ex, "", False, False)
		End Try
	End Sub

	''' <summary>
	''' Entry 0 of GetColumns(True) is skipped. When MoneyColumns is empty, all five lists are
	''' filled with hidden clones. Otherwise only the ticket and money lists get missing columns,
	''' and all five lose columns whose ID is no longer present.
	''' </summary>
	Friend Sub ProcessChildColumns()
		Try
			Dim l As List(Of ColumnInfo) = GetColumns(True)
			If MyParams.MoneyColumns.Count = 0 Then
				For i As Integer = 1 To l.Count - 1
					MyParams.MoneyColumns.Add(CType(l(i).Clone, ColumnInfo))
					' Index i-1 points at the clone just added, because copying starts from l(1).
					MyParams.MoneyColumns(i - 1).ShowColumn = False
					MyParams.TicketColumns.Add(CType(l(i).Clone, ColumnInfo))
					MyParams.TicketColumns(i - 1).ShowColumn = False
					MyParams.Reports_AccessAllowColumns.Add(CType(l(i).Clone, ColumnInfo))
					MyParams.Reports_AccessAllowColumns(i - 1).ShowColumn = False
					MyParams.Reports_AccessDenyColumns.Add(CType(l(i).Clone, ColumnInfo))
					MyParams.Reports_AccessDenyColumns(i - 1).ShowColumn = False
					MyParams.Reports_OnlineColumns.Add(CType(l(i).Clone, ColumnInfo))
					MyParams.Reports_OnlineColumns(i - 1).ShowColumn = False
				Next
			Else
				Dim ColID As Long = 0
				For i As Integer = 1 To l.Count - 1
					ColID = l(i).ColumnID
					Dim fi As Integer = FindColIndex(MyParams.TicketColumns, ColID)
					' New columns are appended hidden, so visibility already chosen for existing
					' entries is kept.
					If fi < 0 Then MyParams.TicketColumns.Add(CType(l(i).Clone, ColumnInfo)) : MyParams.TicketColumns(MyParams.TicketColumns.Count - 1).ShowColumn = False
					fi = FindColIndex(MyParams.MoneyColumns, ColID)
					If fi < 0 Then MyParams.MoneyColumns.Add(CType(l(i).Clone, ColumnInfo)) : MyParams.MoneyColumns(MyParams.MoneyColumns.Count - 1).ShowColumn = False
				Next
				Dim fi2 As Integer = 0
				' The loop runs backwards so RemoveAt does not shift entries that have not been
				' checked yet.
				For j As Integer = MyParams.TicketColumns.Count - 1 To 0 Step -1
					ColID = MyParams.TicketColumns(j).ColumnID
					fi2 = FindColIndex(l, ColID)
					If fi2 < 0 Then MyParams.TicketColumns.RemoveAt(j)
				Next
				For j As Integer = MyParams.MoneyColumns.Count - 1 To 0 Step -1
					ColID = MyParams.MoneyColumns(j).ColumnID
					fi2 = FindColIndex(l, ColID)
					If fi2 < 0 Then MyParams.MoneyColumns.RemoveAt(j)
				Next
				For j As Integer = MyParams.Reports_AccessAllowColumns.Count - 1 To 0 Step -1
					ColID = MyParams.Reports_AccessAllowColumns(j).ColumnID
					fi2 = FindColIndex(l, ColID)
					If fi2 < 0 Then MyParams.Reports_AccessAllowColumns.RemoveAt(j)
				Next
				For j As Integer = MyParams.Reports_AccessDenyColumns.Count - 1 To 0 Step -1
					ColID = MyParams.Reports_AccessDenyColumns(j).ColumnID
					fi2 = FindColIndex(l, ColID)
					If fi2 < 0 Then MyParams.Reports_AccessDenyColumns.RemoveAt(j)
				Next
				For j As Integer = MyParams.Reports_OnlineColumns.Count - 1 To 0 Step -1
					ColID = MyParams.Reports_OnlineColumns(j).ColumnID
					fi2 = FindColIndex(l, ColID)
					If fi2 < 0 Then MyParams.Reports_OnlineColumns.RemoveAt(j)
				Next
			End If
		Catch ex As Exception
			Core.ErrorToLog(ex, "", True, False)
		End Try
	End Sub

End Module
