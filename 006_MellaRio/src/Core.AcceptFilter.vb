' Decides whether one subscriber record passes the operator's current list filter, returning True
' to keep it in the list. AcceptFilter works in stages. It starts with a permission gate tied to
' the cashier's linked objects. Next comes either the detailed condition panel (FilterData) or
' plain archive and master hiding, then hiding rules for archived and reserved users, a direct
' match on an ID list, an address-component search, and finally a text search over many user
' fields. The settings it reads live outside the function: MainFRM check boxes choose OR or AND
' mode and inversion, MyParams chooses which field groups the text search covers, and LastUsers
' and MyCashier supply data for single tests. An exception thrown outside the wildcard pass is
' logged and the user is rejected.
Imports MellaRio.User
Imports MellaRio.FindIndexCore
Imports System.IO
Imports System.Security.Cryptography
Imports MellaRio.ZLibNet
Imports MellaRio.Mailing
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.Windows
Imports Ionic.Zip
Imports System.Net.Sockets
Imports MikroTikService.Tools
Imports System.Collections.Concurrent
Imports MessagingToolkit.QRCode.Codec
Imports MessagingToolkit.QRCode.Codec.Data
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports CoreHtml2Pdf.CHROME
Imports Chrome = CoreHtml2Pdf.CHROME.Chrome

