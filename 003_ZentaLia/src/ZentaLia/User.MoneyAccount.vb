' Switches a user's billing between its own balance and a linked money account, keyed by a Long
' GUID. Changing MoneyAccount writes paired rows to the `moneys` table through AddToSQLStack: one
' row for the account being left and one for the account being joined, each recorded under both
' the account GUID and the user's ShortGUID. The setter also shares state with the rest of
' BillingInfo. It snapshots or restores the user's own Money, reads LastMoneyAccountChanger, and
' raises resend and recommendation flags.
Namespace ZentaLia
Partial Class User
    Implements ICloneable

    Partial Class BillingInfo
        Implements ICloneable

        ''' <summary>
        ''' Holds the user's own balance from just before the first link to an account, so that it
        ''' can be put back into _Money when the account is later set to 0.
        ''' </summary>
        Friend Property MoneyBeforeSetAccount As Single

        ''' <summary>
        ''' The getter only returns the stored id; every side effect happens in the setter.
        ''' </summary>
        Friend Property MoneyAccount As Long
            Get
                Return _MoneyAccount
            End Get
            Set(ByVal value As Long)
                ' Before MyParams.Initialized is set, the setter stores nothing and logs nothing,
                ' but it still resets LastMoneyAccountChanger at its end.
                If MyParams.Initialized Then
                    ' Assigning the current id again skips all logging and flagging, so repeated
                    ' sets of the same account do not write duplicate rows.
                    If _MoneyAccount <> value Then
                        MoneyAccountObj = FindIndexCore.FindMoneyAccountFromGUID(value)
                        ' Unlinking (value 0) puts the saved personal balance back before any rows
                        ' are written.
                        If value = 0 Then
                            _Money = MoneyBeforeSetAccount
                        End If
                        ' The Else branch runs when the lookup for the new id finds nothing, which
                        ' includes unlinking. In that case only the old account gets rows, each
                        ' with cash 0.
                        If Not IsNothing(MoneyAccountObj) Then
                            ' The snapshot is taken only when leaving "no account". Moving from
                            ' account A to account B keeps the first snapshot rather than
                            ' overwriting it.
                            If _MoneyAccount = 0 Then
                                MoneyBeforeSetAccount = Me.Money
                            End If
                            ' ListOnS is the account being left and ListOnP is the account being
                            ' joined. ListOnP repeats the lookup already stored in
                            ' MoneyAccountObj.
                            Dim ListOnS = FindIndexCore.FindMoneyAccountFromGUID(_MoneyAccount)
                            Dim ListOnP = FindIndexCore.FindMoneyAccountFromGUID(value)
                            If Not IsNothing(ListOnS) Then
                                Dim tmoney As String = ""
                                ' Replacing "," with "." gives a dot decimal separator whatever
                                ' the current culture, so 12,5 becomes "12.5" in the SQL text.
                                tmoney = Math.Round(ListOnS.Money, 2).ToString.Replace(",", ".")

                                Dim tmpt As String = ""
                                Dim tmsg = String.Format(Strings(1697), Parent.Autorize.Login, ListOnS.Name)
                                Dim tuserip As Long = 1
                                Dim tid As Long = LastMoneyAccountChanger
                                ' This row is filed under the old account's GUID. `actball`
                                ' carries the saved personal balance, converted with CDec so that
                                ' AwayFromZero rounding applies. `cash` uses Math.Round's default
                                ' midpoint-to-even rule, so an exact 0.125 gives "0.12" in `cash`
                                ' and "0.13" in `actball`. `actionid` is always 1 and
                                ' `actionsubid` is LastMoneyAccountChanger.
                                tmpt = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & ListOnS.GUID & "','" & DateToUNIXtime2(Now) & "', '" & tmoney & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(tmsg) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "'," & tuserip & ",'" & tid & "',0,'" & tmoney & "','',0);"
                                AddToSQLStack(tmpt, True, "-1", Settings.PaymentTypeID.BusinessRU)

                                ' WaitNewCash(Parent) runs between the two queued inserts, so the
                                ' user-side row is queued only after it returns.
                                WaitNewCash(Parent)

                                ' This is the same row filed under the user's ShortGUID, so the
                                ' change appears in both histories.
                                tmpt = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Parent.Autorize.ShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & tmoney & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(tmsg) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "'," & tuserip & ",'" & tid & "',0,'" & tmoney & "','',0);"
                                AddToSQLStack(tmpt, True, "-1", Settings.PaymentTypeID.BusinessRU)
                            End If

                            If Not IsNothing(ListOnP) Then
                                Dim tmoney As String = ""
                                tmoney = Math.Round(ListOnP.Money, 2).ToString.Replace(",", ".")

                                Dim tmpt As String = ""
                                ' The join message takes only the new account's name, while the
                                ' leave message also takes the user's login.
                                Dim tmsg = String.Format(Strings(1696), ListOnP.Name)
                                Dim tuserip As Long = 1
                                Dim tid As Long = LastMoneyAccountChanger
                                ' For the joined account, `actball` is that account's own balance
                                ' rather than the saved personal balance.
                                tmpt = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & ListOnP.GUID & "','" & DateToUNIXtime2(Now) & "', '" & tmoney & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(tmsg) & "','" & Math.Round(ListOnP.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "'," & tuserip & ",'" & tid & "',0,'" & tmoney & "','',0);"
                                AddToSQLStack(tmpt, True, "-1", Settings.PaymentTypeID.BusinessRU)

                                WaitNewCash(Parent)

                                tmpt = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Parent.Autorize.ShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & tmoney & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(tmsg) & "','" & Math.Round(ListOnP.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "'," & tuserip & ",'" & tid & "',0,'" & tmoney & "','',0);"
                                AddToSQLStack(tmpt, True, "-1", Settings.PaymentTypeID.BusinessRU)
                            End If
                        Else
                            ' The account being left is looked up again here because ListOnS from
                            ' the other branch is out of scope.
                            Dim ListOnS = FindIndexCore.FindMoneyAccountFromGUID(_MoneyAccount)
                            If Not IsNothing(ListOnS) Then
                                Dim tmoney As String = ""
                                ' Rounding zero produces "0" for both `cash` and `basevalue`.
                                tmoney = Math.Round(0D, 2).ToString.Replace(",", ".")

                                Dim tmpt As String = ""
                                Dim tmsg = String.Format(Strings(1697), Parent.Autorize.Login, ListOnS.Name)
                                Dim tuserip As Long = 1
                                Dim tid As Long = LastMoneyAccountChanger
                                tmpt = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & ListOnS.GUID & "','" & DateToUNIXtime2(Now) & "', '" & tmoney & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(tmsg) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "'," & tuserip & ",'" & tid & "',0,'" & tmoney & "','',0);"
                                AddToSQLStack(tmpt, True, "-1", Settings.PaymentTypeID.BusinessRU)

                                WaitNewCash(Parent)

                                tmpt = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Parent.Autorize.ShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & tmoney & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(tmsg) & "','" & Math.Round(CDec(MoneyBeforeSetAccount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "'," & tuserip & ",'" & tid & "',0,'" & tmoney & "','',0);"
                                AddToSQLStack(tmpt, True, "-1", Settings.PaymentTypeID.BusinessRU)
                            End If
                        End If
                        ' The resend flag is raised only when SVCc is present, but
                        ' NeedToUpdateRecomendations is raised on every real change.
                        If Not IsNothing(SVCc) Then
                            NeedToResend_MoneyAccounts2 = True
                        End If
                        NeedToUpdateRecomendations = True
                    End If
                    ' The new id is stored after the rows are built, because the code above still
                    ' needs the old value in _MoneyAccount to find the account being left.
                    Me._MoneyAccount = value
                End If
                ' Cleared after every set, so a changer id applies to one assignment only and
                ' later sets log 0 unless it is assigned again.
                LastMoneyAccountChanger = 0
            End Set
        End Property

    End Class

End Class

End Namespace
