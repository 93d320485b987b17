' Wraps one MySQL connection for running statements that return no rows. ExecuteSQL builds and
' opens the connection from MyParams when con is missing or closed, then runs the text and records
' LastInsertID. It reports the outcome through SQL_Status instead of throwing. ConnectionClose
' closes and disposes con and sets ConnectionClosed, and isConnected combines the connection state
' with a server ping. The constructor ignores its arguments and calls New2.
Imports MySql.Data.MySqlClient

Imports SelroTro.selrotro_core

Partial Class SQL

    Public SQL_Status As String = "" 'Состояние подключения к базе.
    Dim StringConnectToBDMySQL$ = ""
    Friend Property con As MySqlConnection
    Public ConnectionError As Boolean = False

    Dim DBCharset$ = "utf8"
    Public ConnectionClosed As Boolean = False
    Friend LastInsertID As Long = -1
    Friend _UseRADIUS As Boolean = False

    ''' <summary>
    ''' None of the optional arguments are used here.
    ''' </summary>
    Friend Sub New(Optional DBPath$ = "", Optional MeBase As Boolean = False, Optional UseMySql As Boolean = False, Optional NoCheckTables As Boolean = False, Optional Quite_ As Boolean = True, Optional CheckMemUsage As Boolean = False, Optional NetFlowDB As Boolean = False, Optional _IsTest As Boolean = False, Optional _WriteErrors As Boolean = True, Optional UseRADIUS As Boolean = False)
        Call New2()
    End Sub

    Friend Sub ExecuteSQL(SQLtext$, Optional NoWriteErrors As Boolean = False)


        Dim tries As Integer = 0
        Dim IsOpen As Boolean = True

        Try


            Try
                If IsNothing(con) Then
' The Else branch jumps here when con exists but is closed, so a fresh connection replaces it
' using the current MyParams values.
GetSQLConnect:
                    ' "default command timeout=0" removes the command time limit for this
                    ' connection.
                    StringConnectToBDMySQL = "server=" + MyParams.MySQLSrv + ";DATABASE=" + MyParams.MySQL_DB_Name + ";user=" + MyParams.MySQL_Login + ";PASSWORD=" + MyParams.MySQL_Pass + ";" + "CharacterSet=" + DBCharset + ";Port=" + CStr(MyParams.MySQL_Port) + ";default command timeout=0;"
                    con = New MySqlConnection(StringConnectToBDMySQL)
                    con.Open()

                Else
                    If con.State = ConnectionState.Closed Then GoTo GetSQLConnect

                End If


            Catch ex As Exception

            End Try

            ' Open failures above are swallowed, so this check is where they surface in
            ' SQL_Status.
            If con.State <> ConnectionState.Open Then
                SQL_Status = "Bad SQL connection!"
                Exit Sub
            End If

            ' Reset first so that a failed statement leaves -1 unless the driver still reports an
            ' id.
            LastInsertID = -1

            ' The exception is held and rethrown after the Using block, so the command is disposed
            ' first and the outer Catch turns the error into SQL_Status.
            Dim er As Exception = Nothing
            Using command As New MySqlCommand(SQLtext, con)
                Try

                    command.CommandTimeout = 0
                    command.ExecuteNonQuery()

                    Try
                        LastInsertID = command.LastInsertedId
                    Catch ex As Exception

                    End Try

                    command.Dispose()
                Catch ex As Exception
                    Try
                        LastInsertID = command.LastInsertedId
                    Catch ex_ins As Exception

                    End Try
                    er = ex
                End Try
            End Using
            If IsNothing(er) = False Then Throw er

            SQL_Status = "ОК"

        Catch ex As Exception
            SQL_Status = ex.Message

        End Try


    End Sub

    Friend Sub ConnectionClose()
        Try

            ' Set even when con is Nothing.
            ConnectionClosed = True
            If IsNothing(con) = False Then
                Try
                    con.Close()
                Catch ex As Exception
                End Try
                ' Runs outside the inner Try, so the connection is still disposed when Close
                ' throws.
                con.Dispose()
            End If

        Catch ex As Exception

            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Public ReadOnly Property isConnected() As Boolean
        Get
            Try
                If IsNothing(con) = False Then

                    ' "And" does not short-circuit, so Ping runs even when State is not Open. A
                    ' ping that fails or throws yields False.
                    Return (con.State = ConnectionState.Open) And con.Ping()
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Get
    End Property

End Class