Partial Module Core
    ''' <summary>
    ''' Returns True to keep USR. FilterVariant holds one or more search texts, and AlternateSearch
    ''' holds a flag per text at the same index. A True flag tests plain substrings. A False flag
    ''' wraps the text in asterisks and tests it with Like, unless OnlyAlternativeSearch is already
    ''' True. FromVariant receives the index of the text being tried, so after a True from the text
    ''' search it names the text that matched. FullFilter searches every field group whatever the
    ''' MyParams switches say.
    ''' </summary>
    Friend Function AcceptFilter(ByVal USR As User, ByVal FilterUsers22 As String, ByVal FilterGroups As String, FilterVariant() As String, AlternateSearch() As Boolean, Optional ByVal FilterData As FilterInfo = Nothing, Optional ByVal FullFilter As Boolean = False, Optional ByRef OnlyAlternativeSearch As Boolean = False, Optional ByVal FilterVariant2 As List(Of Long) = Nothing, Optional OnlyGUID As Boolean = False, Optional ByRef FromVariant As Integer = -1, Optional FindInMasters As Boolean = False, Optional IsIP As Boolean = False) As Boolean
        Try
            Const NotSearch = "<Нормальное состояние>"

            '=================== БЛОКИРОВКА ПРАВ ===================================
            Dim LockMode2 As Integer = 0

            ' If the cashier's LinkedObjects holds the user's tariff GUID, the user's group GUID
            ' or the fixed value in the third test, the matching branch is empty. The checks in
            ' the Else are then skipped and the user goes on to the filters.
            If MyCashier.LinkedObjects.IndexOf(USR.Billing.Tarif.GUID) >= 0 Then '===== Тарики запрещены
            ElseIf MyCashier.LinkedObjects.IndexOf(USR.Billing.Group.GUID) >= 0 Then '===== Группы запрещены
            ElseIf MyCashier.LinkedObjects.IndexOf(12211221122112) >= 0 Then '=== Полная блокировака 
            Else

                ' Outside that list, a user can pass only when the cashier has Administration
                ' permission, and only when the user has neither a tariff name nor a group name.
                If CheckPermission(CashierPermission.Administration) Then
                    If Not IsNothing(FilterData) Then
                        ' With a detailed filter, the panel must also list no tariffs and no
                        ' groups. Example: a user with blank tariff and group names, checked
                        ' against a panel that lists one tariff, gives False here.
                        If FilterData.Tarifs.Count = 0 And FilterData.Groups.Count = 0 AndAlso (USR.Billing.Tarif.Name.Length = 0 And USR.Billing.Group.Name.Length = 0) Then
                        Else
                            Return False
                        End If
                    ElseIf USR.Billing.Tarif.Name.Length = 0 And USR.Billing.Group.Name.Length = 0 Then
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If


            ' Each condition enabled in FilterData adds one to CountConds, and a user who meets it
            ' sets Accept and adds one to GoodConds. In OR mode (CondOr) the first condition met
            ' ends the scan. With inversion (NotEq) on, it jumps to label 3 so the match can be
            ' rejected there; otherwise it jumps straight to label 4. In AND mode every enabled
            ' condition is scanned and the two counts are compared at label 3.
            If Not IsNothing(FilterData) Then
                '=================== ДЕТАЛЬНЫЙ ПРИГОДЕН СЛИ  =================
                Dim Accept = False
                Dim CountConds = 0
                Dim GoodConds = 0

                ' Selecting the archive condition also stops label 4 from hiding archived users.
                If FilterData.Archive Then
                    CountConds += 1
                    If USR.Billing.Tarif.Archive Then
                        Accept = True
                        GoodConds += 1
                        ' The same OR-mode jump follows every condition met below. Only the
                        ' Services and Connections blocks check CondOr before they count.
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                If FilterData.LastUsers Then
                    CountConds += 1
                    ' LastUsers is searched with IndexOf, so the user's ShortGUID must be in it as
                    ' an exact value.
                    If LastUsers.IndexOf(USR.Autorize.ShortGUID) > -1 Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If


                If FilterData.WithPersonalCredit Then
                    CountConds += 1
                    ' Both values must be above zero. An algorithm with a credit of 0, or a credit
                    ' with algorithm 0, does not meet the condition.
                    If USR.Billing.PersonalCreditAlgoritm > 0 And USR.Billing.PersonalCredit > 0 Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                If FilterData.WithPersonalFee Then
                    CountConds += 1
                    ' A personal fee counts when the account itself has an algorithm above zero
                    ' or, failing that, when one of its current services does.
                    If USR.Billing.PersonalFeeAlgoritm > 0 Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    Else
                        ' The services are scanned from the last one back, and the scan stops at
                        ' the first service with a personal fee algorithm. GoodConds therefore
                        ' grows by at most one here.
                        For i1 = USR.Billing.CurServices.Count - 1 To 0 Step -1
                            Dim CurService1 As CurServiceInfo = USR.Billing.CurServices(i1)
                            If CurService1.PersonalFeeAlgoritm > 0 Then
                                Accept = True
                                GoodConds += 1
                                If MainFRM.CondOr.Checked Then
                                    If MainFRM.NotEq.Checked Then GoTo 3
                                    GoTo 4
                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If

                If FilterData.WithTurbo Then
                    CountConds += 1
                    If IsTurbo(USR, 0) Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                If FilterData.WithDelauedFee Then
                    CountConds += 1
                    If IsPromisedPay(USR, 0) Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                ' Both the AutoPromisePay flag and a True from IsPromisedPay are needed; the flag
                ' alone does not meet the condition.
                If FilterData.WithDelauedFeeAuto Then
                    CountConds += 1
                    If USR.Billing.AutoPromisePay Then
                        If IsPromisedPay(USR, 0) Then
                            Accept = True
                            GoodConds += 1
                            If MainFRM.CondOr.Checked Then
                                If MainFRM.NotEq.Checked Then GoTo 3
                                GoTo 4
                            End If
                        End If
                    End If
                End If


                If FilterData.WithPersSpeedLimit Then
                    CountConds += 1
                    If USR.Billing.UsePersonalGuarantieedSpeed Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                ' FindInMasters adds this condition even when the panel does not select it. It
                ' then counts in CountConds, so in AND mode a user who is not a master fails.
                If FilterData.Masters Or FindInMasters Then
                    CountConds += 1
                    If USR.Billing.IsMaster Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                If FilterData.Reserved Then
                    CountConds += 1
                    ' The condition holds only when ReservingParentGUID is above 9999; 0 fails.
                    ' Selecting it also stops label 4 from hiding users for whom IsReserving is
                    ' True.
                    If USR.Billing.ReservingParentGUID > 9999 Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                ' Each list condition counts only when its list is not empty. An empty list adds
                ' nothing to CountConds instead of failing every user.
                If FilterData.Tarifs.Count > 0 Then
                    CountConds += 1
                    If FilterData.Tarifs.IndexOf(USR.Billing.Tarif.GUID) > -1 Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                If FilterData.Groups.Count > 0 Then
                    CountConds += 1
                    If FilterData.Groups.IndexOf(USR.Billing.Group.GUID) > -1 Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                If FilterData.GroupsAcc.Count > 0 Then
                    CountConds += 1
                    If FilterData.GroupsAcc.IndexOf(USR.Billing.MoneyAccount) > -1 Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

                ' In AND mode the user must carry every listed service. FindServiceInUser counts
                ' the user's services whose DstGUID is in the list, and the condition is met when
                ' that count reaches the list's size. Example: list {A, B} and user services A, C,
                ' B give 1, then 1, then 2, so the condition holds at B. In OR mode one listed
                ' service is enough.
                If FilterData.Services.Count > 0 Then
                    CountConds += 1
                    Dim FindServiceInUser As Integer = 0
                    If FilterData.Services.Count > 0 Then
                        For Each CurService1 In USR.Billing.CurServices
                            If FilterData.Services.IndexOf(CurService1.DstGUID) > -1 Then
                                If MainFRM.CondOr.Checked Then
                                    '===== Режим ИЛИ ==========
                                    Accept = True
                                    GoodConds += 1
                                    If MainFRM.NotEq.Checked Then GoTo 3
                                    GoTo 4
                                Else
                                    '===== Режим И ==========
                                    '===== Должны быть ВСЕ
                                    FindServiceInUser += 1
                                    If FindServiceInUser >= FilterData.Services.Count Then
                                        Accept = True
                                        GoodConds += 1
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' Connections are counted the same way. Each FilterData entry that LinkedToTik2
                ' reports as linked to the user adds one, and AND mode needs all of them.
                If FilterData.Connections.Count > 0 Then
                    CountConds += 1
                    Dim FindServiceInUser As Integer = 0
                    For Each tik1 In FilterData.Connections
                        If USR.Billing.LinkedToTik2(tik1, False) Then
                            If MainFRM.CondOr.Checked Then
                                '===== Режим ИЛИ ==========
                                Accept = True
                                GoodConds += 1
                                If MainFRM.NotEq.Checked Then GoTo 3
                                GoTo 4
                            Else
                                '===== Режим И ==========
                                '===== Должны быть ВСЕ
                                FindServiceInUser += 1
                                If FindServiceInUser >= FilterData.Connections.Count Then
                                    Accept = True
                                    GoodConds += 1
                                End If
                            End If
                        End If
                    Next
                End If

                If FilterData.Stopped Then
                    CountConds += 1
                    ' A stopped user has StatusON off on a tariff that is not archived, so
                    ' archived users never count as stopped.
                    If USR.Billing.StatusON = False And USR.Billing.Tarif.Archive = False Then
                        Accept = True
                        GoodConds += 1
                        If MainFRM.CondOr.Checked Then
                            If MainFRM.NotEq.Checked Then GoTo 3
                            GoTo 4
                        End If
                    End If
                End If

