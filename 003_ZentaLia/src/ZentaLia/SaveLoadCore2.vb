' Marks Core_Base's null tariff and null group as needing sync, and logs any exception instead of
' passing it to the caller.
Imports ZentaLia.MikroTikObjects

Namespace ZentaLia
Partial Class SaveLoadCore2
    Friend Crp As Crypto = New Crypto
    Private DvD As String = Chr(3)

#Region "Конвертеры"
    Private Sub RefDBoj()
        Try
            ' If setting the first flag throws, the second flag is not set.
            Core_Base.NullTarif.NeedToSync = True
            Core_Base.NullGroup.NeedToSync = True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region


End Class
End Namespace
