Imports Newtonsoft.Json.Linq
Imports System.Security.Principal
Imports MySqlConnector

Namespace ZentaLia
Partial Class User

    Implements ICloneable
    Partial Friend Class BillingInfo
        Implements ICloneable

        ''' <summary>
        ''' Written into actionsubid of each ledger row and reset to 0 after every MoneyAccount set.
        ''' </summary>
        Friend LastMoneyAccountChanger As Int64

        ''' <summary>
        ''' Looked up again on each change; Nothing when no account matches the GUID.
        ''' </summary>
        Friend MoneyAccountObj As Settings.MoneyAccountInfo

        ''' <summary>
        ''' 0 means the subscriber has no shared account.
        ''' </summary>
        Friend _MoneyAccount As Int64

        Friend _Money As Single

        ''' <summary>
        ''' Счёт клиента
        ''' </summary>
        ''' <value>GUID счёта</value>
        ''' <returns>GUID счёта</returns>
        Friend Property MoneyAccount As Int64
            <STAThread>
            Get
                Return _MoneyAccount
            End Get
            <STAThread>
            Set(value As Int64)
                ' Before initialization the value is dropped: no ledger rows, no flags, and
                ' _MoneyAccount stays as it was.
                If MyParams.Initialized Then

                    If Not _MoneyAccount = value Then
                        'Фиксируем то, что было писать в движение, а что на новом счету


                        MoneyAccountObj = FindIndexCore.FindMoneyAccountFromGUID(value)


                        ' Setting 0 leaves the shared account and puts back the balance saved when
                        ' it was joined.
                        If value = 0 Then
                            _Money = Me.MoneyBeforeSetAccount
                        End If

                        If Not IsNothing(MoneyAccountObj) Then

                            If _MoneyAccount = 0 Then
                                ' Saved only when joining from no account, so moving between two
                                ' shared accounts keeps the subscriber's own balance rather than
                                ' the shared one.
                                Me.MoneyBeforeSetAccount = Me.Money
                            End If

                            Dim CurAcc As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(_MoneyAccount)
                            Dim newAcc As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(value)
                            If Not IsNothing(CurAcc) Then

                                Dim _cash_str As String = ""

                                ' ToString follows the current culture, so a decimal comma is
                                ' turned into the dot SQL expects.
                                _cash_str = Math.Round(CurAcc.Money, 2).ToString.Replace(",", ".")
                                Dim S_QUERY As String = ""
                                Dim CommentPay As String = String.Format(Strings(1697), Me.Parent.Autorize.Login, CurAcc.Name)
                                Dim aid2 As Int64 = 1
                                S_QUERY = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`," &
                                                    "`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & CurAcc.GUID & "','" & Core_Base.DateToUNIXtime2(Now) & "'," &
                                                    " '" & _cash_str & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(CommentPay) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Me.Parent.Autorize.ShortGUID) & "'," & aid2 & ",'" & LastMoneyAccountChanger & "',0,'" & _cash_str & "','',0);"
                                ' The same entry is queued twice: first under the account GUID,
                                ' then under the subscriber's ShortGUID, so both histories show
                                ' the move.
                                Core_Base.AddToSQLStack(S_QUERY, True, "-1", Settings.PaymentTypeID.BusinessRU)
                                WaitNewCash(Me.Parent)
                                S_QUERY = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`," &
                                                                                                "`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Me.Parent.Autorize.ShortGUID & "','" & Core_Base.DateToUNIXtime2(Now) & "', '" & _cash_str & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(CommentPay) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Me.Parent.Autorize.ShortGUID) & "'," & aid2 & ",'" & LastMoneyAccountChanger & "',0,'" & _cash_str & "','',0);"

                                Core_Base.AddToSQLStack(S_QUERY, True, "-1", Settings.PaymentTypeID.BusinessRU)

                            End If


                            If Not IsNothing(newAcc) Then

                                Dim _cash_str As String = ""

                                _cash_str = Math.Round(newAcc.Money, 2).ToString.Replace(",", ".")
                                Dim S_QUERY As String = ""
                                Dim CommentPay As String = String.Format(Strings(1696), newAcc.Name)
                                Dim aid2 As Int64 = 1
                                S_QUERY = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`," &
                                                    "`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & newAcc.GUID & "','" & Core_Base.DateToUNIXtime2(Now) & "'," &
                                                    " '" & _cash_str & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(CommentPay) & "','" & Math.Round(newAcc.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Me.Parent.Autorize.ShortGUID) & "'," & aid2 & ",'" & LastMoneyAccountChanger & "',0,'" & _cash_str & "','',0);"
                                Core_Base.AddToSQLStack(S_QUERY, True, "-1", Settings.PaymentTypeID.BusinessRU)
                                WaitNewCash(Me.Parent)
                                S_QUERY = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`," &
                                                                                                "`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Me.Parent.Autorize.ShortGUID & "','" & Core_Base.DateToUNIXtime2(Now) & "', '" & _cash_str & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(CommentPay) & "','" & Math.Round(newAcc.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Me.Parent.Autorize.ShortGUID) & "'," & aid2 & ",'" & LastMoneyAccountChanger & "',0,'" & _cash_str & "','',0);"

                                Core_Base.AddToSQLStack(S_QUERY, True, "-1", Settings.PaymentTypeID.BusinessRU)

                            End If

                        Else

                            Dim CurAcc As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(_MoneyAccount)

                            If Not IsNothing(CurAcc) Then

                                Dim _cash_str As String = ""

                                ' Leaving for no account logs a cash of 0, while actball still
                                ' carries the subscriber's restored own balance.
                                _cash_str = Math.Round(0D, 2).ToString.Replace(",", ".")
                                Dim S_QUERY As String = ""
                                Dim CommentPay As String = String.Format(Strings(1697), Me.Parent.Autorize.Login, CurAcc.Name)
                                Dim aid2 As Int64 = 1
                                S_QUERY = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`," &
                                                    "`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & CurAcc.GUID & "','" & Core_Base.DateToUNIXtime2(Now) & "'," &
                                                    " '" & _cash_str & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(CommentPay) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Me.Parent.Autorize.ShortGUID) & "'," & aid2 & ",'" & LastMoneyAccountChanger & "',0,'" & _cash_str & "','',0);"
                                Core_Base.AddToSQLStack(S_QUERY, True, "-1", Settings.PaymentTypeID.BusinessRU)
                                WaitNewCash(Me.Parent)
                                S_QUERY = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`," &
                                                                                                "`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Me.Parent.Autorize.ShortGUID & "','" & Core_Base.DateToUNIXtime2(Now) & "', '" & _cash_str & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(CommentPay) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Me.Parent.Autorize.ShortGUID) & "'," & aid2 & ",'" & LastMoneyAccountChanger & "',0,'" & _cash_str & "','',0);"

                                Core_Base.AddToSQLStack(S_QUERY, True, "-1", Settings.PaymentTypeID.BusinessRU)

                            End If

                        End If

                        ' The balance resend is flagged only when SVCc exists. Recommendations are
                        ' refreshed on every real change.
                        If Not IsNothing(ServiceBG_Core.SVCc) Then
                            NeedToResend_MoneyAccounts2 = True 'отправляем баланс на сервер
                        End If
                        Me.NeedToUpdateRecomendations = True
                    End If

                    ' Assigned only after the ledger rows, because the CurAcc lookups above read
                    ' the old _MoneyAccount. Moving this earlier would log the new account as the
                    ' one being left.
                    _MoneyAccount = value
                End If
                ' Cleared on every set, even an ignored or unchanged one, so a changer id applies
                ' to one assignment only. Set it just before assigning MoneyAccount.
                LastMoneyAccountChanger = 0
            End Set
        End Property

        Private _AfterBlockMonthPaymentNeeded As Boolean 'Если было обнаружено что после блокировки (которая происходит в начале месяца) до платежа включительно - не достаточно денег для списания за месяц - делаем дефолтную блокировку
        Friend Property AfterBlockMonthPaymentNeeded() As Boolean
            Get
                Return _AfterBlockMonthPaymentNeeded
            End Get
            Set(value As Boolean)
                _AfterBlockMonthPaymentNeeded = value
            End Set
        End Property

        ''' <summary>
        ''' Subscriber's own balance, kept while a shared account is in use and restored to _Money
        ''' when the account is set back to 0.
        ''' </summary>
        Friend Property MoneyBeforeSetAccount As Single

        Friend Parent As User

    End Class

End Class
End Namespace
