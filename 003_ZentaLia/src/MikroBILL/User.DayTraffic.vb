Namespace ZentaLia
Partial Class User
    ''' <summary>
    ''' Класс хранения лимитов авторизации/доступа
    ''' </summary>
    Partial Friend Class DayLimits
        Implements ICloneable

        Friend BonusDayTrafRx, BonusDayTrafTx As Long

        Friend ReadOnly Property CurDayTrafficOut() As Decimal
            Get
                ' Sums the day's outgoing traffic over every address of the subscriber, e.g. two
                ' addresses with 300 and 200 give 500. With no Parent the result is 0.
                Dim _ret As Decimal = 0

                Try

                    If Not IsNothing(Parent) Then

                        For Each Item As Settings.IP_MAC_Info In Parent.Autorize.IP_MAC
                            _ret += Item.CurDayTrafficOut
                        Next

                    End If

                Catch ex As Exception
                    ' An error partway through the loop is only logged, and the sum of the
                    ' addresses read so far is returned.
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Return _ret

            End Get
        End Property
        ''' <summary>
        ''' Прирост лимита скорости в час при включении доп. скорости
        ''' Ступенчатая
        ''' Rx
        ''' </summary>
        Friend StepRx As Long
        ''' <summary>
        ''' Прирост лимита скорости в час при включении доп. скорости
        ''' Ступенчатая
        ''' Tx
        ''' </summary>
        Friend StepTx As Long
        ''' <summary>
        ''' Приоритет ступенчатой скорости
        ''' </summary>
        Friend StepPriority As Single = 0
        ''' <summary>
        ''' Приоритет лимита скорости в час при включении доп. скорости
        ''' Ступенчатая прерывание
        ''' Rx
        ''' </summary>
        Friend MinStepedRx As Long
        ''' <summary>
        ''' Приоритет лимита скорости в час при включении доп. скорости
        ''' Ступенчатая прерывание
        ''' Tx
        ''' </summary>
        Friend MinStepedTx As Long
        ''' <summary>
        ''' Минимальный приоритет лимита скорости в Час
        ''' Приоритет лимита скорости в час при включении доп. скорости
        ''' Ступенчатая прерывание
        ''' </summary>
        Friend MinStepedPriority As Single = 8
        Private _CurDayStart As Date = Date.MinValue
        Friend Property CurDayStart As Date
            Get
                Return _CurDayStart
            End Get
            Set(value As Date)
                Try

                    ' Until the parameters are initialized, the date is only stored and no
                    ' counters are reset, so loading saved state does not clear the day traffic.
                    If MyParams.Initialized Then

                        Const Diff As Double = 1

                        ' The reset runs only when the new start is at least one whole day away,
                        ' in either direction. Moving from 00:00 to 00:00 the next day (1.0)
                        ' resets, but a shift of 23 hours does not. While the stored start is
                        ' still Date.MinValue, the first real date always resets.
                        If Math.Abs((value - _CurDayStart).TotalDays) >= Diff Then

                            ' The new start is stored before the reset is called.
                            _CurDayStart = value

                            ResetUserTraffic(Parent, ResetTrafficInfo.DayTraffic, InitiatorType.Auto, 0, True)

                        Else

                            _CurDayStart = value

                        End If

                    Else

                        _CurDayStart = value

                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property
        Friend BlockOnZero As Boolean = False
        Friend Parent As User

        ''' <param name="MaxDayTraffic_">Текущий лимит трафика (в дневную часть скорости с инициализацией)</param>
        ''' <param name="StepRx_">Прирост лимита скорости в час при включении доп. скорости
        ''' Ступенчатая
        ''' Rx</param>
        ''' <param name="StepTx_">Прирост лимита скорости в час при включении доп. скорости
        ''' Ступенчатая
        ''' Tx</param>
        ''' <param name="StepPriority_">Приоритет лимита скорости в час при включении доп. скорости
        ''' Ступенчатая
        ''' </param>
        ''' <param name="MinStepedRx_">Приоритет лимита скорости в час при включении доп. скорости
        ''' Ступенчатая прерывание
        ''' Rx</param>
        ''' <param name="MinStepedTx_">Приоритет лимита скорости в час при включении доп. скорости
        ''' Ступенчатая прерывание
        ''' Tx</param>
        ''' <param name="MinStepedPriority_">Минимальный приоритет лимита скорости в час
        ''' Ступенчатая прерывание
        ''' </param>
        Public Sub New(MaxDayTraffic_ As Decimal, Parent_ As User,
              StepRx_ As Long, StepTx_ As Long, StepPriority_ As Single,
              MinStepedRx_ As Long, MinStepedTx_ As Long, MinStepedPriority_ As Single,
              BlockOnZero_ As Boolean,
              BonusDayTrafRx_ As Long, BonusDayTrafTx_ As Long)

            MaxDayTraffic = MaxDayTraffic_
            Parent = Parent_

            StepRx = StepRx_
            StepTx = StepTx_

            StepPriority = StepPriority_

            MinStepedRx = MinStepedRx_
            MinStepedTx = MinStepedTx_

            MinStepedPriority = MinStepedPriority_

            Me.BlockOnZero = BlockOnZero_

            BonusDayTrafRx = BonusDayTrafRx_
            BonusDayTrafTx = BonusDayTrafTx_

        End Sub

        ''' <summary>
        ''' This is a shallow copy, so the clone shares Parent with the original.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    Friend Class TimeBillingInfo
        Implements ICloneable
        ''' <summary>
        ''' Приоритет, завязанный на переключение в оптимальный состав скорости
        ''' </summary>
        Friend PrevOut As Integer
        Public TopRx24h(23) As Single
        Public TopTx24h(23) As Single
        Public TimeBillingData(0 To 23) As String
        Public Priority24h(23) As Single
        Public Comment24h() As String
        Public Useds(23) As Boolean

        ''' <summary>
        ''' The arrays are kept by reference and replace the default 24-hour arrays, so their sizes
        ''' come from the caller.
        ''' </summary>
        Public Sub New(TopRx24h_() As Single, TopTx24h_() As Single, Priority24h_() As Single, Comment24h_() As String, TimeBillingData_() As String,
                       Useds_() As Boolean)
            TopRx24h = TopRx24h_
            TopTx24h = TopTx24h_
            TimeBillingData = TimeBillingData_
            Priority24h = Priority24h_
            Comment24h = Comment24h_
            Useds = Useds_
        End Sub

        ''' <summary>
        ''' This is a shallow copy, so the original and the clone share the same arrays, and a
        ''' change to a cell is seen by both.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

    End Class

End Class
End Namespace
