Partial Friend Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the speed-limit part of the form into the tariff: limits on/off, burst (time capped
    ''' at 59), time billing on/off, and the month and day traffic limits when their dialogs were
    ''' filled in (Tag set).
    ''' </summary>
    Friend Sub SaveLimits(Tariff As TarifInfo)
        ' A failing conversion from a text box skips only that assignment.
        On Error Resume Next
        Tariff.LimitsOnOFF = LimitsOnOFF.Checked
        Tariff.UseTimeBilling = TimeCheck.Checked
        Tariff.BurstProz = BurstProz.Text
        Tariff.BurstTime = BurstTime.Text
        If Tariff.BurstTime > 59 Then Tariff.BurstTime = 59

        If Not IsNothing(ML) AndAlso Not IsNothing(ML.MonthLimText.Tag) Then
            Tariff.MonthTrafLimits = New User.MonthLimits(ML.MonthLimText.Tag, Nothing, ML.RxText.Tag, ML.TxText.Tag, ML.PriorityText.Tag, ML.MinRx.Tag, ML.MinTx.Tag, ML.MinPriority.Tag, ML.BlockOnZero.Tag, 0, 0)
            Tariff.MonthTrafLimits.ResetTrafficOn1stDayInMonth = ML.ResetTrafficoOn1st.Tag
        End If
        If Not IsNothing(DL) AndAlso Not IsNothing(DL.DayLimText.Tag) Then
            Tariff.DayTrafLimits = New User.DayLimits(DL.DayLimText.Tag, Nothing, DL.RxText.Tag, DL.TxText.Tag, DL.PriorityText.Tag, DL.MinRx.Tag, DL.MinTx.Tag, DL.MinPriority.Tag, DL.BlockOnZero.Tag, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Stores the name (NameLNG_FRM) and description (TarifDescr) boxes under the language being
    ''' edited, or under every language when one text serves all. Nothing is stored while
    ''' CurLanguage is Unknown or before the language texts were loaded into the form.
    ''' </summary>
    Friend Sub SaveLanguage()
        Try
            If CurLanguage = User.BillingInfo.UserWEBlanguageInfo.Unknown Then Exit Sub
            If IsNothing(NameLNG) OrElse IsNothing(TarifDescrLNG) Then Exit Sub
            For lng As Integer = 0 To NameLNG.Length - 1
                If lng = CurLanguage OrElse AllLanguagesOneText.Checked Then
                    NameLNG(lng) = NameLNG_FRM.Text
                    If lng < TarifDescrLNG.Length Then TarifDescrLNG(lng) = TarifDescr.Text
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the texts stored per language into the tariff, keyed by the language names of BaseLNG
    ''' (as the server's tariff list gives them).
    ''' </summary>
    Friend Sub SaveLanguageExt(Tariff As TarifInfo)
        Try
            If IsNothing(NameLNG) OrElse IsNothing(TarifDescrLNG) Then Exit Sub
            Tariff.NameLNG = New Dictionary(Of String, String)
            Tariff.TarifDescrLNG = New Dictionary(Of String, String)
            For lng As Integer = 0 To BaseLNG.Length - 1
                Tariff.NameLNG(BaseLNG(lng)) = If(lng < NameLNG.Length, NameLNG(lng), "")
                Tariff.TarifDescrLNG(BaseLNG(lng)) = If(lng < TarifDescrLNG.Length, TarifDescrLNG(lng), "")
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Class
