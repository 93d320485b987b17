' Flattens the contact list held in MyParams into one delimited string, pairing each name with its
' value.
Namespace ZentaLia
Partial Class SaveLoadCore3

    Public Function GetContactsString() As String
        Try

            Dim ContactsStr As New System.Text.StringBuilder


            For i As Integer = 0 To MyParams.Contacts.Count - 1
                Dim _rowitem As Settings.ContactsInfo = MyParams.Contacts.Item(i)
                ContactsStr.Append(_rowitem.ContactName & "/*\" & _rowitem.ContactValue & "/*\")
            Next

            Return ContactsStr.ToString

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached only after an error; an empty contact list also gives "".
        Return ""
    End Function

End Class
End Namespace
