Namespace ZentaLia
    Partial Friend Class MoneyOrDays

        ''' <summary>
        ''' Set when the window tops up money accounts (SelectedMoneyAccounts) as well as clients:
        ''' then only money can be added.
        ''' </summary>
        Friend MoneyAccountMode As Boolean

        ''' <summary>
        ''' The money accounts chosen for the top-up.
        ''' </summary>
        Friend SelectedMoneyAccounts As New List(Of Settings.MoneyAccountInfo)

    End Class
End Namespace
