' Stand-in for the ObjectListView library (namespace BrightIdeasSoftware), which no package
' registry here serves: a ListView whose rows are model objects, with the members the stock
' window (SkladMain) uses.

Namespace BrightIdeasSoftware

    ''' <summary>
    ''' Decides whether a model object is shown while filtering is on.
    ''' </summary>
    Public Interface IModelFilter
        Function Filter(modelObject As Object) As Boolean
    End Interface

    ''' <summary>
    ''' The objects a filtering pass of the list leaves shown.
    ''' </summary>
    Public Class FilterEventArgs
        Inherits EventArgs
        Public Property FilteredObjects As IEnumerable
    End Class

    ''' <summary>
    ''' A column whose cell text is the AspectName field or property of the row's object.
    ''' </summary>
    Public Class OLVColumn
        Inherits ColumnHeader
        Public Property AspectName As String = ""

        Friend Function GetText(RowObject As Object) As String
            If IsNothing(RowObject) OrElse String.IsNullOrEmpty(AspectName) Then Return ""
            Dim T = RowObject.GetType
            Dim P = T.GetProperty(AspectName)
            If Not IsNothing(P) Then Return CStr(If(P.GetValue(RowObject, Nothing), ""))
            Dim F = T.GetField(AspectName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            If Not IsNothing(F) Then Return CStr(If(F.GetValue(RowObject), ""))
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' A row of an object list: the item and the model object it shows.
    ''' </summary>
    Public Class OLVListItem
        Inherits ListViewItem
        Public ReadOnly Property RowObject As Object
        Public Sub New(RowObject As Object)
            Me.RowObject = RowObject
        End Sub
    End Class

    ''' <summary>
    ''' A details ListView filled from Objects: one OLVListItem per object passing ModelFilter
    ''' (when UseFiltering is on), its cells taken from the OLVColumns.
    ''' </summary>
    Public Class FastObjectListView
        Inherits ListView

        Private _Objects As IEnumerable = New ArrayList
        Private _ModelFilter As IModelFilter
        Private _UseFiltering As Boolean

        Public Sub New()
            Me.View = System.Windows.Forms.View.Details
            FullRowSelect = True
        End Sub

        Public Property Objects As IEnumerable
            Get
                Return _Objects
            End Get
            Set(value As IEnumerable)
                _Objects = If(value, New ArrayList)
                BuildList()
            End Set
        End Property

        Public Property ModelFilter As IModelFilter
            Get
                Return _ModelFilter
            End Get
            Set(value As IModelFilter)
                _ModelFilter = value
                BuildList()
            End Set
        End Property

        Public Property UseFiltering As Boolean
            Get
                Return _UseFiltering
            End Get
            Set(value As Boolean)
                _UseFiltering = value
                BuildList()
            End Set
        End Property

        ''' <summary>
        ''' The objects shown: all of Objects, or those ModelFilter accepts while filtering is on.
        ''' </summary>
        Public ReadOnly Property FilteredObjects As IEnumerable
            Get
                Dim L As New ArrayList
                For Each O In _Objects
                    If Not _UseFiltering OrElse IsNothing(_ModelFilter) OrElse _ModelFilter.Filter(O) Then L.Add(O)
                Next
                Return L
            End Get
        End Property

        ''' <summary>
        ''' Raised each time the list is filled again, with the objects it shows.
        ''' </summary>
        Public Event Filter As EventHandler(Of FilterEventArgs)

        Private Sub BuildList()
            Dim Args As New FilterEventArgs With {.FilteredObjects = FilteredObjects}
            RaiseEvent Filter(Me, Args)
            BeginUpdate()
            Items.Clear()
            For Each O In Args.FilteredObjects
                Dim Item As New OLVListItem(O)
                For i = 0 To Columns.Count - 1
                    Dim C = TryCast(Columns(i), OLVColumn)
                    Dim Text = If(IsNothing(C), "", C.GetText(O))
                    If i = 0 Then Item.Text = Text Else Item.SubItems.Add(Text)
                Next
                Items.Add(Item)
            Next
            EndUpdate()
        End Sub
    End Class

End Namespace
