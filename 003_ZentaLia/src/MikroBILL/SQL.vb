' Holds the per-instance state of the database class: option flags, a connection-string fragment
' for pooling, the MySQL connection, alternate server settings used in test mode, column lists and
' the last insert ID. The constructor and error handler in SQL_Core.vb fill and replace these
' fields. isConnected lets callers check the connection without handling exceptions themselves.
Imports MySqlConnector


Namespace ZentaLia
Partial Class SQL

    ''' <summary>
    ''' The constructor sets this to an empty string when NO_SQL_POOLING is set or
    ''' MyParams.UseMySQLpooling is False; otherwise it keeps this text.
    ''' </summary>
    Friend Pooling As String = "Pooling=false;"

    Public SQL_Status As String = ""

    Private ConnectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;DSN=" & MyParams.DSN

    Public ConnectionError As Boolean = False

    Private LocalDB As Boolean = False

    Friend NoWriteErrorsG As Boolean = False

    Public ConnectionClosed As Boolean = False

    Public AddFreeColumn As Boolean = False

    Public ActionTime As Integer = 0

    Public Quite As Boolean = True

    Public Property _CheckMemUsage As Boolean = False

    Public Columns As New List(Of String)
    Public ColumnTypes As New List(Of String)


    Private _NetFlowDB As Boolean = False


#Region "MySQL"
    Friend Property con As MySqlConnection

    Friend Timeout As Integer = 0

    Friend Property WriteErrors As Boolean = False

    Private StringConnectToBDMySQL As String = ""

    Friend IsTest As Boolean = False

    Friend Test_MySQLSrv_SSL As Boolean = True
    Friend Test_MySQLSrv_SSL_NetFlow As Boolean = True

    Friend Test_MySQLSrv_NetFlow As String = ""
    Friend Test_MySQLSrv As String = ""

    Friend Test_MySQL_DB_Name_NetFlow As String = ""
    Friend Test_MySQL_DB_Name As String = ""

    Friend Test_MySQL_Login_NetFlow As String = ""
    Friend Test_MySQL_Login As String = ""

    Friend Test_MySQL_Pass_NetFlow As String = ""
    Friend Test_MySQL_Pass As String = ""

    Friend Test_MySQL_Port_NetFlow As String = ""
    Friend Test_MySQL_Port As String = ""

    Friend _UseRADIUS As Boolean = False

    Friend NFreeColumns As Integer = 0

    Friend LastInsertID As Long = -1

    ''' <summary>
    ''' Returns False when con is Nothing, or when reading its State throws, so the property itself
    ''' never throws.
    ''' </summary>
    Public ReadOnly Property isConnected() As Boolean
        Get
            Try
                If IsNothing(con) = False Then
                    Return con.State = ConnectionState.Open
                End If
                Return False
            Catch ex As Exception
                Return False

            End Try
        End Get

    End Property

#End Region

End Class
End Namespace
