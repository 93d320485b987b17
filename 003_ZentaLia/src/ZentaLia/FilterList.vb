Namespace ZentaLia
''' <summary>
''' The LAN-list filter dialog of the activity window: FilterList1 holds the lists a flow must
''' belong to, FilterList2 those it must not; UseFilter1/UseFilter2 switch each part on. The
''' caller fills both lists before ShowDialog and reads the ticks after OK.
''' </summary>
Partial Friend Class FilterList
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
