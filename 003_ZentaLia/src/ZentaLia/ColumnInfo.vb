' Describes one list column's name, caption, display position, width, visibility flags and numeric
' ID, and lets callers take a copy through ICloneable.
Namespace ZentaLia
Friend Class ColumnInfo
    Implements ICloneable

    Friend ColumnName As String = ""
    Friend Text As String = ""
    Friend DisplayIndex As Integer
    Friend Width As Integer = 60
    Friend ShownFromBILL As Boolean = False
    Friend ColumnID As Long
    Friend HiddenColumn As Boolean = False
    Friend Property ShowColumn As Boolean
        Get
            Return _ShowColumn
        End Get
        Set(value As Boolean)
            ' A column named "Client" cannot be hidden: whatever value is assigned, the stored
            ' value becomes True.
            If ColumnName = "Client" Then
                _ShowColumn = True
            Else
                _ShowColumn = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' MemberwiseClone gives a shallow copy, but every field here is a string or a value type, so
    ''' changing the copy's fields does not affect the original.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Private _ShowColumn As Boolean
    Public Sub New(ColumnName_ As String, DisplayIndex_ As Integer, Width_ As Integer, Text_ As String, ShowColumn_ As Boolean, ColumnID_ As Long, Optional HiddenColumn_ As Boolean = False)
        MyBase.New()
        ColumnName = ColumnName_
        DisplayIndex = DisplayIndex_
        Width = Width_
        Text = Text_
        ' This goes through the property setter, so it depends on ColumnName already being
        ' assigned above; otherwise the "Client" check would test the previous, empty name.
        ShowColumn = ShowColumn_
        ColumnID = ColumnID_
        HiddenColumn = HiddenColumn_
    End Sub
End Class
End Namespace
