Namespace ZentaLia
' The console's part of a client-list column (ColumnInfo, 003_ZentaLia/src/ZentaLia/ColumnInfo.vb):
' the columns of the client fields, whose ColumnID is the field's GUID (above 999).
Partial Friend Class ColumnInfo

    ''' <summary>
    ''' For the column of a traffic field: which of its counters the column shows.
    ''' </summary>
    Friend TrafficObj As New Settings.TrafficViewInfo

    ''' <summary>
    ''' The form the console builds a field's column with; FieldColumn is taken in the callers'
    ''' form and changes nothing here.
    ''' </summary>
    Public Sub New(ColumnName_ As String, DisplayIndex_ As Integer, Width_ As Integer, Text_ As String, ShowColumn_ As Boolean, ColumnID_ As Long, HiddenColumn_ As Boolean, FieldColumn As Boolean)
        Me.New(ColumnName_, DisplayIndex_, Width_, Text_, ShowColumn_, ColumnID_, HiddenColumn_)
    End Sub

End Class
End Namespace
