Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' A client the server adds while both consoles run: the server's own main window and the remote
''' console list him at once, whole.
''' </summary>
Public Class NewClientInBothListsTests

    ''' <summary>
    ''' The server of MainWindowTests with its own main window open and the remote console logged
    ''' on; a client added through the API (the server's ADD_USER of an API terminal) shows in
    ''' both lists, in the remote console with his login and IP, with no touch of a search box.
    ''' </summary>
    <Fact>
    Public Sub ClientMadeThroughTheAPIShowsInBothListsWithHisLoginAndIP()
        MainWindowTests.WithWindow(
            Sub(F)
                Dim Local As New Global.MainForm
                Global.Core.MainFRM = Local
                Try
                    Local.Show()
                    Assert.True(MainLoginTests.WaitFor(Function() Local.UsersList.VirtualListSize = 2, 10), "the server's list was not filled")
                    Dim Admin = Global.Core.MyParams.CashiersList(0)
                    Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(Nothing, Admin.GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = Admin.GUID, .ConnectionType = Global.ZentaLia.Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine}
                    Dim Home = Global.Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home")
                    Dim API As New Global.ZentaLia.ServiceBG
                    API.ProcessCommand2({"ADD_USER", "8", "Kuznetsov Kuzma", "kuzm04", "pass04", "10.24.0.14", "", CStr(Home.GUID), "0"}, T)

                    Assert.True(MainLoginTests.WaitFor(Function() Names(Local.UsersList).Contains("Kuznetsov Kuzma"), 10), "the server's list: " & String.Join(", ", Names(Local.UsersList)))
                    Dim Whole = Function() Enumerable.Range(0, F.UsersList.VirtualListSize).Any(
                        Function(i) Cell(F.UsersList, i, 0) = "Kuznetsov Kuzma" AndAlso Cell(F.UsersList, i, 7) = "kuzm04" AndAlso Cell(F.UsersList, i, 10) = "10.24.0.14")
                    Assert.True(MainLoginTests.WaitFor(Whole, 10), "the console's list: " & String.Join(", ", Enumerable.Range(0, F.UsersList.VirtualListSize).Select(Function(i) Cell(F.UsersList, i, 0) & " " & Cell(F.UsersList, i, 7) & " " & Cell(F.UsersList, i, 10))))
                Finally
                    Global.Core.MainFRM = Nothing
                    Local.Dispose()
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' The text of the row's cell in the column of this ColumnID (the header's Tag: 0 name, 7
    ''' login, 10 IP).
    ''' </summary>
    Private Shared Function Cell(List As ListView, Row As Integer, ColumnID As Long) As String
        Dim C = List.Columns.Cast(Of ColumnHeader).First(Function(H) CLng(H.Tag) = ColumnID)
        Return List.Items(Row).SubItems(C.Index).Text
    End Function

    ''' <summary>
    ''' The clients in the server's list, by the rows' Tag (the client's UsersArray index).
    ''' </summary>
    Private Shared Function Names(List As ListView) As String()
        Return Enumerable.Range(0, List.VirtualListSize).Select(Function(i) Global.Core.UsersArray(CInt(List.Items(i).Tag)).Autorize.Client).ToArray
    End Function
End Class
