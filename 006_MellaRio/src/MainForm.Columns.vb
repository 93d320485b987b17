' The client list's headers, in the piece both consoles build (003 links it).
Partial Class MainForm

    ''' <summary>
    ''' Adds a header to the client list for each shown column of MyParams.Columns that has none,
    ''' and removes the headers of hidden ones. Does nothing until ProcessColumns has run once.
    ''' </summary>
    Friend Sub InitializeColumns()
        On Error Resume Next
        If Not InitializedColumns Then Exit Sub
        UsersList.BeginUpdate()
        For i As Integer = 0 To MyParams.Columns.Count - 1
            If MyParams.Columns.Item(i).ShowColumn Then
                If FindColIndex2(UsersList, MyParams.Columns.Item(i).ColumnID) < 0 Then
                    Dim ch As ColumnHeader = UsersList.Columns.Add(MyParams.Columns.Item(i).ColumnName, MyParams.Columns.Item(i).Text, MyParams.Columns.Item(i).Width)
                    ch.Tag = MyParams.Columns.Item(i).ColumnID
                End If
            End If
        Next
        For i As Integer = UsersList.Columns.Count - 1 To 0 Step -1
            If Not IsNothing(UsersList.Columns(i).Tag) Then
                Dim di As Integer = FindColIndex(MyParams.Columns, CByte(UsersList.Columns(i).Tag))
                If di > -1 AndAlso MyParams.Columns.Item(di).ShowColumn = False Then UsersList.Columns.RemoveAt(i)
            End If
        Next
        UsersList.EndUpdate()
    End Sub

    ''' <summary>
    ''' Builds the client list's headers from MyParams.Columns and gives each its stored width and
    ''' position.
    ''' </summary>
    Friend Sub ProcessColumns()
        On Error Resume Next
        InitializedColumns = True
        InitializeColumns()
        UsersList.BeginUpdate()
        For i As Integer = 0 To MyParams.Columns.Count - 1
            Dim c As Integer = FindColIndex2(UsersList, MyParams.Columns.Item(i).ColumnID)
            If c > -1 Then
                UsersList.Columns(c).Width = MyParams.Columns.Item(i).Width
                If MyParams.Columns.Item(i).DisplayIndex < UsersList.Columns.Count Then UsersList.Columns(c).DisplayIndex = MyParams.Columns.Item(i).DisplayIndex
            End If
        Next
        UsersList.EndUpdate()
    End Sub

    ''' <summary>
    ''' The list's shown columns as the cashier's layout keeps them (CashierInfo.InitialColumnsParams,
    ''' sent to the console as COLUMNS_LIST): "ColumnID||width||position||…".
    ''' </summary>
    Friend Function ColumnsLayout() As String
        Dim Parts As New List(Of String)
        For Each C As ColumnInfo In MyParams.Columns
            If Not C.ShowColumn Then Continue For
            Dim i As Integer = FindColIndex2(UsersList, C.ColumnID)
            Parts.Add(C.ColumnID & "||" & If(i > -1, UsersList.Columns(i).Width, C.Width) & "||" & If(i > -1, UsersList.Columns(i).DisplayIndex, C.DisplayIndex))
        Next
        Return String.Join("||", Parts)
    End Function

    ''' <summary>
    ''' Takes a cashier's layout ("ColumnID||width||position||…"): the listed columns are shown with
    ''' their width and position, the others hidden; False for an empty layout, which keeps the
    ''' columns as they are.
    ''' </summary>
    Friend Shared Function ReadColumnsLayout(Layout As String) As Boolean
        Dim Params() As String = Split(Layout, "||")
        If Params.Length < 3 Then Return False
        For Each C In MyParams.Columns
            C.ShowColumn = False
        Next
        For ci = 0 To Params.Length - 3 Step 3
            Dim I As Integer = FindColIndex(MyParams.Columns, CLng(Params(ci)))
            If I > -1 Then
                MyParams.Columns(I).ShowColumn = True
                MyParams.Columns(I).Width = CInt(Params(ci + 1))
                MyParams.Columns(I).DisplayIndex = CInt(Params(ci + 2))
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Puts this text into the client list's filter box.
    ''' </summary>
    Friend WriteOnly Property SetFilter As String
        Set(value As String)
            Filter_777.Text = value
        End Set
    End Property

End Class
