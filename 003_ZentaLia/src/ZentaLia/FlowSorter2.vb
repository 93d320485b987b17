' Builds one sort key per row of FlowDATA2 from StartIndex to StopIndex inclusive. Each key goes
' into a new SortStruct in the same slot of TmpArr, with id set to the row index, so after TmpArr
' is sorted the ids lead back to the rows. ColSort picks the column: 0 to 5 give a number in
' val_int3, and 6 gives the host text in val_str. Any other value leaves the slots untouched.
' TmpArr must already have at least StopIndex + 1 slots; instances given disjoint ranges write
' disjoint slots of one array. Finished is set either way.
Namespace ZentaLia
    Public Class FlowSorter2

        Public Finished As Boolean
        Friend FlowDATA2 As List(Of Core.FlowStruct2)
        Public StartIndex As Int64 = 0, StopIndex As Int64 = 0
        Public ColSort As Byte 'ПО КАКОЙ КОЛОНКЕ СОРТИРУЕМ
        Friend TmpArr() As Core.SortStruct

        Friend Sub GoSort()

            On Error Resume Next

            Dim i As Int32, i2 As Int32, i3 As Int32, ByteVers As Byte(), i4 As Int32, i5 As Int32, i6 As Int32, i7 As Int32


            Select Case ColSort
                Case 0          ' ДАТА
                    For i = StartIndex To StopIndex

                        TmpArr(i) = New Core.SortStruct
                        TmpArr(i).id = i
                        ' ActionDate is used as the key as stored, with no conversion.
                        TmpArr(i).val_int3 = FlowDATA2(i).ActionDate
                    Next
                Case 1          ' PUID
                    For i2 = StartIndex To StopIndex

                        TmpArr(i2) = New Core.SortStruct
                        TmpArr(i2).id = i2
                        TmpArr(i2).val_int3 = FlowDATA2(i2).UsrGuid

                    Next
                Case 2          ' ЛС (УНИКАЛЬНОЕ ЗНАЧЕНИЕ ГУИ+ID)
                    For i3 = StartIndex To StopIndex

                        TmpArr(i3) = New Core.SortStruct
                        TmpArr(i3).id = i3
                        ' UsrGuid fills the high 32 bits and AccIndex the low 32 bits: UsrGuid 12 and AccIndex 3 give 12 * 2^32 + 3.
                        TmpArr(i3).val_int3 = (CLng(FlowDATA2(i3).UsrGuid) << 32) + CLng(FlowDATA2(i3).AccIndex)

                    Next
                Case 3          ' IP

                    For i4 = StartIndex To StopIndex

                        TmpArr(i4) = New Core.SortStruct
                        TmpArr(i4).id = i4

                        ByteVers = BitConverter.GetBytes(FlowDATA2(i4).IP)

                        ' The bytes are recombined with byte 0 as the most significant. Bytes 192,
                        ' 168, 1, 10 give 192*16777216 + 168*65536 + 256 + 10 = 3232235786, so
                        ' keys order by byte 0 first.
                        TmpArr(i4).val_int3 = CLng(ByteVers(0)) * 16777216 + CLng(ByteVers(1)) * 65536 + ByteVers(2) * 256 + ByteVers(3)

                    Next

                Case 4          ' ПРОТОКОЛ с направлением
                    For i5 = StartIndex To StopIndex

                        TmpArr(i5) = New Core.SortStruct
                        TmpArr(i5).id = i5
                        ' Direction is dropped from the key: 134 and 6 both give 6, while 128
                        ' stays 128.
                        TmpArr(i5).val_int3 = If(FlowDATA2(i5).ProtoAndDirection <= 128, FlowDATA2(i5).ProtoAndDirection, FlowDATA2(i5).ProtoAndDirection - 128)

                    Next

                Case 5          ' ТРАФИК
                    For i6 = StartIndex To StopIndex

                        TmpArr(i6) = New Core.SortStruct
                        TmpArr(i6).id = i6
                        TmpArr(i6).val_int3 = FlowDATA2(i6).TrafSize

                    Next

                Case 6          ' ХОСТ
                    For i7 = StartIndex To StopIndex

                        TmpArr(i7) = New Core.SortStruct
                        TmpArr(i7).id = i7
                        ' The host column is the only one keyed on text, so rows sorted by it must
                        ' be compared on val_str.
                        TmpArr(i7).val_str = FlowDATA2(i7).Host

                    Next

            End Select

            Finished = True

        End Sub

    End Class
End Namespace