3:
                ' A filter with no condition (an empty panel) is no filter: it hides no one.
                If CountConds = 0 Then Return AcceptFilter(USR, FilterUsers22, FilterGroups, FilterVariant, AlternateSearch, Nothing, FullFilter, OnlyAlternativeSearch, FilterVariant2, OnlyGUID, FromVariant, FindInMasters, IsIP)
                ' This is reached when no condition matched in OR mode, and always in AND mode.
                ' Without inversion, AND mode returns its result here, so the hiding rules and
                ' text search after label 4 never run for it. With inversion, an unmatched user
                ' goes on to label 4.
                If MainFRM.NotEq.Checked Then
                    '===== Инверсия

                    If Accept = False Then
                        ' Inverted, and no condition matched: the user stays unless archived users
                        ' are hidden. In OR mode the user falls through to label 4. In AND mode
                        ' GoodConds is 0 and CountConds is above 0 here, so the equality test does
                        ' not reject and the user goes on as well.
                        If USR.Billing.Tarif.Archive Then
                            If MyParams.UsersListProperties.ShowArchived = False Then Return False
                        End If
                        If MainFRM.CondOr.Checked Then
                        ElseIf GoodConds = CountConds Then
                            Return False
                        End If
                    ElseIf MainFRM.CondOr.Checked Then
                        Return False
                    ElseIf GoodConds = CountConds Then
                        Return False
                    End If
                ElseIf MainFRM.CondOr.Checked Then
                    '===== ИЛИ
                    Return False
                Else
                    '===== И  
                    Return GoodConds = CountConds
                End If


            Else
                '===== Не детальный поиск
                If USR.Billing.Tarif.Archive Then
                    ' Without a detailed filter, archived users appear only when ShowArchived is
                    ' on, and masters appear only when FindInMasters is set.
                    If MyParams.UsersListProperties.ShowArchived = False Then Return False
                End If

                If USR.Billing.IsMaster And FindInMasters = False Then Return False
            End If

