''' <summary>
''' The stock window's filter (SkladMain.FillList): an item passes when its type is one of the chosen
''' types (FilterGUIDs, unless NoFilter), its name or field values (ParamsData) hold one of the
''' search strings (FilterStrings2, as a Like pattern where UseLike2 allows it) and, when states are
''' chosen, it has one of them: free (a balance left), in work (linked to something), out of stock
''' (no balance left) or reserved.
''' </summary>
Friend Class StockFilter
    Implements BrightIdeasSoftware.IModelFilter

    Private ReadOnly Owner As SkladMain

    Friend Sub New(Owner As SkladMain)
        Me.Owner = Owner
    End Sub

    Public Function Filter(modelObject As Object) As Boolean Implements BrightIdeasSoftware.IModelFilter.Filter
        Try
            Dim Item As Settings.StockItemInfo = TryCast(modelObject, Settings.StockItemInfo)
            If IsNothing(Item) Then Return False
            With Owner
                If .FilterGUIDs.Count > 0 And Not .NoFilter Then
                    If IsNothing(Item.StockType) OrElse .FilterGUIDs.IndexOf(Item.StockType.GUID) < 0 Then Return False
                End If
                If .UseTextFilter Then
                    Dim ItemName As String = (Item.Name & " " & Item.ParamsData).ToUpper
                    Dim Found As Boolean = False
                    For i As Integer = 0 To .FilterStrings2.Count - 1
                        If If(.UseLike2(i), ItemName Like .FilterStrings2(i), ItemName.Contains(.FilterStrings2(i))) Then
                            Found = True
                            Exit For
                        End If
                    Next
                    If Not Found Then Return False
                End If
                If .FilterFree Or .FilterInWork Or .FilterOutOfStock Or .FilterReserved Then
                    Return (.FilterFree And Item.Balance > 0) Or (.FilterInWork And Not IsNothing(Item.LinkedTo) AndAlso Item.LinkedTo.Count > 0) Or (.FilterOutOfStock And Item.Balance <= 0) Or (.FilterReserved And Item.Reserved > 0)
                End If
            End With
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
            Return False
        End Try
    End Function

End Class
