Imports Xunit

''' <summary>
''' The cipher's text form (Crypto.Encrypt/Decrypt) and the activity window's sort key by account
''' (FlowSorter2, column 2).
''' </summary>
Public Class CipherAndFlowSortTests

    <Fact>
    Public Sub TextOfTwoLinesComesBackWhole()
        Dim Crp As New MellaRio.Crypto
        Assert.Equal("Иванов" & vbCrLf & "второй этаж", Crp.Decrypt(Crp.Encrypt("Иванов" & vbCrLf & "второй этаж")))
        Assert.Equal("pass1", Crp.Decrypt(Crp.Encrypt("pass1")))
    End Sub

    <Fact>
    Public Sub FlowsByAccountGoByClientThenAccount()
        Dim Rows As New List(Of MellaRio.Core.FlowStruct2)
        For Each Pair In {({9, 10}), ({12, 0}), ({1, 23}), ({12, 3})}
            Rows.Add(New MellaRio.Core.FlowStruct2 With {.UsrGuid = Pair(0), .AccIndex = Pair(1)})
        Next
        Dim Sorter As New MellaRio.ZentaLia.FlowSorter2 With {.FlowDATA2 = Rows, .StartIndex = 0, .StopIndex = Rows.Count - 1, .ColSort = 2}
        ReDim Sorter.TmpArr(Rows.Count - 1)
        Sorter.GoSort()
        Dim Keys = Sorter.TmpArr.Select(Function(K) K.val_int3).ToArray
        Assert.True(Keys(0) < Keys(1), "client 9 sorts after client 12")
        Assert.True(Keys(2) < Keys(3), "client 1, account 23 does not sort before client 12, account 3")
    End Sub

End Class
