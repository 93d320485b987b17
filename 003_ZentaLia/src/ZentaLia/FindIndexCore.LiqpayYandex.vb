Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module FindIndexCore

    Public Function FindLiqpayFromName(LiqpayName As String) As Integer
        Try
            Call ReadLiqpays(Nothing)
            LiqpayName = LiqpayName.ToUpper
            For i = MyParams.Liqpays.Count - 1 To 0 Step -1
                If MyParams.Liqpays.Item(i).Name.ToUpper = LiqpayName Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindYandexFromName(YandexName As String) As Integer
        Try
            Call ReadYandexes(Nothing)
            YandexName = YandexName.ToUpper
            For i = MyParams.Yandexes.Count - 1 To 0 Step -1
                If MyParams.Yandexes.Item(i).Name.ToUpper = YandexName Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindYandexFromGUID(GUID As Long) As Integer
        Try
            Call ReadYandexes(Nothing)
            For i = MyParams.Yandexes.Count - 1 To 0 Step -1
                If MyParams.Yandexes.Item(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

End Module
End Namespace
