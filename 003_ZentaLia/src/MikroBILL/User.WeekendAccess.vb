' Decides whether a billing user still gets access. An active status grants it outright. When the
' settings allow weekend access, a stopped user keeps a short grace period on Saturday or Sunday,
' or during the new-year window.
Imports MikroBILL.Core_Base
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Friend Class User
    Implements ICloneable

    Partial Friend Class BillingInfo : Implements ICloneable

#Region "Declarations"

#End Region

#Region "Public Members"


        'определяем, работает ли юзер в выходные дни
        Friend ReadOnly Property CheckAccessInWeekend() As Boolean
            Get
                ' Stays True only if an exception occurs before StatusON is read.
                Dim Res As Boolean = True
                Try
                    Res = StatusON
                    Dim useNewYearWork As Boolean = MyParams.IntegrityCheck And JsonConversionExtensions.IsNewYearTime(True)
                    If MyParams.AllowAccessOnWeekend Or Res Then
                        If Not Res Then
                            Dim DayNo As Integer = Now.DayOfWeek 'суббота и воскресенье
                            Dim DaysStoped As Single = (Now - StopedDate).TotalDays
                            If useNewYearWork Then
                                ' The new-year grace ignores the weekday and applies to any stop
                                ' less than two days old.
                                If DaysStoped < 2 Then
                                    Return True
                                End If
                            End If
                            ' And binds tighter than Or, so each weekday has its own limit. A user
                            ' stopped Friday 20:00 and checked Sunday 10:00 is about 1.58 days
                            ' stopped, within Sunday's 2-day limit.
                            If DayNo = 6 And DaysStoped <= 1 Or DayNo = 0 And DaysStoped <= 2 Then
                                Res = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Errors are logged, and whatever Res holds at that point is returned.
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return Res
            End Get
        End Property

#Region "Group"
#End Region


#Region "Tarif"
#End Region


#End Region

    End Class

End Class
End Namespace
