Namespace ZentaLia

''' <summary>
''' The licence device engine (Core_Base.DevEngine). It lists this machine's disks (DevInfoCore,
''' or WinCoreClass on Windows) into RemoteParams.Activation and holds the device the licence was
''' issued for (AutorizedID). A licence is only taken from the activation service; until one is,
''' AutorizedID stays empty and every check leaves the install unlicensed (NoProblem False and the
''' client limit of an unlicensed install).
''' </summary>
Friend Class DevInfo_New
    Friend RemoteParams As Settings
    Friend AutorizedID As String = ""
    Friend AutorizedID2 As String = ""
    Friend AutorizedLogin As String = ""
    Friend AutorizedDeviceName As String = ""
    Friend ActivatedOnUSB As Boolean = False
    Friend IntNeedToShoowLicense As Boolean = False
    Friend PrevDisksCount As Integer = 0
    Friend NextAdded As Boolean = False
    Friend GT As Boolean = False
    Friend AcceptNext As Boolean = False
    Friend LicenseChecked As Boolean = False
    Friend ErrorWhenCheck As Boolean = False
    ''' <summary>
    ''' Set when the user asks for a demo licence (ActFRM0).
    ''' </summary>
    Friend GetDemo As Boolean = False

    Private ReadOnly MyDevInfoCore As DevInfoCore

    Public Sub New()
        MyDevInfoCore = New DevInfoCore(Me)
    End Sub

    Private Function Params() As Settings
        If IsNothing(RemoteParams) Then RemoteParams = MyParams
        Return RemoteParams
    End Function

    ''' <summary>
    ''' Lists the disks into RemoteParams.Activation.Dev and .DevLayout.
    ''' </summary>
    Friend Sub EnumDev()
        Try
            Params()
            MyDevInfoCore.EnumDev()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the disks and returns their IDs. With Check the licence is checked against them: the
    ''' hosts-file and ban checks run, and when the licensed device is not among the disks the
    ''' install is unlicensed.
    ''' </summary>
    Friend Function GetAllHDDs(Optional Check As Boolean = True) As List(Of String)
        Dim Res As New List(Of String)
        Try
            Dim P = Params()
            EnumDev()
            Res.AddRange(P.Activation.Dev)
            If Check Then
                ErrorWhenCheck = False
                MyDevInfoCore.MakeTRUE()
                MyDevInfoCore.CheckBan()
                If AutorizedID.Length = 0 OrElse Not Res.Exists(Function(D) D.ToUpper = AutorizedID.ToUpper) Then SetUnlicensed(P)
                LicenseChecked = True
            End If
        Catch ex As Exception
            ErrorWhenCheck = True
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Asks the activation service for a licence for device Index of DevLayout (a demo licence
    ''' when GetDemo is set). No activation service answers this program, so the request is
    ''' refused and the install stays unlicensed.
    ''' </summary>
    Friend Sub Validate2(Index As Integer)
        Try
            ErrorWhenCheck = False
            Dim P = Params()
            If Index < 0 Or Index >= P.Activation.DevLayout.Count Then ErrorWhenCheck = True : Exit Sub
            SetUnlicensed(P)
            LicenseChecked = True
        Catch ex As Exception
            ErrorWhenCheck = True
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A virtual machine that was not accepted as the next device: the install is unlicensed.
    ''' </summary>
    Friend Sub CV()
        Try
            SetUnlicensed(Params())
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The limits of an unlicensed install, as ReCheckLicense sets them.
    ''' </summary>
    Private Sub SetUnlicensed(P As Settings)
        P.Activation.NoProblem = False
        P.Activation.USR_LIM = 10
        If IAM_A_LUCKY_BITCH And P.Activation.USR_LIM = 10 Then
            P.Activation.USR_LIM = 20
            P.Activation.ETALON_USR_LIM = 20
        End If
    End Sub
End Class

End Namespace