4:
            ' Label 4 is reached by an OR match without inversion and by an inverted result that
            ' kept the user. It is also reached by the plain branch, which skips this block. With
            ' a detailed filter, archived and reserved users are hidden here by the list settings
            ' unless the panel selected that same condition.
            If Not IsNothing(FilterData) Then
                If FilterData.Archive = False Then
                    If USR.Billing.Tarif.Archive Then
                        If MyParams.UsersListProperties.ShowArchived = False Then Return False
                    End If
                End If

                If FilterData.Reserved = False Then
                    If IsReserving(USR, 0) Then
                        If MyParams.UsersListProperties.HideReserved Then Return False
                    End If
                End If
            End If

            ' A user whose ShortGUID or ShortGUID2 is in FilterVariant2 is accepted at once, ahead
            ' of the address and text searches. A missing or empty list skips this test.
            If Not IsNothing(FilterVariant2) Then
                If FilterVariant2.Count > 0 Then
                    If FilterVariant2.IndexOf(USR.Autorize.ShortGUID) > -1 Or FilterVariant2.IndexOf(USR.Autorize.ShortGUID2) > -1 Then
                        Return True
                    End If
                End If
            End If

            ' With OnlyGUID set, the ID list is the whole test: users not found in it are rejected
            ' and no text is searched.
            If OnlyGUID Then Return False

            '====== Поиск по адресу  ==================================
            If Not IsNothing(MainFRM.SearchByToponyms) Then
                ' While SearchByToponyms is set, the function returns inside this block, so the
                ' text entries below are never used. SyncLock only keeps out code that locks the
                ' same array object.
                SyncLock MainFRM.SearchByToponyms
                    '===== Проверяем, что поиск в 
                    Dim k1 As Integer = 0
                    ' The i-th search component must equal the user's i-th address component. The
                    ' first difference gives False, and a match on the last search component gives
                    ' True. Example: search {5, 12} with user {5, 12, 40} gives True at the second
                    ' step, while user {5, 9, 40} gives False there. A user with fewer components
                    ' than the search throws on indexing, and the outer Catch turns that into
                    ' False.
                    For i1 As Integer = 0 To MainFRM.SearchByToponyms.Length - 1
                        If MainFRM.SearchByToponyms(i1) = USR.PersonalInfo.AddressComponents(i1) Then
                            k1 += 1
                            If k1 >= MainFRM.SearchByToponyms.Length Then
                                Return True
                            End If
                        Else
                            Return False
                        End If
                    Next

                    ' The first loop returns whenever the search array has elements, so this loop
                    ' runs only for an empty one. Its first step returns True if that component is
                    ' -1 (k1 = 1 ≥ 0) and False for any other value.
                    For i1 As Integer = k1 To USR.PersonalInfo.AddressComponents.Length - 1
                        If -1 = USR.PersonalInfo.AddressComponents(i1) Then
                            k1 += 1
                            If k1 >= MainFRM.SearchByToponyms.Length Then
                                Return True
                            End If
                        Else
                            Return False
                        End If
                    Next

                    ' Reached only when the user has no address components, where 0 = 0 gives
                    ' True.
                    Return k1 = USR.PersonalInfo.AddressComponents.Length
                End SyncLock
            End If

            ' Each FilterVariant entry is tried in turn, and the first field match returns True.
            ' CountVar is the entry's index into AlternateSearch and is raised once per entry on
            ' either path, which keeps the two arrays in step. An empty FilterVariant gives False.
            Dim CountVar As Integer = 0
            For Each FilterUsers As String In FilterVariant
                FromVariant = CountVar
                ' An empty search text accepts every user who got this far, and FromVariant then
                ' names that empty entry.
                If FilterUsers.Length = 0 Then Return True

                Dim IsWilds As Boolean = False
                ' CurFilterUsers is the text without spaces, commas and dashes. It is used only
                ' against the equally compacted address, so "LENINA 5" and "LENINA,5" both become
                ' "LENINA5".
                Dim CurFilterUsers As String = FilterUsers.Replace(" ", "").Replace(",", "").Replace("-", "")
                ' A True flag takes the substring pass at label 1. A False flag jumps to the
                ' wildcard pass at label 2, which comes back to label 1 if a test there throws.
                If AlternateSearch(CountVar) Then
                    '===== Не нужно добавляет *** ==========
                Else
                    GoTo 2
                End If
