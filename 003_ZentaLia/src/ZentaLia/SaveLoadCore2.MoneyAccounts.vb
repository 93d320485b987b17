' Rebuilds money-account and pay-bonus settings objects from the attributes of an XML node. Each
' function first looks for an object already registered under the node's GUID and updates it; only
' when none is found does it construct a new one. Missing attributes keep their defaults, and
' decimal text has BadDecimalSeparator swapped for GoodDecimalSeparator before conversion. Any
' uncaught error is logged and the function returns Nothing, so callers must handle a null result.
Namespace ZentaLia
Partial Class SaveLoadCore2

    Friend Function GetMoneyAccountFromXML(Bonus_Node As Xml.XmlNode, Optional IsImport As Boolean = False) As Settings.MoneyAccountInfo

        Try

            Dim Name As String = ""
            Dim GUID As Long = 0
            Dim Comment As String = ""
            Dim Money As Decimal = 0
            Dim ScheduledPays As New List(Of User.BillingInfo.ScheduledPayingInfo)
            Dim ScheduledPayingString As String = ""


            Dim RecomendedPay As Single = 0


            If Not IsNothing(Bonus_Node.Attributes("Name")) Then Name = Bonus_Node.Attributes("Name").Value
            If Not IsNothing(Bonus_Node.Attributes("GUID")) Then GUID = Bonus_Node.Attributes("GUID").Value
            If Not IsNothing(Bonus_Node.Attributes("Comment")) Then Comment = Bonus_Node.Attributes("Comment").Value

            ' The implicit String-to-Single conversion is not guarded locally, so a value that
            ' still fails to convert goes to the outer Catch and the whole account comes back as
            ' Nothing.
            If Not IsNothing(Bonus_Node.Attributes("RecomendedPay")) Then RecomendedPay = Bonus_Node.Attributes("RecomendedPay").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)


            If Not IsNothing(Bonus_Node.Attributes("ScheduledPays")) Then ScheduledPayingString = Bonus_Node.Attributes("ScheduledPays").Value

            Dim Pays() As String = Split(ScheduledPayingString, "/*\")


            ' Money has its own Try, so a bad amount is logged and left at 0 while the account
            ' still loads.
            Try
                If Not IsNothing(Bonus_Node.Attributes("Money")) Then Money = Bonus_Node.Attributes("Money").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' One malformed record ends the loop, keeping records added before it and dropping the
            ' rest.
            Try
                For Each iPay In Pays
                    Dim Params() As String = Split(iPay, "**")
                    ' A record needs at least five fields, and extra ones are ignored. For
                    ' example, "1700000000**12.5**a**b**c" gives a date from Unix time 1700000000
                    ' and amount 12.5, with "a", "b" and "c" passed as text and Nothing in the
                    ' fourth constructor slot.
                    If Params.Length > 4 Then
                        Dim newpay As New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(CLng(Params(0))), CSng(Params(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), Params(2), Nothing, Params(3), Params(4))
                        If Not IsNothing(newpay) Then ScheduledPays.Add(newpay)
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Dim find_MoneyAccount = FindIndexCore.FindMoneyAccountFromGUID(GUID)
            If IsNothing(find_MoneyAccount) Then
                find_MoneyAccount = New Settings.MoneyAccountInfo(GUID, Name, Comment, Money, ScheduledPays, RecomendedPay)
            Else
                SyncLock find_MoneyAccount
                    find_MoneyAccount.Name = Name
                    find_MoneyAccount.Comment = Comment

                End SyncLock

            End If
            Return find_MoneyAccount
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try

    End Function
    Friend Function GetPayBonusFromXML(Bonus_Node As Xml.XmlNode, Optional IsImport As Boolean = False) As Settings.BonusInfo
        Try
            Dim Paysize As Single = 0
            Dim Bonussize As Single = 0
            Dim BonusType As Settings.BonusInfo.BonusTypeInfo = Settings.BonusInfo.BonusTypeInfo.FromPaySize
            Dim BonusSizeType As Settings.BonusInfo.BonusTypeInfo = Settings.BonusInfo.BonusTypeInfo.FromPaySize
            Dim LinkedGUIDs As New List(Of Long)
            Dim LinkedGUIDsstring As String = ""

            Dim GUID As Long = 0


            ' These conversions use no separator replacement, and a failure aborts the whole
            ' function.
            If Not IsNothing(Bonus_Node.Attributes("PaySize")) Then Paysize = Bonus_Node.Attributes("PaySize").Value
            If Not IsNothing(Bonus_Node.Attributes("BonusSize")) Then Bonussize = Bonus_Node.Attributes("BonusSize").Value
            ' The attribute text is converted implicitly to the enum type, so it has to hold a
            ' value that converts to that enum.
            If Not IsNothing(Bonus_Node.Attributes("BonusType")) Then BonusType = Bonus_Node.Attributes("BonusType").Value
            If Not IsNothing(Bonus_Node.Attributes("BonusSizeType")) Then BonusSizeType = Bonus_Node.Attributes("BonusSizeType").Value
            If Not IsNothing(Bonus_Node.Attributes("LinkedGUIDs")) Then
                LinkedGUIDsstring = Bonus_Node.Attributes("LinkedGUIDs").Value

                ' Pieces that are not numeric are skipped, so "5||x||7" yields 5 and 7.
                Dim LinkedGUIDsStrings = Split(LinkedGUIDsstring, "||")
                For Each LinkedBonusGUIDStr In LinkedGUIDsStrings
                    If IsNumeric(LinkedBonusGUIDStr) Then LinkedGUIDs.Add(CLng(LinkedBonusGUIDStr))
                Next
            Else
                ' Without the attribute, the list gets this single fixed value instead of staying
                ' empty.
                LinkedGUIDs.Add(12211221122112)
            End If

            If Not IsNothing(Bonus_Node.Attributes("GUID")) Then GUID = Bonus_Node.Attributes("GUID").Value
            Dim FindBonus = FindIndexCore.FindPayBonusFromGUID2(GUID)
            If IsNothing(FindBonus) Then
                FindBonus = New Settings.BonusInfo(Paysize, Bonussize, GUID, BonusType, BonusSizeType, LinkedGUIDs)
            Else
                SyncLock FindBonus
                    FindBonus.PaySize = Paysize
                    FindBonus.BonusSize = Bonussize
                    FindBonus.BonusType = BonusType
                    FindBonus.BonusSizeType = BonusSizeType
                    ' The old list is emptied before the reference is replaced, so any other
                    ' holder of that list sees it cleared.
                    FindBonus.LinkedGUIDs.Clear()
                    FindBonus.LinkedGUIDs = LinkedGUIDs
                End SyncLock

            End If
            ' Runs after both the create and update paths, but not when an exception occurred.
            RefDBoj()
            Return FindBonus
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try

    End Function

End Class
End Namespace
