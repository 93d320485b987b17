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
                Dim First As Boolean = IsNothing(_MyCashier)
                _MyCashier = value
                ' MyGUID (which the cashier's lists are looked up by) follows the cashier, 0 after a
                ' logout, so the next logon's cashier is found by his login. The permission flags
                ' are refreshed on every non-empty assignment.
                MyGUID = If(IsNothing(value), 0L, value.GUID)
                If Not IsNothing(MyCashier) Then
                    ShowPersonalInfo = CheckPermission(CashierPermission.ShowPersonalInfo)
                    ShowMoneyStat = CheckPermission(CashierPermission.ShowMoneyStat)
                End If
                ' The command stack is loaded only on the first assignment (by the login form; a
                ' console connected without it has none to load), once the cashier is set: the
                ' main window it opens lists the clients this cashier may see.
                If First AndAlso Not IsNothing(MainLoginForm) Then
                    MainLoginForm.LoadCommandStack(value)
                End If
            Catch ex As Exception
                Call ErrorToLog(ex, "", False, False)
            End Try
        End Set
    End Property
End Module
