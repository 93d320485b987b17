' Holds the display settings for one list column: its name, caption, order, width and visibility.
' Clone makes a memberwise copy; every field is a string or a value type, so the copy can be
' changed without affecting the original.
Namespace ZentaLia
Class ColumnInfo

    Implements ICloneable
    Friend ColumnName As String = ""
    Friend Text As String = ""
    Friend DisplayIndex As Integer
    Friend Width As Integer = 60
    Friend ShownFromBILL As Boolean = False
    Friend ColumnID As Byte
    Friend HiddenColumn As Boolean = False
    Private _ShowColumn As Boolean
    ''' <summary>
    ''' The setter ignores the assigned value for the column named "Client", which therefore always
    ''' stays shown.
    ''' </summary>
    Friend Property ShowColumn As Boolean
        Get
            Return _ShowColumn
        End Get
        Set(value As Boolean)
            If ColumnName = "Client" Then
                _ShowColumn = True
            Else
                _ShowColumn = value
            End If
        End Set
    End Property
    Sub New(ByVal ColumnName_ As String, ByVal DisplayIndex_ As Integer, ByVal Width_ As Integer, ByVal Text_ As String, ByVal ShowColumn_ As Boolean, ByVal ColumnID_ As Byte, Optional HiddenColumn_ As Boolean = False)
        ColumnName = ColumnName_
        DisplayIndex = DisplayIndex_
        Width = Width_
        Text = Text_
        ' This assignment goes through the property, so the "Client" rule also applies to values
        ' passed to the constructor.
        ShowColumn = ShowColumn_
        ColumnID = ColumnID_
        HiddenColumn = HiddenColumn_
    End Sub

    Friend Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class
End Namespace
