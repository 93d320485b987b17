' The tickets window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class UsrMessages
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds TicketsLayoutList, the list of TicketsList indexes that MsgsList shows. It filters
    ''' by user, by FilterState and by the search text, then sorts by column ColSort in direction
    ''' DirectionSort. The list is cleared first and refilled from scratch, so repeated calls never
    ''' pile up entries.
    ''' </summary>
    Public Sub AcceptFilter()
        ' Errors don't stop the method. The Like probes below depend on this: they read
        ' Err.Description rather than catching an exception.
        On Error Resume Next
        MsgsList.BeginUpdate()
        TicketsLayoutList.Clear()

        ' The box's text counts only while it is drawn in black; any other color is read as an
        ' empty search. Upper-casing lets it match the cached upper-case ticket fields and the
        ' *_UP user fields.
        Dim Search As String = If(SearchBox.ForeColor = Color.Black, SearchBox.Text, "").ToUpper
        Dim Ruserach As String = Search
        Dim Eserach As String = Search
        Dim tmp As Boolean

        Dim WasError1 As Boolean
        Dim WasError2 As Boolean
        Dim UseContains As Boolean

        If Search.Length > 0 Then
            ' Cleared so that only an error raised by the probe on the next line sets WasError1.
            Err.Description = ""
            ' Probes whether the typed text, used as a Like pattern, raises an error, such as an
            ' unmatched bracket. If it does, the first search pass uses Contains instead of Like.
            tmp = "a" Like "*" & Ruserach & "*"
            WasError1 = Err.Description.Length > 0

            ' Each pair maps its first character to its second. Ruserach gets the forward mapping
            ' and Eserach the reverse, so text typed with either keyboard layout can still match.
            Dim engArr() As String = {"QЙ", "WЦ", "EУ", "RК", "TЕ", _
                "YН", "UГ", "IШ", "OЩ", "PЗ", _
                "[Х", "]Ъ", "AФ", "SЫ", "DВ", _
                "FА", "GП", "HР", "JО", "KЛ", _
                "LД", ";Ж", "'Э", "ZЯ", "XЧ", _
                "CС", "VМ", "BИ", "NТ", "MЬ", _
                ",Б", ".Ю", "/."}

            ' Forward order matters for the last pair. "." becomes "Ю" first and "/" becomes "."
            ' afterwards, so a typed "/" ends as "." and is not turned on into "Ю".
            For i As Integer = 0 To engArr.Length - 1
                Ruserach = Ruserach.Replace(engArr(i)(0), engArr(i)(1))
            Next

            ' Walking backwards undoes such chains the other way. "." becomes "/" before "Ю"
            ' becomes ".", so "Ю" ends as "." and the original "." ends as "/".
            For i As Integer = engArr.Length - 1 To 0 Step -1
                Eserach = Eserach.Replace(engArr(i)(1), engArr(i)(0))
            Next
        End If

        Err.Description = ""

        ' This probe runs outside the If; with no search text the pattern is just "**", which
        ' never errors. Eserach can gain "[" or "]" from the mapping, which is why it needs a
        ' probe of its own.
        tmp = "a" Like "*" & Eserach & "*"
        WasError2 = Err.Description.Length > 0

        If Not IsNothing(TicketsList) Then

            ' With no search text, only the user filter and FilterState apply. FilterState 0 keeps
            ' every ticket, 1 keeps those whose field 4 is 1, and 2 keeps those whose field 4 is
            ' 0.
            If Search.Length = 0 Then
                If Not AllClients Then
                    For i As Integer = 0 To TicketsList.Count - 1
                        ' A ticket passes when its field 1 is found in UsersFilter; AllClients
                        ' skips this test.
                        If UsersFilter.IndexOf(TicketsList(i)(1)) >= 0 Then
                            Select Case FilterState
                                Case 0
                                    TicketsLayoutList.Add(i)
                                Case 1
                                    If TicketsList(i)(4) = 1 Then TicketsLayoutList.Add(i)
                                Case 2
                                    If TicketsList(i)(4) = 0 Then TicketsLayoutList.Add(i)
                            End Select
                        End If
                    Next
                Else
                    For i As Integer = 0 To TicketsList.Count - 1
                        Select Case FilterState
                            Case 0
                                TicketsLayoutList.Add(i)
                            Case 1
                                If TicketsList(i)(4) = 1 Then TicketsLayoutList.Add(i)
                            Case 2
                                If TicketsList(i)(4) = 0 Then TicketsLayoutList.Add(i)
                        End Select
                    Next
                End If
            Else
                Dim sarr() As Byte = {16, 17, 18, 19}
                ' Fields 16 to 19 cache upper-case copies of fields 3, 6, 11 and 13, filled only
                ' while FirstFilter is True. Later edits to those fields aren't seen by the search
                ' until FirstFilter is set True again.
                If FirstFilter Then
                    FirstFilter = False
                    For j As Integer = 0 To TicketsList.Count - 1
                        TicketsList(j)(16) = TicketsList(j)(3).ToString.ToUpper
                        TicketsList(j)(17) = TicketsList(j)(6).ToString.ToUpper
                        TicketsList(j)(18) = TicketsList(j)(11).ToString.ToUpper
                        TicketsList(j)(19) = TicketsList(j)(13).ToString.ToUpper
                    Next
                End If


                For i As Integer = 0 To TicketsList.Count - 1
                    If Not AllClients Then
                        Select Case UsersFilter.IndexOf(TicketsList(i)(1))
                            Case Is < 0
                                Continue For
                        End Select
                    End If

                    Dim preSearch As Integer = 0
                    If TypeOf TicketsList(i)(15) Is String Then
                        TicketsList(i)(15) = FindUSRindexFromShortGUID3I(TicketsList(i)(1), 0)
                    End If

                    ' Reset for each ticket, because the second pass overwrites UseContains with
                    ' WasError2.
                    UseContains = WasError1
                    ' Each ticket gets two passes: pass 0 tries Ruserach and pass 1 tries Eserach.
                    ' Each pass checks the cached fields, then the ticket number, then the linked
                    ' user's fields, and the first hit jumps to GoSearch.
                    While True
                        If preSearch = 0 Then
                            Search = Ruserach
                        Else
                            Search = Eserach
                        End If

                        If UseContains Then
                            For Each fld As Byte In sarr
                                If TicketsList(i)(fld).ToString.Contains(Search) Then GoTo GoSearch
                            Next
                        Else
                            For Each fld As Byte In sarr
                                If TicketsList(i)(fld) Like "*" & Search & "*" Then
                                    GoTo GoSearch
                                End If
                            Next
                        End If

                        ' A numeric search also matches a ticket whose field 0 equals it.
                        If IsNumeric(Search) Then
                            If TicketsList(i)(0) = Search Then
                                GoTo GoSearch
                            End If
                        End If

                        GoTo NoSearch

