Namespace ZentaLia
    ' What the server's import of a configuration file (Core.ImportFromXML) reads of the import
    ' window.
    Partial Public Class XMLImport
        ''' <summary>
        ''' The parts of the file to read, as ticked: the settings, the clients, the tariffs and the
        ''' groups.
        ''' </summary>
        Friend ReadOnly Property RestoreOptions As List(Of ImportOptions)
            Get
                RestoreOptions = New List(Of ImportOptions)
                If ConfigImport.Checked Then RestoreOptions.Add(ImportOptions.Settings)
                If ClientsImport.Checked Then RestoreOptions.Add(ImportOptions.Clients)
                If TarifsImport.Checked Then RestoreOptions.Add(ImportOptions.Tariffs)
                If GroupsImport.Checked Then RestoreOptions.Add(ImportOptions.Groups)
            End Get
        End Property
    End Class
End Namespace
