' Filters the Core.FlowStruct records in FlowDATA from StartIndex to StopIndex inclusive and
' appends each one that passes to FlowDATA2, then sets Finished. Only the first enabled test runs,
' in the order IP, port, protocol, size and host. When none of them is on, the allow and deny IP
' lists are checked. Adding to FlowDATA2 under SyncLock lets instances that cover separate ranges
' share one output list, though the order of their records is not fixed.
Namespace ZentaLia
    Class FlowSorter_old

        Public FlowDATA As List(Of Core.FlowStruct)
        Public FlowDATA2 As List(Of Core.FlowStruct)
        Public StartIndex As Int64 = 0, StopIndex As Int64 = 0
        Public Filter As Core.ActivityFilterInfo
        Public MoreLessTriger As Int64
        Public HostIPs As New List(Of Int64)
        Public UseYesFilter, UseNoFilter As Boolean
        Public FiltersIntListYes As New List(Of Int32)
        Public FiltersIntListNo As New List(Of Int32)
        Public FilterListYes As New List(Of String)
        Public FilterListNo As New List(Of String)

        Public Finished As Boolean

        Friend Sub GoSort()

            On Error Resume Next

            For i As Int64 = StartIndex To StopIndex

                If Filter.UseIPFilter Then

                    If Filter.IP <> FlowDATA(i).IP Then Continue For

                ElseIf Filter.UsePortFilter Then

                    ' Port is compared after adding 32768: a stored 0 matches Filter.Port 32768.
                    If Filter.Port <> FlowDATA(i).Port + 32768 Then Continue For

                ElseIf Filter.UseProtocolFilter Then

                    ' Protocol values above 128 drop 128 before comparing, so 145 and 17 both
                    ' match 17.
                    If Filter.Protocol <> If(FlowDATA(i).ProtoAndDirection <= 128, FlowDATA(i).ProtoAndDirection, FlowDATA(i).ProtoAndDirection - 128) Then Continue For

                ElseIf Filter.UseSizeFilter Then

                    ' A MoreLessTriger above zero keeps flows larger than Filter.Size; otherwise
                    ' it keeps flows at or below that size.
                    If MoreLessTriger > 0 Then
                        If Filter.Size >= FlowDATA(i).TrafSize Then Continue For
                    Else
                        If Filter.Size < FlowDATA(i).TrafSize Then Continue For
                    End If

                ElseIf Filter.UseHostFilter Then

                    If HostIPs.IndexOf(FlowDATA(i).IP) = -1 Then Continue For

                Else


                    ' Allow takes precedence over deny. Each list is used only if its string list
                    ' has entries, but the match uses the integer list.
                    If UseYesFilter And FilterListYes.Count > 0 Then

                        If Not Core.CheckIpFromFilter(FiltersIntListYes, FlowDATA(i).IP) Then Continue For

                    ElseIf UseNoFilter And FilterListNo.Count > 0 Then

                        If Core.CheckIpFromFilter(FiltersIntListNo, FlowDATA(i).IP) Then Continue For

                    End If

                End If

                SyncLock FlowDATA2
                    FlowDATA2.Add(FlowDATA(i))
                End SyncLock

            Next

            Finished = True

        End Sub

    End Class
End Namespace
