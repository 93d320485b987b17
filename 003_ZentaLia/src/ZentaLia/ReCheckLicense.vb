' Checks that the authorized ID is among this machine's drive identifiers. The drives are read
' under fresh settings. If none matches, activation is marked as a problem and the user limit
' drops.
Namespace ZentaLia
Class ReCheckLicense

    Friend Sub Go()
        Dim Params = New Settings()
        With Core_Base.DevEngine
            ' Fresh Settings are in place only while drives are listed, then the shared parameters
            ' are put back.
            .RemoteParams = Params
            Dim HDDS = .GetAllHDDs(False)
            For i = 0 To HDDS.Count - 1
                ' Only the drive IDs are uppercased, so AutorizedID must already be uppercase to
                ' match.
                HDDS(i) = HDDS(i).ToUpper()
            Next
            .RemoteParams = Core_Base.MyParams
            If Array.IndexOf(HDDS.ToArray(), .AutorizedID) < 0 Then
                Core_Base.MyParams.Activation.NoProblem = False
                Core_Base.MyParams.Activation.USR_LIM = 10

                ' USR_LIM was just set to 10, so only the flag decides whether both limits become
                ' 20.
                If Core_Base.IAM_A_LUCKY_BITCH And Core_Base.MyParams.Activation.USR_LIM = 10 Then
                    Core_Base.MyParams.Activation.USR_LIM = 20
                    Core_Base.MyParams.Activation.ETALON_USR_LIM = 20
                End If
            End If
        End With
    End Sub
End Class
End Namespace