1:
                ' Asterisks typed by the operator are dropped so that Contains does not look for
                ' them literally. When OnlyAlternativeSearch is set, the text is kept as it is,
                ' apart from the asterisks added at label 2.
                If OnlyAlternativeSearch = False Or IsWilds Then FilterUsers = FilterUsers.Trim("*")
                ' The compacted copy loses its asterisks only when label 2 added them.
                If IsWilds Then CurFilterUsers = CurFilterUsers.Trim("*")

                ' CountVar is raised before the field tests, so the Continue For at the end of the
                ' pass leaves it on the next entry's index.
                CountVar += 1

                ' String.Contains is ordinal and case-sensitive, and only the user's side has Ё
                ' replaced by Е here. The search text must therefore already use Е and the same
                ' letter case as these fields.
                If MyParams.NameFilter Or FullFilter Then
                    If USR.Autorize.ClientUP.Replace("Ё", "Е").Contains(FilterUsers) Then Return True
                End If

                If MyParams.LoginFilter Or FullFilter Then
                    If USR.Autorize.LoginUP.Replace("Ё", "Е").Contains(FilterUsers) Then
                        Return True
                    End If
                    ' The AdditionalCrendential login of each IP_MAC entry from index 1 on is
                    ' tested; index 0 is skipped.
                    For i = 1 To USR.Autorize.IP_MAC.Count - 1
                        If USR.Autorize.IP_MAC(i).AdditionalCrendential.LoginUP.Replace("Ё", "Е").Contains(FilterUsers) Then Return True
                    Next
                End If

                If MyParams.TarifFilter Or FullFilter Then
                    If USR.Billing.Tarif.NameUP.Replace("Ё", "Е").Contains(FilterUsers) Then Return True
                End If

                If MyParams.GroupFilter Or FullFilter Then
                    If USR.Billing.Group.NameUP.Replace("Ё", "Е").Contains(FilterUsers) Then Return True
                End If

                If MyParams.ContractFilter Or FullFilter Then
                    Dim BufrC = FilterUsers
                    ' A search text that starts with this user's contract prefix is cut after it,
                    ' so only the rest is searched. Example: prefix "AB" and text "AB123" give
                    ' Mid("AB123", 3) = "123".
                    If BufrC.StartsWith(USR.Billing.MyContractPreffix) Then BufrC = Mid(BufrC, USR.Billing.MyContractPreffix.Length + 1)
                    If USR.PersonalInfo._Contract.Replace("Ё", "Е").Contains(BufrC) Then Return True
                End If

                If MyParams.IPFilter Or FullFilter Then
                    For i = 0 To USR.Autorize.IP_MAC.Count - 1
                        ' A substring test on the IP text comes first, then a numeric one. The
                        ' text, stripped of asterisks, goes through ConvertIPtoINT2; a nonzero
                        ' result is looked up in the Int64 list that GetIpList3 builds from the
                        ' entry's IP field.
                        If USR.Autorize.IP_MAC(i).IP.Contains(FilterUsers) Then Return True

                        Dim CurIP As Int64 = ConvertIPtoINT2(FilterUsers.Trim("*"))
                        If Not CurIP = 0 Then
                            Dim Second As List(Of Int64) = GetIpList3(USR.Autorize.IP_MAC(i).IP)
                            If Second.IndexOf(CurIP) > -1 Then
                                Return True
                            End If
                        End If


                    Next
                End If

                If MyParams.MACFilter Or FullFilter Then
                    ' Colons and dashes are dropped from the search text, and colons from the
                    ' stored MAC and CallerID, so "00:1A" and "001A" look the same. The stored MAC
                    ' keeps any dashes it has.
                    Dim tS As String = FilterUsers.Replace(":", "").Replace("-", "")
                    For i = 0 To USR.Autorize.IP_MAC.Count - 1
                        If USR.Autorize.IP_MAC(i).MAC_UP.Replace(":", "").Contains(tS) Then
                            Return True
                        End If
                        If USR.Autorize.IP_MAC(i).CallerID.ToUpper.Replace(":", "").Contains(tS) Then
                            Return True
                        End If
                    Next
                End If

                If MyParams.FIOFilter Or FullFilter Then
                    ' If the full name does not contain the text, the text is split into words.
                    ' Each word must then equal the user's first name, surname or middle name, in
                    ' any order. Example: "IVANOV PETR" passes with surname IVANOV and name PETR,
                    ' while "IVAN PETR" fails, because words are compared whole.
                    If USR.PersonalInfo.FIO_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                        Return True
                    End If
                    Dim bufr As String = FilterUsers.Trim.Replace("  ", " ")
                    Dim FindArr As New List(Of String)
                    FindArr.AddRange(bufr.Split(New Char() {" "c}))
                    Dim SearchArr As New List(Of String)
                    If USR.PersonalInfo.Name.Length > 0 Then SearchArr.Add(USR.PersonalInfo.Name.Trim.Replace("Ё", "Е").ToUpper)
                    If USR.PersonalInfo.Surname.Length > 0 Then SearchArr.Add(USR.PersonalInfo.Surname.Trim.Replace("Ё", "Е").ToUpper)
                    If USR.PersonalInfo.MiddleName.Length > 0 Then SearchArr.Add(USR.PersonalInfo.MiddleName.Trim.Replace("Ё", "Е").ToUpper)
                    If FindArr.Count > 0 And SearchArr.Count > 0 Then
                        Dim fT As Boolean = True
                        ' fT starts True and is And-ed with each word's lookup, so a single
                        ' unknown word rejects the name match.
                        For i1 As Integer = FindArr.Count - 1 To 0 Step -1
                            Dim i As Integer = SearchArr.IndexOf(FindArr(i1))
                            fT = fT And (SearchArr.IndexOf(FindArr(i1)) > -1)
                        Next
                        If fT Then
                            Return True
                        End If
                    End If
                End If


                If MyParams.TelFilter Or FullFilter Then
                    If USR.PersonalInfo.HomeTel.Contains(FilterUsers) Or USR.PersonalInfo.MobileTel.Contains(FilterUsers) Then
                        Return True
                    End If
                End If

                If MyParams.AddressFilter Or FullFilter Then

                    ' Both the address and the search text lose their spaces, commas and dashes
                    ' before the test. Example: "Mira 5, 2" and "Mira 5-2" both become "Mira52".
                    If USR.PersonalInfo.Address_UP.Replace("Ё", "Е").Replace(" ", "").Replace(",", "").Replace("-", "").Contains(CurFilterUsers) Then
                        Return True
                    End If

                    ' The word test runs only for two or more words. The user's address is
                    ' upper-cased and rebuilt with single spaces plus a trailing space. Each
                    ' search word must then appear with a space on both sides, that is, as a whole
                    ' word, anywhere in the address, and the first missing word stops the loop.
                    ' Example: "Mira st, 5" becomes "MIRA ST 5 ", where " ST " and " 5 " are both
                    ' found, so the user passes.
                    Dim SearchingArr As String() = FilterUsers.Replace("Ё", "Е").Replace("-", " ").Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    If SearchingArr.Length > 1 Then
                        Dim s0 As String = Join(USR.PersonalInfo.Address.ToUpper.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries), " ") & " "
                        Dim FindCount = 0
                        For k1 = 0 To SearchingArr.Length - 1
                            If s0.Contains(" " & SearchingArr(k1) & " ") Then
                                FindCount += 1
                            Else
                                Exit For
                            End If
                        Next
                        If FindCount = SearchingArr.Length Then
                            Return True
                        End If
                    End If
                End If

                If MyParams.MailFilter Or FullFilter Then
                    ' Only the WhatsApp field gets the Ё replacement before the test.
                    If USR.PersonalInfo.MailUP.Contains(FilterUsers) Or USR.PersonalInfo.Telegram_UP.Contains(FilterUsers) _
                        Or USR.PersonalInfo.MAX_UP.Contains(FilterUsers) Or USR.PersonalInfo.WhatsApp_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                        Return True
                    End If
                End If

                If MyParams.CommentsFilter Or FullFilter Then
                    If USR.PersonalInfo.CommentsUP.Replace("Ё", "Е").Contains(FilterUsers) _
                                Or USR.PersonalInfo.Comments2UP.Replace("Ё", "Е").Contains(FilterUsers) _
                                Or USR.PersonalInfo.Comments3UP.Replace("Ё", "Е").Contains(FilterUsers) _
                                Or USR.PersonalInfo.Comments4UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                        Return True
                    End If
                    ' The comment search also covers the comment of each IP_MAC entry, index 0
                    ' included, and the two Inform fields. All three are upper-cased before the
                    ' test.
                    For i = 0 To USR.Autorize.IP_MAC.Count - 1
                        If USR.Autorize.IP_MAC(i).Comment.ToUpper.Replace("Ё", "Е").Contains(FilterUsers) Then
                            Return True
                        End If
                    Next
                    If USR.PersonalInfo.Inform.ToUpper.Replace("Ё", "Е").Contains(FilterUsers) Then
                        Return True
                    End If
                    If USR.PersonalInfo.Inform2.ToUpper.Replace("Ё", "Е").Contains(FilterUsers) Then
                        Return True
                    End If
                End If

                If MyParams.LegalFilter Or FullFilter Then
                    ' Texts of one or two characters are not searched in the company and other
                    ' legal fields.
                    If FilterUsers.Length > 2 Then
                        If USR.PersonalInfo.Company_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                            Return True
                        End If
                        If USR.PersonalInfo.Principal_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                            Return True
                        End If
                        If USR.PersonalInfo.LegalAddress_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                            Return True
                        End If
                        If USR.PersonalInfo.MailingAddress_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                            Return True
                        End If
                        If USR.PersonalInfo.BillingAddress_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                            Return True
                        End If
                        If USR.PersonalInfo.ContactPerson_UP.Replace("Ё", "Е").Contains(FilterUsers) Then
                            Return True
                        End If
                        If USR.PersonalInfo.RS.Contains(FilterUsers) Then Return True
                        If USR.PersonalInfo.INN.Contains(FilterUsers) Then Return True
                        If USR.PersonalInfo.LS.Contains(FilterUsers) Then Return True
                    End If
                End If

                If MyParams.CustomFieldsFilter Or FullFilter Then
                    For i = USR.PersonalInfo.Fields.Count - 1 To 0 Step -1
                        Dim OneField As User.PersonalInfo2.FieldsAndValues = USR.PersonalInfo.Fields(i)
                        ' A File or Stock field is searched by its first element when its value is
                        ' an array, and skipped otherwise. Any other field type is searched
                        ' through FieldValue.ToString.
                        If OneField.FieldType = FieldTypeInfo.File Or OneField.FieldType = FieldTypeInfo.Stock Then
                            If IsArray(OneField.FieldValue) Then
                                If OneField.FieldValue(0).ToString.ToUpper.Replace("Ё", "Е").Contains(FilterUsers) Then Return True
                            End If
                        Else
                            If OneField.FieldValue.ToString.ToUpper.Replace("Ё", "Е").Contains(FilterUsers) Then Return True
                        End If
                    Next
                End If
                ' The external service IDs are searched for every text, whatever the MyParams and
                ' FullFilter switches say.
                If USR.Billing.SmotreshkaUserID.ToUpper.Contains(FilterUsers) Then Return True

                If USR.Billing.TrinitY_UserID.ToString.Contains(FilterUsers) Then Return True
                If USR.Billing.TV24hUserID.ToString.Contains(FilterUsers) Then Return True
                If USR.Billing.OmegaTVUserID.ToString.Contains(FilterUsers) Then Return True
                If USR.Billing.MegogoTV_UserID.ToString.Contains(FilterUsers) Then Return True
                If USR.Billing.ProstoTV_UserID.ToString.Contains(FilterUsers) Then Return True
                ' The substring pass for this entry is over; Continue For moves to the next text
                ' without running the wildcard pass.
                Continue For
