' Compares the upper-cased disk IDs from DevEngine.GetAllHDDs against DevEngine.AutorizedID. When
' none matches, activation is marked as failed and the user limit is set to 10, or to 20 when
' IAM_A_LUCKY_BITCH is set.
Imports System.Net.Sockets

Namespace ZentaLia
Class ReCheckLicense
    Friend Sub Go()
        ' RemoteParams is replaced by fresh Settings only for the GetAllHDDs call and restored to
        ' MyParams right after.
        DevEngine.RemoteParams = New Settings
        Dim IDs As List(Of String) = DevEngine.GetAllHDDs(False)
        For I = 0 To IDs.Count - 1
            IDs(I) = IDs(I).ToUpper
        Next
        DevEngine.RemoteParams = MyParams
        If Array.IndexOf(IDs.ToArray, DevEngine.AutorizedID) < 0 Then
            MyParams.Activation.NoProblem = False
            MyParams.Activation.USR_LIM = 10
            If IAM_A_LUCKY_BITCH And MyParams.Activation.USR_LIM = 10 Then
                MyParams.Activation.USR_LIM = 20
                MyParams.Activation.ETALON_USR_LIM = 20
            End If
        End If
    End Sub
End Class
End Namespace
