' DayLimits holds a user's daily traffic limit state, and CurDayTraffic sums the daily traffic of
' every IP/MAC entry of Parent.
Imports VB = Microsoft.VisualBasic
Namespace ZentaLia
Partial Class User

    Partial Friend Class DayLimits
        Implements ICloneable

        Friend PrevOut As Integer


        Friend Property MaxDayTraffic As Decimal

        Friend MinimumLimitRx As Boolean
        Friend MinimumLimitTx As Boolean

        Friend Property TrafLimActive As Boolean

        ''' <summary>
        ''' Returns 0 when Parent is Nothing or when an exception is raised and logged during the
        ''' sum.
        ''' </summary>
        Friend ReadOnly Property CurDayTraffic As Decimal
            Get
                Dim tmp As New Decimal()
                Try
                    If IsNothing(Parent) = False Then
                        For Each ipmac In Parent.Autorize.IP_MAC
                            tmp += ipmac.CurDayTraffic
                        Next
                    End If

                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                Return tmp
            End Get
        End Property

        Friend CurDayMoney As Decimal
        Friend CurDayFeeMoney As Decimal

    End Class

End Class
End Namespace