2:
                ' The search text and its compacted copy get one asterisk at each end, so Like can
                ' match them anywhere in a field. IsWilds is reset for each entry and marks the
                ' wrap so label 1 can undo it. When OnlyAlternativeSearch is already True, the
                ' text is used as typed and matches a whole field only unless it carries its own
                ' wildcards.
                If OnlyAlternativeSearch = False Then
                    If IsWilds = False Then
                        IsWilds = True
                        FilterUsers = "*" & FilterUsers & "*"
                        CurFilterUsers = "*" & CurFilterUsers & "*"
                    End If
                End If

                ' Like treats ?, #, [ ] and ! as pattern characters. An invalid pattern such as an
                ' unclosed [ throws, and the Catch below then falls back to the substring pass.
                Try
                    If MyParams.NameFilter Or FullFilter Then
                        If USR.Autorize.ClientUP.Replace("Ё", "Е") Like FilterUsers Then Return True
                    End If

                    If MyParams.LoginFilter Or FullFilter Then
                        If USR.Autorize.LoginUP.Replace("Ё", "Е") Like FilterUsers Then Return True
                        For i = 1 To USR.Autorize.IP_MAC.Count - 1
                            If USR.Autorize.IP_MAC(i).AdditionalCrendential.LoginUP.Replace("Ё", "Е") Like FilterUsers Then Return True
                        Next
                    End If

                    If MyParams.TarifFilter Or FullFilter Then
                        If USR.Billing.Tarif.NameUP.Replace("Ё", "Е") Like FilterUsers Then Return True
                    End If

                    If MyParams.GroupFilter Or FullFilter Then
                        If USR.Billing.Group.NameUP.Replace("Ё", "Е") Like FilterUsers Then Return True
                    End If

                    If MyParams.ContractFilter Or FullFilter Then
                        ' The contract prefix is not removed in this pass, so "AB123" must occur
                        ' with its prefix in the contract field.
                        If USR.PersonalInfo._Contract.Replace("Ё", "Е") Like FilterUsers Then Return True
                    End If


                    If MyParams.IPFilter Or FullFilter Then
                        For i = 0 To USR.Autorize.IP_MAC.Count - 1
                            If USR.Autorize.IP_MAC(i).IP Like FilterUsers Then Return True
                            ' The numeric IP lookup works as in the substring pass; it trims the
                            ' added asterisks before converting.
                            Dim CurIP As Int64 = ConvertIPtoINT2(FilterUsers.Trim("*"))
                            If Not CurIP = 0 Then
                                Dim Second As List(Of Int64) = GetIpList3(USR.Autorize.IP_MAC(i).IP)
                                If Second.IndexOf(CurIP) > -1 Then
                                    Return True
                                End If
                            End If
                        Next
                    End If

                    If MyParams.MACFilter Or FullFilter Then
                        Dim tS As String = FilterUsers.Replace(":", "").Replace("-", "")
                        For i = 0 To USR.Autorize.IP_MAC.Count - 1
                            ' tS keeps the added asterisks, so the MAC and CallerID tests still
                            ' match anywhere in the value.
                            If USR.Autorize.IP_MAC(i).MAC_UP.Replace(":", "") Like tS Then
                                Return True
                            End If
                            If USR.Autorize.IP_MAC(i).CallerID.ToUpper.Replace(":", "") Like tS Then
                                Return True
                            End If
                        Next
                    End If

                    If MyParams.FIOFilter Or FullFilter Then
                        If USR.PersonalInfo.FIO_UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                    End If

                    If MyParams.TelFilter Or FullFilter Then
                        If USR.PersonalInfo.HomeTel Like FilterUsers Or USR.PersonalInfo.MobileTel Like FilterUsers Then Return True

                    End If

                    If MyParams.AddressFilter Or FullFilter Then
                        Dim s1 = USR.PersonalInfo.Address_UP.Replace("Ё", "Е").Replace(" ", "").Replace(",", "").Replace("-", "")
                        If s1 Like CurFilterUsers Then Return True

                        ' Substring(1, Length - 2) drops one character from each end, which are
                        ' the asterisks added at label 2 when they were added. The words left then
                        ' get the same whole-word test as in the substring pass. A text shorter
                        ' than two characters makes Substring throw, which also lands in the
                        ' Catch.
                        Dim SearchingArr As String() = FilterUsers.Replace("Ё", "Е").Replace("-", " ").Substring(1, FilterUsers.Length - 2).Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                        If SearchingArr.Length > 1 Then
                            s1 = Join(USR.PersonalInfo.Address.ToUpper.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries), " ") & " "
                            Dim FindCount = 0
                            For k1 = 0 To SearchingArr.Length - 1
                                If s1.Contains(" " & SearchingArr(k1) & " ") Then
                                    FindCount += 1
                                Else
                                    Exit For
                                End If
                            Next
                            If FindCount = SearchingArr.Length Then
                                Return True
                            End If
                        End If
                    End If

                    If MyParams.MailFilter Or FullFilter Then
                        If USR.PersonalInfo.MailUP Like FilterUsers Or USR.PersonalInfo.Telegram_UP Like FilterUsers Or USR.PersonalInfo.MAX_UP Like FilterUsers Or USR.PersonalInfo.WhatsApp_UP.Replace("Ё", "Е") Like FilterUsers Then
                            Return True
                        End If
                    End If

                    If MyParams.CommentsFilter Or FullFilter Then
                        If USR.PersonalInfo.CommentsUP.Replace("Ё", "Е") Like FilterUsers Or
                                USR.PersonalInfo.Comments2UP.Replace("Ё", "Е") Like FilterUsers Or
                                USR.PersonalInfo.Comments3UP.Replace("Ё", "Е") Like FilterUsers Or
                                USR.PersonalInfo.Comments4UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                        For i = 0 To USR.Autorize.IP_MAC.Count - 1
                            If USR.Autorize.IP_MAC(i).Comment.ToUpper.Replace("Ё", "Е") Like FilterUsers Then Return True
                        Next
                        If USR.PersonalInfo.Inform.ToUpper.Replace("Ё", "Е") Like FilterUsers Then Return True
                        If USR.PersonalInfo.Inform2.ToUpper.Replace("Ё", "Е") Like FilterUsers Then Return True

                    End If

                    If MyParams.LegalFilter Or FullFilter Then
                        ' This length includes the two added asterisks, so a one-character text,
                        ' wrapped to three characters, passes the check here.
                        If FilterUsers.Length > 2 Then
                            If USR.PersonalInfo.Company_UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                            If USR.PersonalInfo.Principal_UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                            If USR.PersonalInfo.LegalAddress_UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                            If USR.PersonalInfo.MailingAddress_UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                            If USR.PersonalInfo.BillingAddress_UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                            If USR.PersonalInfo.ContactPerson_UP.Replace("Ё", "Е") Like FilterUsers Then Return True
                            If USR.PersonalInfo.RS Like FilterUsers Then Return True
                            If USR.PersonalInfo.INN Like FilterUsers Then Return True
                            If USR.PersonalInfo.LS Like FilterUsers Then Return True
                        End If
                    End If

                    If MyParams.CustomFieldsFilter Or FullFilter Then
                        For i = USR.PersonalInfo.Fields.Count - 1 To 0 Step -1
                            Dim OneField As User.PersonalInfo2.FieldsAndValues = USR.PersonalInfo.Fields(i)
                            If OneField.FieldType = FieldTypeInfo.File Or OneField.FieldType = FieldTypeInfo.Stock Then
                                If IsArray(OneField.FieldValue) Then
                                    If OneField.FieldValue(0).ToString.ToUpper.Replace("Ё", "Е") Like FilterUsers Then Return True
                                End If
                            Else
                                If OneField.FieldValue.ToString.ToUpper.Replace("Ё", "Е") Like FilterUsers Then Return True
                            End If
                        Next
                    End If

                    If USR.Billing.SmotreshkaUserID.ToUpper Like FilterUsers Then Return True

                    If USR.Billing.TrinitY_UserID.ToString Like FilterUsers Then Return True
                    If USR.Billing.TV24hUserID.ToString Like FilterUsers Then Return True
                    If USR.Billing.OmegaTVUserID.ToString Like FilterUsers Then Return True
                    If USR.Billing.MegogoTV_UserID.ToString Like FilterUsers Then Return True
                    If USR.Billing.ProstoTV_UserID.ToString Like FilterUsers Then Return True

                Catch ex As Exception
                    ' A failing Like, or any other exception in this pass, sets
                    ' OnlyAlternativeSearch for the caller and for later entries. The entry is
                    ' then retried with plain substrings at label 1, where CountVar is raised; its
                    ' Continue For skips the increment below.
                    OnlyAlternativeSearch = True
                    GoTo 1
                End Try
                ' Reached when no wildcard test matched; CountVar moves on to the next entry's
                ' AlternateSearch flag.
                CountVar += 1
            Next
        Catch ex As Exception
            ' An exception outside the wildcard pass, from the permission gate, the condition
            ' panel, toponym indexing or the substring pass, is logged, sets OnlyAlternativeSearch
            ' and ends in False.
            OnlyAlternativeSearch = True
            ErrorToLog(ex, "", False, False)
        End Try


        ' Reached when no text entry matched or after a logged exception; False drops the user
        ' from the list.
        Return False

    End Function

End Module
