' Builds sort keys for a range of flow records: for each index from StartIndex through StopIndex
' inclusive, GoSort writes a new SortStruct into TmpArr at that same index, holding the index as
' id and one key from FlowDATA2 chosen by ColSort. FlowDATA2, TmpArr (sized past StopIndex), the
' range and ColSort must be set before the call. Finished turns True when GoSort ends, error or
' not.
Option Compare Text

Public Class FlowSorter2_old
    Public Finished As Boolean
    Friend FlowDATA2 As List(Of FlowStruct)
    Public StartIndex As Long = 0
    Public StopIndex As Long = 0
    Public ColSort As Byte
    Friend TmpArr() As SortStruct
    Friend Sub GoSort()
        Try
            Dim i As Integer
            ' ColSort values outside 0 to 6 fill nothing, leaving TmpArr untouched.
            Select Case ColSort
                Case 0
                    For i = StartIndex To StopIndex
                        TmpArr(i) = New SortStruct
                        ' id keeps the row's position in FlowDATA2, so each key can be traced back
                        ' to its row.
                        TmpArr(i).id = i
                        TmpArr(i).val_date = FlowDATA2(i).ActionDate
                    Next
                Case 1
                    For i = StartIndex To StopIndex
                        TmpArr(i) = New SortStruct
                        TmpArr(i).id = i
                        TmpArr(i).val_int3 = FlowDATA2(i).UsrGuid
                    Next
                Case 2
                    For i = StartIndex To StopIndex
                        TmpArr(i) = New SortStruct
                        TmpArr(i).id = i
                        ' UsrGuid fills the high 32 bits and AccIndex the low 32 bits, e.g. UsrGuid 12 and AccIndex 3 give 12 * 2^32 + 3.
                        TmpArr(i).val_int3 = (CLng(FlowDATA2(i).UsrGuid) << 32) + CLng(FlowDATA2(i).AccIndex)
                    Next
                Case 3
                    Dim ipbytes() As Byte
                    For i = StartIndex To StopIndex
                        TmpArr(i) = New SortStruct
                        TmpArr(i).id = i
                        ipbytes = BitConverter.GetBytes(FlowDATA2(i).IP)
                        ' The first byte BitConverter returns becomes the most significant, e.g.
                        ' bytes 10, 0, 0, 1 give 10*16777216 + 1 = 167772161.
                        TmpArr(i).val_int3 = CLng(ipbytes(0)) * 16777216 + CLng(ipbytes(1)) * 65536 + ipbytes(2) * 256 + CLng(ipbytes(3))
                    Next
                Case 4
                    For i = StartIndex To StopIndex
                        TmpArr(i) = New SortStruct
                        TmpArr(i).id = i
                        ' Values above 128 lose 128, e.g. 134 becomes 6, while 128 itself is kept.
                        TmpArr(i).val_int3 = If(FlowDATA2(i).ProtoAndDirection <= 128, FlowDATA2(i).ProtoAndDirection, FlowDATA2(i).ProtoAndDirection - 128)
                    Next
                Case 5
                    For i = StartIndex To StopIndex
                        TmpArr(i) = New SortStruct
                        TmpArr(i).id = i
                        TmpArr(i).val_int3 = FlowDATA2(i).TrafSize
                    Next
                Case 6
                    For i = StartIndex To StopIndex
                        TmpArr(i) = New SortStruct
                        TmpArr(i).id = i
                        TmpArr(i).val_str = FlowDATA2(i).Host
                    Next

            End Select
        Catch ex As Exception
            ' The loop stops at the failing index, so later entries in the range keep whatever
            ' TmpArr held before.
            ErrorToLog(ex, "", False, False)
        End Try
        ' Set outside the Try so completion is signalled even after a logged error.
        Me.Finished = True
    End Sub
End Class
