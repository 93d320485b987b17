' Keeps shared lists of string arrays, strings and numbers for the save/load class, sets the
' current thread's UI culture from the configured language, and passes through the parameter
' string.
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


	Public Sub ReadTranslation(FRM As Object)

		Try
			' The culture name comes from GetCurrLanguage with an empty argument. If the name is
			' not a valid culture, the exception is logged rather than raised, and the previous UI
			' culture stays in place.
			Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(GetCurrLanguage(""))
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
		End Try

	End Sub

#End Region


    Public Function GetParamString() As String
        ' Delegates directly to MyParams.
        Return MyParams.GetParamString
    End Function
End Class
End Namespace
