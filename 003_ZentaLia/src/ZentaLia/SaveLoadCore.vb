Namespace ZentaLia
Partial Class SaveLoadCore

	Friend OldTiksToTarifs As New List(Of String())
    Friend OldTelnetConnections As New List(Of String())


#Region "TABLES"

	' to change
	' old variable - new
	Friend LastSaveCFGTime As Date = Now
	Dim NeedDecrypt As Boolean ' read settings is encrypted or not ?
	Dim Crp As New Crypto

#End Region


#Region "DEPRECATED"

    Friend OldTiksGUIDs As New List(Of String())
    Friend OldMastersGUIDs As New List(Of String())
    Friend OldUsersMaster As New List(Of String)
    Friend TarifsToChangeList As New List(Of String)
	Friend OldGroupGuids As New List(Of String())
    Friend TarifsForReserving As New List(Of Long)
	Friend InfAlpha As Double = 1
	Friend OldDenyToTiks As New List(Of String)
	Friend Global_Conf As String = ""

    Public Sub SaveCFG(Optional ForceUpd As Boolean = False, Optional ExitAfterSave As Boolean = False, Optional RestartAfterSave As Boolean = False, Optional StopServiceAfterExit As Boolean = False, Optional ExtFile As String = "")
        Try
            ' An external file target skips the no-save setting and the exit flag, so export still
            ' works when normal saving is off.
            If ExtFile.Length > 0 Then
                Global_Conf = ExtFile
            Else
                If ExitAfterSave = True Then
                    ExitInitialized = True
                End If
                ' With saving disabled, an exit request ends the process at once with code 9;
                ' nothing is written.
                If ExitAfterSave = True And GLOBAL_NO_SAVE Then Environment.Exit(9)
                If GLOBAL_NO_SAVE Then Exit Sub
            End If

            ' Set before saving, so it records the attempt even if the save throws.
            LastSaveCFGTime = Now

            WaitSaveCFG(ForceUpd, ExitAfterSave, RestartAfterSave, StopServiceAfterExit, ExtFile)

        Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
		End Try
    End Sub

	Public Sub ReadTranslation(FRM As Object)

		Try
			' An unknown language name throws here; the error is logged and the old UI culture
			' stays.
			Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(GetCurrLanguage(""))
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
		End Try

	End Sub

#End Region

End Class
End Namespace
