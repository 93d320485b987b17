Imports System.ComponentModel.Design
Imports System.Net.Security
Imports MellaRio.Core
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json
Partial Module Core
    Friend Property Strings As List(Of String)
#Region "CorrectPayment"
    Friend Sub CorrectPayment(ByVal ID As String, ByVal USR As User, ByVal InputValues As Object(), ByVal ReCalcBallance As Boolean, Optional ByVal Tag As String = "moneys", Optional ByVal Quite As Boolean = False, Optional ByVal NeedSetOP As Boolean = False)
        Try
            ' Sixteen decimal digits always fit in Int64, whose maximum has nineteen.
            Dim OperID As Int64 = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' Fields are joined by cComandDelimiter in a fixed order, and InputValues must hold at
            ' least nine items because indices 0, 8 and 5 are read.
            SVC_Connector.CMD_Stack.Add("CORRECT_PAYMENT" & cComandDelimiter & OperID & cComandDelimiter & ID & cComandDelimiter & USR.Autorize.ShortGUID & cComandDelimiter & InputValues(0) & cComandDelimiter & Int(ReCalcBallance) & cComandDelimiter & InputValues(8) & cComandDelimiter & DateToBinary(InputValues(5)) & cComandDelimiter & Int(NeedSetOP) & cLineEndDelimiter)
            ' The waiter is keyed by OperID, so the same value must go into the command and the
            ' wait.
            GetWaiter(OperID, True, True, 40, False)
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    Friend Sub InsertPayment(ByVal SQLobj As SQL, ByVal SQLobj2 As SQL, ByVal Usrs As String, ByVal ReCalcBallance As Boolean, ByVal NewDate As Date, ByVal _PrevDate As Date, ByVal OrigSumm As Single, ByVal NewSumm As Single, ByVal Comment As String)
        Try
            If IsNothing(SVC_Connector) Then Exit Sub
            Dim OperID As Int64 = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' Dates go as UNIX time here and as binary in CorrectPayment; Comment and Usrs must
            ' not contain either delimiter, or the command splits wrongly.
            SVC_Connector.CMD_Stack.Add("INSERT_PAYMENT" & cComandDelimiter & OperID & cComandDelimiter & Usrs & cComandDelimiter & ReCalcBallance & cComandDelimiter & DateToUNIXtime(NewDate) & cComandDelimiter & DateToUNIXtime(_PrevDate) & cComandDelimiter & OrigSumm & cComandDelimiter & NewSumm & cComandDelimiter & Comment & cLineEndDelimiter)
            GetWaiter(OperID, True, True, 40, False)
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, True)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' True if any variant occurs inside SearchText. Upper-casing writes back into the caller's
    ''' list.
    ''' </summary>
    Friend Function CheckFilter(ByVal Variants As List(Of String), ByVal SearchText As String, Optional ByVal UpperCase As Boolean = False) As Boolean
        Try
            If UpperCase Then
                For i As Integer = 0 To Variants.Count - 1
                    Variants(i) = Variants(i).ToUpper
                Next
                SearchText = SearchText.ToUpper
            End If
            For Each var As String In Variants
                If SearchText.Contains(var) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
            ' An error counts as a match.
            Return True
        End Try
    End Function
    ''' <summary>
    ''' With MultiSearchFilter, splits on ';' except where IsBlindZone reports one, drops quotes and
    ''' empty pieces. For example, "a; b;;c" gives a, b and c and sets MultiSearchFinded. Otherwise
    ''' MultiSearchFinded keeps the caller's value.
    ''' </summary>
    Friend Function GetFilterVarianArray(ByVal FilterUsers As String, ByRef MultiSearchFinded As Boolean) As String()
        Try
            Dim tRet As New List(Of String)
            If Not MyParams.MultiSearchFilter Then
                AddQueryTofilter(tRet, FilterUsers.Trim)
            Else
                Dim BZs As List(Of BlindZone) = FillBlindZones(FilterUsers)
                Dim _Filters As New List(Of String)
                Dim StartI As Integer = 0
                For ir As Integer = 0 To FilterUsers.Length - 1
                    If FilterUsers(ir) = ";"c Then
                        If Not IsBlindZone(BZs, ir, True) Then
                            Dim tSpl = Mid(FilterUsers, StartI + 1, ir - StartI).Trim.Replace("""", "")
                            If tSpl.Length > 0 Or FilterUsers.Length = 0 Then
                                _Filters.Add(tSpl)
                            End If
                            StartI = ir + 1
                        End If
                    End If
                Next
                Dim FncS = Mid(FilterUsers, StartI + 1).Trim.Replace("""", "")
                If FncS.Length > 0 Or FilterUsers.Length = 0 Then
                    _Filters.Add(FncS)
                End If
                For Each res As String In _Filters
                    AddQueryTofilter(tRet, res)
                Next
                MultiSearchFinded = _Filters.Count > 1
            End If
            ' The raw input is always among the results.
            If tRet.IndexOf(FilterUsers) < 0 Then
                tRet.Add(FilterUsers)
            End If
            Return tRet.ToArray
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
            Return {}
        End Try
    End Function
    ''' <summary>
    ''' Adds the trimmed text, its forward and reverse ReplacerArray forms, and both with Ё folded
    ''' to Е, skipping duplicates.
    ''' </summary>
    Friend Sub AddQueryTofilter(ByVal Ret As List(Of String), ByVal FilterRes As String)
        Try
            FilterRes = FilterRes.Trim
            If Ret.IndexOf(FilterRes) < 0 Then
                Ret.Add(FilterRes)
            End If
            Dim ETemp As String = FilterRes
            Dim ETemp2 As String = FilterRes
            ' Pairs are applied one after another, so each replacement sees the output of the
            ' earlier ones.
            For i As Integer = 0 To ReplacerArray.Length - 1
                ETemp = ETemp.Replace(ReplacerArray(i)(0), ReplacerArray(i)(1))
            Next
            ETemp = ETemp.Replace("Ё", "Е")
            For i As Integer = 0 To ReplacerArray.Length - 1
                ETemp2 = ETemp2.Replace(ReplacerArray(i)(1), ReplacerArray(i)(0))
            Next
            ETemp2 = ETemp2.Replace("Ё", "Е")
            If Ret.IndexOf(ETemp) < 0 Then
                Ret.Add(ETemp)
            End If
            If ETemp2 <> ETemp Then
                If Ret.IndexOf(ETemp2) < 0 Then
                    Ret.Add(ETemp2)
                End If
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Public Sub ListFilter()
        Try
restartDLG:
            Try
                If NeedRefillList Then
                    NeedRefillList = True
                End If
            Catch ex As Exception
                Call ErrorToLog(ex, "", False, False)
            End Try
            Threading.Thread.Sleep(1)
            GoTo restartDLG
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Whether the logged-in cashier (MyCashier) holds the permission; False while no cashier
    ''' is logged in.
    ''' </summary>
    Friend Function CheckPermission(Permission As CashierPermission) As Boolean
        If IsNothing(MyCashier) Then Return False
        Return MyCashier.CheckPermission(Permission)
    End Function

    Friend Property MyCashier As Settings.CashierInfo
        Get
            Return _MyCashier
        End Get
        Set(value As Settings.CashierInfo)
            Try
                ' The command stack is loaded only on the first assignment (by the login form; a
                ' console connected without it has none to load).
                If IsNothing(_MyCashier) AndAlso Not IsNothing(MainLoginForm) Then
                    MainLoginForm.LoadCommandStack(value)
                End If
                _MyCashier = value
                ' The permission flags are refreshed on every non-empty assignment, and MyGUID
                ' (which the cashier's lists are looked up by) follows the cashier.
                If Not IsNothing(MyCashier) Then
                    MyGUID = MyCashier.GUID
                    ShowPersonalInfo = CheckPermission(CashierPermission.ShowPersonalInfo)
                    ShowMoneyStat = CheckPermission(CashierPermission.ShowMoneyStat)
                End If
            Catch ex As Exception
                Call ErrorToLog(ex, "", False, False)
            End Try
        End Set
    End Property
End Module
