Imports MySqlConnector
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' The database brought to this version's schema from the main window (UpdateDB) on the local
''' MariaDB (database, user and password "billing"): the steps from the version chosen in
''' the window run.
''' </summary>
<Collection("Core state")>
Public Class ConsoleUpdateDBTests

    Private Const Db As String = "Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing"

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        With Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
    End Sub

    Private Shared Function DbVer() As String
        Using C As New MySqlConnection(Db)
            C.Open()
            Using Q As New MySqlCommand("SELECT `param_value` FROM `workparams` WHERE `param_name` = 'DB_VER'", C)
                Return CStr(Q.ExecuteScalar())
            End Using
        End Using
    End Function

    <Fact>
    Public Sub UpdateFromTheChosenVersionRunsItsSteps()
        Dim Before As String = DbVer()
        Dim Said As String = Nothing
        Try
            OnWindowThread(Sub()
                               Dim M = MainWindow()
                               Dialog(Of UpdateDB)(Sub() M.ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem.PerformClick(),
                                                   Sub(W)
                                                       Assert.Equal("2.0.11", W.StartVer.Items(0))
                                                       W.StartVer.SelectedIndex = 0
                                                       Said = MessageShown(Sub() W.Button1.PerformClick(), DialogResult.OK)
                                                   End Sub)
                           End Sub)
            ' Asked first, then done; the step of 2.0.11 records the schema version 316.
            Assert.Equal("Strings(661) | Strings(663)", Said)
            Assert.Equal("316", DbVer())
        Finally
            Using C As New MySqlConnection(Db)
                C.Open()
                Using Q As New MySqlCommand("UPDATE `workparams` SET `param_value` = @v WHERE `param_name` = 'DB_VER'", C)
                    Q.Parameters.AddWithValue("@v", Before)
                    Q.ExecuteNonQuery()
                End Using
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub TheStepOf2010KeepsTheStoredParameters()
        Core.CheckMySQLSchema(Core.GetNewSQLConnection())
        Dim Before As String = DbVer()
        Try
            Using C As New MySqlConnection(Db)
                C.Open()
                Using Q As New MySqlCommand("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('TEST_KEPT', 'kept') ON DUPLICATE KEY UPDATE `param_value` = 'kept'", C)
                    Q.ExecuteNonQuery()
                End Using
            End Using
            Dim W As New UpdateDBWorker With {.StartVer = "2.0.10"}
            W.Go()
            Using C As New MySqlConnection(Db)
                C.Open()
                Using Q As New MySqlCommand("SELECT `param_value` FROM `workparams` WHERE `param_name` = 'TEST_KEPT'", C)
                    Assert.Equal("kept", CStr(Q.ExecuteScalar()))
                End Using
            End Using
            Assert.Equal("315", DbVer())
        Finally
            Using C As New MySqlConnection(Db)
                C.Open()
                Using Q As New MySqlCommand("DELETE FROM `workparams` WHERE `param_name` IN ('TEST_KEPT', 'DB_VER'); INSERT INTO `workparams` (`param_name`, `param_value`) SELECT 'DB_VER', @v FROM DUAL WHERE @v IS NOT NULL", C)
                    Q.Parameters.AddWithValue("@v", Before)
                    Q.ExecuteNonQuery()
                End Using
            End Using
        End Try
    End Sub

End Class