GoSearch:
                        ' A search hit is still subject to FilterState. Continue For moves on to
                        ' the next ticket either way, so a ticket is added at most once.
                        Select Case FilterState
                            Case 0
                                TicketsLayoutList.Add(i)
                            Case 1
                                If TicketsList(i)(4) = 1 Then TicketsLayoutList.Add(i)
                            Case 2
                                If TicketsList(i)(4) = 0 Then TicketsLayoutList.Add(i)
                        End Select
                        Continue For

NoSearch:

                        If CInt(TicketsList(i)(15)) > -1 Then
                            If UseContains Then
                                If UsersArray(TicketsList(i)(15)).Autorize.ClientUP.Contains(Search) Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).Autorize.LoginUP.Contains(Search) Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.Contract.Contains(Search) Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.Address_UP.Contains(Search) Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.Address2_UP.Contains(Search) Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.FIO_UP.Contains(Search) Then
                                    GoTo GoSearch
                                End If
                            Else
                                If UsersArray(TicketsList(i)(15)).Autorize.ClientUP Like "*" & Search & "*" Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).Autorize.LoginUP Like "*" & Search & "*" Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.Contract Like "*" & Search & "*" Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.Address_UP Like "*" & Search & "*" Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.Address2_UP Like "*" & Search & "*" Then
                                    GoTo GoSearch
                                ElseIf UsersArray(TicketsList(i)(15)).PersonalInfo.FIO_UP Like "*" & Search & "*" Then
                                    GoTo GoSearch
                                End If
                            End If
                        End If

                        ' After pass 0, the method switches to Eserach's probe result; after pass
                        ' 1, the ticket is dropped.
                        If preSearch < 1 Then
                            preSearch += 1
                            UseContains = WasError2
                        Else
                            Exit While
                        End If
                    End While
                Next
            End If


            ' With no matching tickets this declares q(-1), an empty array, and the loops below do
            ' nothing.
            Dim q(TicketsLayoutList.Count - 1) As SortArr
            Dim typ As String = ""
            Dim cnt As Byte = 0

            ' The column's Tag picks the ticket value to sort on (cnt) and how to compare it
            ' (typ). An unknown Tag leaves typ empty, so the field-0 values are filled in but no
            ' sort runs and the filter order is kept.
            Select Case MsgsList.Columns(ColSort).Tag
                Case "No"
                    cnt = 0 : typ = "INT"
                Case "Client"
                    cnt = 1 : typ = "STR"
                Case "Data1"
                    cnt = 2 : typ = "DAT"
                Case "Message"
                    cnt = 3 : typ = "STR"
                Case "Comm"
                    cnt = 4 : typ = "STR"
                Case "Status"
                    cnt = 5 : typ = "INT"
                Case "Master"
                    cnt = 6 : typ = "STR"
                Case "Type"
                    cnt = 7 : typ = "STR"
                Case "Creator"
                    cnt = 8 : typ = "STR"
                Case "Adr"
                    cnt = 9 : typ = "STR"
                Case "CTime"
                    cnt = 10 : typ = "DAT"
            End Select

            For a As Integer = 0 To TicketsLayoutList.Count - 1 'Sort -way 1
                q(a) = New SortArr
                q(a).id = TicketsLayoutList(a)
                Select Case cnt
                    Case 0
                        q(a).val_int = TicketsList(TicketsLayoutList(a))(0)

                    Case 1
                        ' The Client column sorts by the linked user's Client name, looked up only
                        ' when field 1 is numeric. Otherwise, or when no user is found, the key is
                        ' "".
                        Dim usr As User = If(IsNumeric(TicketsList(TicketsLayoutList(a))(1)), FindUSRindexFromShortGUID(TicketsList(TicketsLayoutList(a))(1), 0, Nothing), Nothing)
                        q(a).val_str = If(IsNothing(usr), "", usr.Autorize.Client)

                    Case 2
                        ' Dates that can't be parsed become Date.MinValue, so they gather at one
                        ' end of the order.
                        q(a).val_date = If(IsDate(TicketsList(TicketsLayoutList(a))(2)), CDate(TicketsList(TicketsLayoutList(a))(2)), Date.MinValue)

                    Case 3
                        q(a).val_str = TicketsList(TicketsLayoutList(a))(3)

                    Case 4
                        q(a).val_str = TicketsList(TicketsLayoutList(a))(11)
                    Case 5
                        q(a).val_int = TicketsList(TicketsLayoutList(a))(4)
                    Case 6
                        q(a).val_str = TicketsList(TicketsLayoutList(a))(7)
                    Case 7
                        q(a).val_str = TicketsList(TicketsLayoutList(a))(5)
                    Case 8
                        q(a).val_str = TicketsList(TicketsLayoutList(a))(10)
                    Case 9
                        q(a).val_str = TicketsList(TicketsLayoutList(a))(13)

                    Case 10
                        q(a).val_date = TicketsList(TicketsLayoutList(a))(12)
                End Select
            Next

            ' typ picks which of three comparers Array.Sort uses. q carries each ticket's index in
            ' id, so the sorted order can be written back.
            Select Case typ
                Case "STR"
                    Array.Sort(q, AddressOf pj)
                Case "INT"
                    Array.Sort(q, AddressOf pk)
                Case "DAT"
                    Array.Sort(q, AddressOf pl)
            End Select

            ' A descending sort writes q back to front. With 3 rows, q(2) goes to position 0, q(1)
            ' to position 1 and q(0) to position 2.
            If DirectionSort > 0 Then
                For a As Integer = TicketsLayoutList.Count - 1 To 0 Step -1
                    TicketsLayoutList(TicketsLayoutList.Count - a - 1) = q(a).id
                Next
            Else
                For a As Integer = 0 To TicketsLayoutList.Count - 1
                    TicketsLayoutList(a) = q(a).id
                Next
            End If
        End If

        ' MsgsList is sized from the rebuilt list. When TicketsList is Nothing the list was
        ' cleared above, so the size is 0.
        MsgsList.VirtualListSize = TicketsLayoutList.Count
        ' Closes the BeginUpdate at the top; with On Error Resume Next active, a failed statement
        ' above doesn't skip it.
        MsgsList.EndUpdate()
        SetCap()
        Calculate()
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
