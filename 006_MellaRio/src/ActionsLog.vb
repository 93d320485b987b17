' Turns one raw action-log record, reached through Parent, into the display fields of an
' ActionsLog entry. ProcessMe works through the record's action code in three passes. First it
' resolves who started the action from Parent.Initiator_Type and Parent.Initiator. Next it sets
' the change tag and looks up the affected objects by GUID through FindIndexCore. Last it picks a
' localized description from Strings and an ActionType. Later passes may overwrite names, tags and
' objects set by earlier ones, so the order of the blocks matters, and any exception is logged and
' ends the pass with the fields assigned so far.
Partial Public Class ActionsLog
    Inherits Form
    Partial Friend Class ActionsClass

        ''' <summary>
        ''' Fills this entry's display fields from Parent in place and returns nothing:
        ''' InitiatorType, InitiatorExt, Obj1Ext, Obj1Name, Obj2Name, Obj2Ext, Tags, CommentExt and
        ''' Act. Tags is indexed 0 to 2, so it must already hold at least three slots before this
        ''' runs. Any field that no branch touches for a given code keeps whatever value it had
        ''' before the call.
        ''' </summary>
        Private Sub ProcessMe()
            ' All the work sits in one Try, so a failed lookup or conversion for one record is
            ' logged in the Catch below instead of escaping to the caller.
            Try

                ' Initiator_Type chooses how Parent.Initiator is read. 0 is a client short GUID, 1
                ' and 4 are a cashier GUID, 2 is a script GUID, 3 needs no lookup and 5 is shown
                ' as raw text. Any other value leaves InitiatorType, InitiatorExt and Obj1Ext
                ' untouched.
                Select Case Parent.Initiator_Type
                    Case 0
                        InitiatorType = InitiatorType.Client
                        ' When no client matches, the shown name falls back to "-" and Obj1Ext
                        ' becomes Nothing, so readers of Obj1Ext must cope with a missing client.
                        Dim usr = FindIndexCore.FindUSRindexFromShortGUID(Parent.Initiator, -1, False, False)
                        InitiatorExt = If(Not IsNothing(usr), usr.Autorize.Client, "-")
                        Obj1Ext = usr
                    Case 1
                        InitiatorType = InitiatorType.Cashier
                        ' The cashier object goes into Obj1Ext even when the lookup returns
                        ' Nothing.
                        Dim msi = FindIndexCore.FindCashierIndexFromGUID(Parent.Initiator)
                        Obj1Ext = msi
                        If Not IsNothing(msi) Then
                            ' The full name is used only when it is longer than two characters
                            ' after trimming; otherwise the login is shown. For example, a name of
                            ' " A " trims to one character, so the login appears.
                            If msi.CashierFIO.Trim.Length > 2 Then
                                InitiatorExt = msi.CashierFIO
                            Else
                                InitiatorExt = msi.CashierLogin
                            End If
                        Else
                            InitiatorExt = "-"
                        End If
                    Case 2
                        InitiatorType = InitiatorType.Script
                        ' A script initiator leaves Obj1Ext as it was, unlike the client and
                        ' cashier cases.
                        Dim mss = FindIndexCore.FindScriptFromGUID2(Parent.Initiator)
                        InitiatorExt = If(Not IsNothing(mss), mss.Name, "-")
                    Case 3
                        InitiatorType = InitiatorType.Auto
                        ' Automatic actions have no object to look up: the text comes from the
                        ' localized Strings table and Obj1Ext is cleared.
                        InitiatorExt = Strings(1286)
                        Obj1Ext = Nothing
                    Case 4
                        InitiatorType = InitiatorType.CashierAPI
                        ' Resolved exactly as type 1; only the InitiatorType value differs.
                        Dim msi = FindIndexCore.FindCashierIndexFromGUID(Parent.Initiator)
                        Obj1Ext = msi
                        If Not IsNothing(msi) Then
                            If msi.CashierFIO.Trim.Length > 2 Then
                                InitiatorExt = msi.CashierFIO
                            Else
                                InitiatorExt = msi.CashierLogin
                            End If
                        Else
                            InitiatorExt = "-"
                        End If
                    Case 5
                        InitiatorType = InitiatorType.Card
                        ' The raw Initiator value is shown after a localized prefix rather than
                        ' resolved to an object.
                        InitiatorExt = Strings(373) & " " & Parent.Initiator
                End Select
                ' Action is narrowed to Byte, 0 to 255, and the highest code handled below is 153.
                ' A value outside that range overflows the conversion, and the Catch takes over
                ' before any display field below is set.
                Dim action As Byte = Parent.Action
                ' obj1 and obj2 are numeric copies of Target and Obj that feed the GUID lookups
                ' and numeric tests. Several branches still read Parent.Target, Parent.Obj or
                ' Parent.Comment2 directly, so both forms matter.
                Dim obj1 As Long = Parent.Target
                Dim obj2 As Long = Parent.Obj

                ' Tags(2) classifies the change: 1 for codes in FRM.AddInds, 2 for RemoveInds, 3
                ' for StopInds and 4 for StartInds. The lists are tried in that order and the
                ' first hit wins, so a code in both AddInds and StopInds gets 1. Codes in none of
                ' them fall to the special cases below, and a code matched by nothing leaves
                ' Tags(2) as it was.
                If FRM.AddInds.IndexOf(action) > -1 Then
                    Tags(2) = 1
                ElseIf FRM.RemoveInds.IndexOf(action) > -1 Then
                    Tags(2) = 2
                ElseIf FRM.StopInds.IndexOf(action) > -1 Then
                    Tags(2) = 3
                ElseIf FRM.StartInds.IndexOf(action) > -1 Then
                    Tags(2) = 4
                ElseIf action = 6 Or action = 71 Or action = 117 Then
                    ' Obj is compared as text. Only "0" gives 4, the value the start list gives,
                    ' and any other value gives 3, as the cases for 6, 71 and 117 below pick
                    ' their start and stop texts by the numeric copy obj2.
                    If Parent.Obj = "0" Then
                        Tags(2) = 4
                    Else
                        Tags(2) = 3
                    End If
                ElseIf action = 45 Then
                    ' For action 45 the state is read from Comment2: "0" gives 3 and any other
                    ' text gives 4.
                    If Parent.Comment2 = "0" Then
                        Tags(2) = 3
                    Else
                        Tags(2) = 4
                    End If
                ElseIf action = 73 Then
                    ' Action 73 gets its own value 5, with no start or stop split.
                    Tags(2) = 5
                ElseIf action = 99 Then
                    ' For action 99 the state is read from Target: "0" gives 3 and anything else
                    ' gives 4.
                    If Parent.Target = "0" Then
                        Tags(2) = 3
                    Else
                        Tags(2) = 4
                    End If
                End If

                ' And binds tighter than Or, so this reads as follows. It matches codes below 46
                ' other than 7, 33 and 36, or any of 106, 116, 117, 130 and 131, or any code above
                ' 136. For example, 20 and 140 pass, but 36 and 50 do not. Passing codes first try
                ' Target as a client short GUID.
                If action < 46 And action <> 7 And action <> 33 And action <> 36 Or action = 116 Or action = 117 Or action = 130 Or action = 131 Or action = 106 Or action > 136 Then
                    Dim usr = FindIndexCore.FindUSRindexFromShortGUID(Parent.Target, -1, False, False)
                    ' acc3 stays Nothing unless the money-account fallback for 42 to 44 succeeds.
                    ' The scheduled-payment lookup further down picks its source from which of usr
                    ' and acc3 is set.
                    Dim acc3 As Settings.MoneyAccountInfo = Nothing
                    ' Tags(0) defaults to 7 here and becomes 33 only when Target turns out to be a
                    ' money account. Branches further down may overwrite it again.
                    Tags(0) = 7
                    If Not IsNothing(usr) Then
                        Obj1Name = usr.Autorize.Client
                        Obj2Ext = usr
                    Else
                        ' Without a matching client, the first object is named by the stored
                        ' Comment text.
                        Obj1Name = Parent.Comment
                        ' Target is tried as a money-account GUID only for 42, 43 and 44, and only
                        ' after the client lookup has failed.
                        If action = 42 Or action = 43 Or action = 44 Then
                            acc3 = FindIndexCore.FindMoneyAccountFromGUID(Parent.Target)
                            If Not IsNothing(acc3) Then
                                Obj1Name = acc3.Name
                                Obj2Ext = acc3
                                Tags(0) = 33
                            End If
                        End If

                    End If
                    If action = 8 Then
                        ' Action 8 appends Comment2 in brackets when it is not empty. For example,
                        ' client "abc" with Comment2 "x" becomes "abc (x)".
                        If Parent.Comment2.ToString.Length > 0 Then Obj1Name &= " (" & Parent.Comment2 & ")"
                    ElseIf action = 42 Or action = 43 Or action = 44 Then
                        If Not IsNothing(usr) Then
                            ' obj2 picks the scheduled payment inside the client found above. When
                            ' it is not found, Comment names the second object instead.
                            Dim mbp = FindIndexCore.FindScheduledPayFromGUID(usr, obj2)
                            If Not IsNothing(mbp) Then Obj2Name = mbp.CommentExt Else Obj2Name = Parent.Comment
                            Tags(1) = 6 'accont shedule payments
                        ElseIf Not IsNothing(acc3) Then
                            ' For an account owner the same payment is looked up in the account's
                            ' schedule. There the Comment field is shown rather than CommentExt.
                            Dim mbp = FindIndexCore.FindScheduledPayFromGUID2(acc3, obj2)
                            If Not IsNothing(mbp) Then Obj2Name = mbp.Comment Else Obj2Name = Parent.Comment
                            Tags(1) = 6 'accont shedule payments
                        End If
                    End If
                End If

                ' This chain runs after the block above and can overwrite the Obj1Name, Obj2Name,
                ' Obj2Ext and Tags values set there. Only its first matching branch runs.
                If action = 0 Or action = 1 Then
                    ' Actions 0 to 5 come in pairs that share one lookup by obj2. The found item's
                    ' Name, or "-", becomes the second object, with Tags(1) set to 8, 9 or 10 for
                    ' each pair.
                    Dim mbp = FindIndexCore.FindDelayedPayFromGUID(obj2)
                    Obj2Name = If(Not IsNothing(mbp), mbp.Name, "-")
                    Tags(1) = 8
                ElseIf action = 2 Or action = 3 Then
                    Dim mbp = FindIndexCore.FindTurboFromGUID(obj2)
                    Obj2Name = If(Not IsNothing(mbp), mbp.Name, "-")
                    Tags(1) = 9
                ElseIf action = 4 Or action = 5 Then
                    Dim mbp = FindIndexCore.FindReservationFromGUID(obj2)
                    Obj2Name = If(Not IsNothing(mbp), mbp.Name, "-")
                    Tags(1) = 10
                ElseIf action = 30 Then
                    ' If the service is not found, action 30 falls back to Comment2, while action
                    ' 45 below falls back to Comment3.
                    Dim mbp = FindIndexCore.FindServiceIndexFromGUID(obj2)
                    Obj2Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment2)
                    Tags(1) = 11
                ElseIf action = 45 Then
                    Dim mbp = FindIndexCore.FindServiceIndexFromGUID(obj2)
                    Obj2Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment3)
                    Tags(1) = 11
                ElseIf action = 7 Or action = 33 Or action = 36 Or action = 37 Then
                    'Не отображаемые в динамике поля: объект 1
                    Dim mbp = FindIndexCore.FindStatus(obj1)
                    ' Codes 7, 33, 36 and 37 resolve obj1 as a status and fall back to Comment.
                    ' Codes 7, 33 and 36 skipped the client block above; 37 passed through it, and
                    ' this branch overwrites its name.
                    Obj1Name = If(Not IsNothing(mbp), mbp.StatusName, Parent.Comment)
                    Tags(0) = 13
                ElseIf action = 41 Then
                    ' Action 41 resolves obj2 as a tariff for the second object, while 47 to 49
                    ' below resolve obj1 for the first object.
                    Dim mbp = FindIndexCore.FindTarifIndexFromGUID(obj2, 0)
                    Obj2Name = If(Not IsNothing(mbp), mbp.Name, "-")
                    Tags(1) = 12
                ElseIf action = 47 Or action = 48 Or action = 49 Then
                    Dim mbp = FindIndexCore.FindTarifIndexFromGUID(obj1, 0)
                    Obj1Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment)
                    Tags(0) = 12
                ElseIf action = 50 Or action = 51 Or action = 52 Then
                    ' Groups are resolved from obj1, with the same fallback to Comment.
                    Dim mbp = FindIndexCore.FindGroupIndexFromGUID(obj1, 0, Nothing)
                    Obj1Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment)
                    Tags(0) = 14
                ElseIf action = 53 Or action = 54 Or action = 55 Or action = 45 Then
                    ' obj1 is tried in turn through FindServiceIndexFromGUID, FindTurboFromGUID,
                    ' FindDelayedPayFromGUID and FindReservationFromGUID. Each lookup runs only
                    ' when the one before found nothing, and the first hit supplies ExtraName.
                    Dim services = FindIndexCore.FindServiceIndexFromGUID(obj1)
                    Dim ExtraName As String = ""
                    If IsNothing(services) Then
                        Dim mtbp = FindIndexCore.FindTurboFromGUID(obj1)
                        If IsNothing(mtbp) Then
                            Dim ops As Settings.DelayedFeeInfo
                            ops = FindIndexCore.FindDelayedPayFromGUID(obj1)
                            If IsNothing(ops) Then
                                Dim ress = FindIndexCore.FindReservationFromGUID(obj1)
                                If Not IsNothing(ress) Then ExtraName = ress.Name
                            Else
                                ExtraName = ops.Name
                            End If
                        Else
                            ExtraName = mtbp.Name
                        End If
                    Else
                        ExtraName = services.Name
                    End If
                    ' A found service always wins, even with an empty Name. Otherwise a non-empty
                    ' ExtraName wins, and Comment is the last resort. For example, no service, no
                    ' turbo entry and a delayed payment named "X" give "X"; nothing found at all
                    ' gives Comment.
                    Obj1Name = If(Not IsNothing(services) Or ExtraName.Length > 0, ExtraName, Parent.Comment)
                    Tags(0) = 11
                ElseIf action = 56 Or action = 57 Or action = 58 Then
                    ' Codes 56 to 64 pass Parent.Target itself, rather than the numeric obj1, to
                    ' their lookups.
                    Dim services = FindIndexCore.FindTelnetFromGUID(Parent.Target)
                    Obj1Name = If(Not IsNothing(services), services.Name, Parent.Comment)
                    Tags(0) = 15
                ElseIf action = 59 Or action = 60 Or action = 61 Then
                    Dim services = FindIndexCore.FindDenyIndex2(Parent.Target)
                    Obj1Name = If(Not IsNothing(services), services.Name, Parent.Comment)
                    Tags(0) = 16
                ElseIf action = 62 Or action = 63 Or action = 64 Then
                    Dim mbp = FindIndexCore.FindLanIndex2(Parent.Target)
                    Obj1Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment)
                    Tags(0) = 17
                ElseIf action = 65 Or action = 66 Or action = 67 Then
                    ' SMS cards use Tags(0) 17, the same value as the LAN branch above, so Tags(0)
                    ' alone cannot tell the two apart.
                    Dim mbp = FindIndexCore.FindSMSCardIndex2(Parent.Target, -1)
                    Obj1Name = If(Not IsNothing(mbp), mbp.CardName, Parent.Comment)
                    Tags(0) = 17
                ElseIf action = 68 Or action = 69 Or action = 70 Or action = 71 Or action = 73 Or action = 74 Then
                    ' Scripts are resolved here; codes 71 and 73 also received their Tags(2)
                    ' values from the start and stop rules above.
                    Dim mbp = FindIndexCore.FindScriptFromGUID2(Parent.Target)
                    Obj1Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment)
                    Tags(0) = 18
                ElseIf action = 75 Or action = 76 Or action = 77 Or action = 141 Then
                    ' Code 141 is resolved with the trigger group here, while the Select below
                    ' gives it its own text.
                    Dim mbp = FindIndexCore.FindTriggerIndexFromGUID(Parent.Target)
                    Obj1Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment)
                    Tags(0) = 19
                ElseIf action = 78 Or action = 79 Or action = 80 Then
                    ' Codes 78 to 80 do no lookup: the stored Comment is the name.
                    Obj1Name = Parent.Comment
                    Tags(0) = 20
                ElseIf action = 81 Then
                    ' Action 81 names the first object from Comment. The second object is the
                    ' selling point found by obj1, or Comment2 when none is found.
                    Dim mbp = FindIndexCore.FindSellingPointIndexFromGUID2(obj1)
                    Obj1Name = Parent.Comment
                    Obj2Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment2)
                    Tags(0) = 20
                    Tags(1) = 21
                ElseIf action = 82 Or action = 83 Or action = 84 Then
                    Tags(0) = 22
                    Obj1Name = Parent.Comment
                ElseIf action = 85 Or action = 86 Or action = 87 Then
                    Dim mbp = FindIndexCore.FindTikIndexFromGUID2(obj1, -1)
                    ' The name is built as IP:Port, and "  --  " plus the comment is added only
                    ' when the comment is not empty. An entry with an empty Comment yields just
                    ' IP:Port.
                    Obj1Name = If(Not IsNothing(mbp), mbp.IP & ":" & mbp.Port & If(mbp.Comment.Length > 0, "  --  " & mbp.Comment, ""), Parent.Comment)
                    Tags(0) = 23
                ElseIf action = 89 Or action = 90 Or action = 91 Then
                    Dim mbp = FindIndexCore.FindPoolIndexFromGUID(obj1)
                    Obj1Name = If(Not IsNothing(mbp), mbp.PoolName, Parent.Comment)
                    Tags(0) = 24
                ElseIf action = 93 Or action = 94 Or action = 95 Then
                    Dim mbp = FindIndexCore.FindPayBonusFromGUID(obj1)
                    ' The text is pay size, then " --> ", then bonus size. Each is rounded to two
                    ' places with halves away from zero and followed by the currency name when its
                    ' type is 0, else by "%". For example, PaySize 10.126, BonusType 0, BonusSize
                    ' 5 and BonusSizeType 1 give "10.13 <currency> --> 5%".
                    Obj1Name = If(Not IsNothing(mbp), Math.Round(mbp.PaySize, 2, MidpointRounding.AwayFromZero) & If(mbp.BonusType = 0, " " & MyParams.CurrencyName, "%") & " --> " & Math.Round(mbp.BonusSize, 2, MidpointRounding.AwayFromZero) & If(mbp.BonusSizeType = 0, " " & MyParams.CurrencyName, "%"), Parent.Comment)
                    Tags(0) = 25
                ElseIf action = 100 Or action = 101 Or action = 102 Then
                    Dim mbp = FindIndexCore.FindCashierIndexFromGUID(obj1)
                    ' Here the full name is used when it is longer than three characters, without
                    ' trimming, and the login otherwise. The cashier object, or Nothing, goes into
                    ' Obj2Ext.
                    Obj1Name = If(Not IsNothing(mbp), If(mbp.CashierFIO.Length > 3, mbp.CashierFIO, mbp.CashierLogin), Parent.Comment)
                    Tags(0) = 26
                    Obj2Ext = mbp
                ElseIf action = 151 Or action = 152 Or action = 153 Then
                    ' Codes 151 to 153 are above 136, so the client block has already run for
                    ' them. This branch then replaces Obj1Name, Tags(0) and Obj2Ext with the
                    ' cashier group, or with Comment and Nothing when no group is found.
                    Dim mbp = FindIndexCore.FindCashierGroupIndexFromGUID(obj1)
                    Obj1Name = If(Not IsNothing(mbp), mbp.Name, Parent.Comment)
                    Tags(0) = 36
                    Obj2Ext = mbp
                ElseIf action = 110 Or action = 111 Or action = 112 Then
                    ' Codes 110 to 112 and 118 to 120 take the second object's name straight from
                    ' Comment, with no lookup.
                    Obj2Name = Parent.Comment
                    Tags(1) = 28
                ElseIf action = 118 Or action = 119 Or action = 120 Then
                    Obj2Name = Parent.Comment
                    Tags(1) = 30
                ElseIf action = 121 Or action = 122 Or action = 123 Or action = 124 Then
                    ' The discount is resolved from obj1 but shown as the second object. Sizes are
                    ' rounded to two places, halves away from zero, and followed by the currency
                    ' name when DiscountType is 0, else by "%".
                    Dim mbp = FindIndexCore.FindDiscountFromGUID(obj1)
                    Obj2Name = If(Not IsNothing(mbp), Math.Round(mbp.DiscountStepSize, 2, MidpointRounding.AwayFromZero) & If(mbp.DiscountType = 0, " " & MyParams.CurrencyName, "%") & " --> " & Math.Round(mbp.DiscountStepSize, 2, MidpointRounding.AwayFromZero) & If(mbp.DiscountType = 0, " " & MyParams.CurrencyName, "%"), Parent.Comment)
                    Tags(1) = 31
                ElseIf action = 113 Or action = 114 Or action = 115 Or action = 116 Then 'speedonuscash and payonline
                    Obj2Name = Parent.Comment
                    Tags(1) = 29
                    ' Action 116 already passed the client block with Target. Here obj2 is
                    ' resolved as a client and replaces Obj1Name, with "-" when no client is
                    ' found.
                    If action = 116 Then
                        Dim usr = FindIndexCore.FindUSRindexFromShortGUID(obj2, -1, False, False)
                        Obj1Name = If(Not IsNothing(usr), usr.Autorize.Client, "-")
                    End If
                ElseIf action = 125 Or action = 126 Or action = 127 Or action = 128 Or action = 129 Then
                    Obj2Name = Parent.Comment
                    Tags(1) = 32
                    Tags(0) = 32
                    ' Codes 125 to 128 resolve obj1 as a speed test. Code 129 does no lookup,
                    ' shows "-" and sets Tags(1) to -1.
                    If action <> 129 Then
                        Dim mbp = FindIndexCore.FindSpeedTestFromGUID(obj1)
                        Obj1Name = If(Not IsNothing(mbp), mbp.Name, "-")
                    Else
                        Tags(1) = -1
                        Obj1Name = "-"
                    End If
                End If


                ' This Select picks the localized description and the ActionType for each code.
                ' Codes without a Case, such as 72, leave CommentExt and Act unchanged, and some
                ' cases also replace names and tags set above.
                Select Case action
                    Case 0
                        CommentExt = Strings(1287)
                        Act = ActionType.ActStart
                    Case 1
                        CommentExt = Strings(1288)
                        Act = ActionType.ActStop
                    Case 2
                        CommentExt = Strings(1289)
                        Act = ActionType.ActStart
                    Case 3
                        CommentExt = Strings(1290)
                        Act = ActionType.ActStop
                    Case 4
                        CommentExt = Strings(1291)
                        Act = ActionType.ActStart
                    Case 5
                        CommentExt = Strings(1292)
                        Act = ActionType.ActStop
                    Case 6
                        ' As with 71 and 117, obj2 equal to 0 means start and any other value
                        ' means stop.
                        If obj2 = 0 Then
                            CommentExt = Strings(1293)
                            Act = ActionType.ActStart
                        Else
                            CommentExt = Strings(1294)
                            Act = ActionType.ActStop
                        End If
                    Case 8
                        CommentExt = Strings(1295)
                        ' Action 8 is the only code mapped to ActReset.
                        Act = ActionType.ActReset
                    Case 9
                        CommentExt = Strings(1296)
                        Act = ActionType.ActEdit
                    Case 10
                        CommentExt = Strings(1297)
                        Act = ActionType.ActAdd
                    Case 11
                        CommentExt = Strings(1298)
                        ' Action 11 shows the stored Comment as the first object, replacing any
                        ' client name found above.
                        Obj1Name = Parent.Comment
                        Act = ActionType.ActRemove
                    Case 12
                        CommentExt = Strings(1299)
                        Act = ActionType.ActEdit
                    Case 13
                        CommentExt = Strings(1300)
                        Act = ActionType.ActEdit
                    Case 14
                        CommentExt = Strings(1301)
                        Act = ActionType.ActEdit
                    Case 15
                        CommentExt = Strings(1302)
                        Act = ActionType.ActEdit
                    Case 16
                        CommentExt = Strings(1303)
                        Act = ActionType.ActEdit
                    Case 17
                        CommentExt = Strings(1304)
                        Act = ActionType.ActEdit
                    Case 18
                        CommentExt = Strings(1305)
                        Act = ActionType.ActEdit
                    Case 19
                        CommentExt = Strings(1306)
                        Act = ActionType.ActEdit
                    Case 20
                        CommentExt = Strings(1307)
                        Act = ActionType.ActEdit
                    Case 21
                        CommentExt = Strings(1308)
                        Act = ActionType.ActEdit
                    Case 22
                        CommentExt = Strings(1309)
                        Act = ActionType.ActEdit
                    Case 23
                        CommentExt = Strings(1310)
                        Act = ActionType.ActEdit
                    Case 24
                        CommentExt = Strings(1311)
                        Act = ActionType.ActEdit
                    Case 25
                        CommentExt = Strings(1312)
                        Act = ActionType.ActEdit
                    Case 26
                        CommentExt = Strings(1313)
                        Act = ActionType.ActEdit
                    Case 27
                        CommentExt = Strings(1314)
                        Act = ActionType.ActEdit
                    Case 28
                        CommentExt = Strings(1315)
                        Act = ActionType.ActEdit
                    Case 29
                        'в информационных полях параметры, подлежащие изменениям
                        CommentExt = Strings(1316)
                        Act = ActionType.ActEdit
                    Case 30
                        'в информационных полях параметры, подлежащие удалению
                        CommentExt = Strings(1317)
                        Act = ActionType.ActEdit
                    Case 31
                        'в информационных полях параметры, подлежащие добавлению
                        CommentExt = Strings(1318)
                        Act = ActionType.ActEdit
                    Case 32
                        ' obj2 equal to 0 picks one text and any other value picks the other; Act
                        ' is an edit either way.
                        If obj2 = 0 Then
                            CommentExt = Strings(1319)
                        Else
                            CommentExt = Strings(1320)
                        End If
                        Act = ActionType.ActEdit
                    Case 34
                        ' The format string receives obj2 as {0} and Comment2 as {1}.
                        CommentExt = String.Format(Strings(1321), obj2, Parent.Comment2)
                        Act = ActionType.ActEdit
                    Case 35
                        CommentExt = String.Format(Strings(1322), obj2, Parent.Comment2)
                        Act = ActionType.ActEdit
                    Case 37
                        CommentExt = Strings(1323)
                        Act = ActionType.ActEdit
                    Case 38
                        CommentExt = Strings(1324)
                        Act = ActionType.ActEdit

                    Case 39
                        Dim PAFText As String = ""
                        ' obj2 is read as the fee or credit algorithm. AsInTariff and Discount
                        ' take their label from a PersonalFeeAndCredit created on first need and
                        ' kept in PFAC. PercentOf and Absolute format Comment2 with "%" or the
                        ' currency name. Any other value leaves PAFText empty, so only the prefix
                        ' and " - " remain.
                        Select Case CType(obj2, User.BillingInfo.PersonalFeeOrCreditAlgoritmType)
                            Case User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                                If IsNothing(PFAC) Then PFAC = New PersonalFeeAndCredit
                                PAFText = PFAC.FromTarif.Text '"по тарифу"
                            Case User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf
                                PAFText = Parent.Comment2 & "%"
                            Case User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute
                                PAFText = Parent.Comment2 & " " & MyParams.CurrencyName
                            Case User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Discount
                                If IsNothing(PFAC) Then PFAC = New PersonalFeeAndCredit
                                PAFText = PFAC.Discount.Text & " " & Parent.Comment2 & " " & MyParams.CurrencyName
                        End Select

                        CommentExt = Strings(1325) & " - " & PAFText

                        Act = ActionType.ActEdit
                    Case 40
                        CommentExt = Strings(1326)
                        Act = ActionType.ActEdit
                    Case 41
                        CommentExt = Strings(1327)
                        Act = ActionType.ActEdit
                    Case 42
                        CommentExt = Strings(1328)
                        Act = ActionType.ActAdd
                    Case 43
                        CommentExt = Strings(1329)
                        Act = ActionType.ActEdit
                    Case 44
                        CommentExt = Strings(1330)
                        Act = ActionType.ActRemove
                    Case 45
                        ' Comment2 equal to 1 gives the start text and ActStart, and any other
                        ' value gives the stop text.
                        If Parent.Comment2 = 1 Then
                            CommentExt = Strings(1331)
                            Act = ActionType.ActStart
                        Else
                            CommentExt = Strings(1332)
                            Act = ActionType.ActStop
                        End If
                    Case 7
                        CommentExt = Strings(1333)
                        Act = ActionType.ActAdd
                    Case 33
                        CommentExt = Strings(1334)
                        Act = ActionType.ActEdit
                    Case 36
                        CommentExt = Strings(1335)
                        Act = ActionType.ActRemove
                    Case 47
                        CommentExt = Strings(1336)
                        Act = ActionType.ActAdd
                    Case 48, 49
                        ' Codes 48 and 49 share one Case and split inside it by the code.
                        If action = 48 Then
                            CommentExt = Strings(1337)
                            Act = ActionType.ActEdit
                        Else
                            CommentExt = Strings(1338)
                            Act = ActionType.ActRemove
                        End If
                    Case 50
                        CommentExt = Strings(1339)
                        Act = ActionType.ActAdd
                    Case 51
                        CommentExt = Strings(1340)
                        Act = ActionType.ActEdit
                    Case 52
                        CommentExt = Strings(1341)
                        Act = ActionType.ActRemove
                    Case 53
                        CommentExt = Strings(1342)
                        Act = ActionType.ActAdd
                    Case 54
                        CommentExt = Strings(1343)
                        Act = ActionType.ActEdit
                    Case 55
                        CommentExt = Strings(1344)
                        Act = ActionType.ActRemove
                    Case 56
                        ' Codes 56 to 58 insert Comment2 into the text, while their name came from
                        ' Target above.
                        CommentExt = String.Format(Strings(1345), Parent.Comment2)
                        Act = ActionType.ActAdd
                    Case 57
                        CommentExt = String.Format(Strings(1346), Parent.Comment2)
                        Act = ActionType.ActEdit
                    Case 58
                        CommentExt = String.Format(Strings(1347), Parent.Comment2)
                        Act = ActionType.ActRemove
                    Case 59
                        CommentExt = Strings(1348)
                        Act = ActionType.ActAdd
                    Case 60
                        CommentExt = Strings(1349)
                        Act = ActionType.ActEdit
                    Case 61
                        CommentExt = Strings(1350)
                        Act = ActionType.ActRemove
                    Case 62
                        CommentExt = Strings(1351)
                        Act = ActionType.ActAdd
                    Case 63
                        CommentExt = Strings(1352)
                        Act = ActionType.ActEdit
                    Case 64
                        CommentExt = Strings(1353)
                        Act = ActionType.ActRemove
                    Case 65
                        CommentExt = Strings(1354)
                        Act = ActionType.ActAdd
                    Case 66
                        CommentExt = Strings(1355)
                        Act = ActionType.ActEdit
                    Case 67
                        CommentExt = Strings(1356)
                        Act = ActionType.ActRemove
                    Case 68
                        CommentExt = Strings(1357)
                        Act = ActionType.ActAdd
                    Case 69
                        CommentExt = Strings(1358)
                        Act = ActionType.ActEdit
                    Case 70
                        CommentExt = Strings(1359)
                        Act = ActionType.ActRemove
                    Case 71
                        If obj2 = 0 Then
                            Act = ActionType.ActStart
                            CommentExt = Strings(1360)
                        Else
                            Act = ActionType.ActStop
                            CommentExt = Strings(1361)
                        End If
                    Case 73
                        Act = ActionType.ActStart
                        CommentExt = Strings(1362)
                    Case 74
                        Act = ActionType.ActEdit
                        CommentExt = Strings(1363)
                    Case 75
                        CommentExt = Strings(1364)
                        Act = ActionType.ActAdd
                    Case 76
                        CommentExt = Strings(1365)
                        Act = ActionType.ActEdit
                    Case 77
                        CommentExt = Strings(1366)
                        Act = ActionType.ActRemove
                    Case 78
                        CommentExt = String.Format(Strings(1367), Parent.Comment)
                        Act = ActionType.ActAdd
                    Case 79
                        CommentExt = String.Format(Strings(1368), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 80
                        CommentExt = String.Format(Strings(1369), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 81
                        ' Comment fills {0} and Comment2 fills {1}.
                        CommentExt = String.Format(Strings(1370), Parent.Comment, Parent.Comment2)
                        Act = ActionType.ActEdit
                    Case 82
                        CommentExt = String.Format(Strings(1371), Parent.Comment)
                        Act = ActionType.ActAdd
                    Case 83
                        CommentExt = String.Format(Strings(1372), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 84
                        CommentExt = String.Format(Strings(1373), Parent.Comment)
                        Act = ActionType.ActRemove
                    Case 85
                        CommentExt = String.Format(Strings(1374), Parent.Comment)
                        Act = ActionType.ActAdd
                    Case 86
                        CommentExt = String.Format(Strings(1375), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 87
                        CommentExt = String.Format(Strings(1376), Parent.Comment)
                        Act = ActionType.ActRemove
                    Case 88
                        CommentExt = Strings(1377)
                        Act = ActionType.ActEdit
                    Case 89
                        CommentExt = String.Format(Strings(1378), Parent.Comment)
                        Act = ActionType.ActAdd
                    Case 90
                        CommentExt = String.Format(Strings(1379), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 91
                        CommentExt = String.Format(Strings(1380), Parent.Comment)
                        Act = ActionType.ActRemove
                    Case 92
                        CommentExt = Strings(1381)
                        Act = ActionType.ActEdit
                    Case 93
                        CommentExt = String.Format(Strings(1382), Parent.Comment)
                        Act = ActionType.ActAdd
                    Case 94
                        CommentExt = String.Format(Strings(1383), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 95
                        CommentExt = String.Format(Strings(1384), Parent.Comment)
                        Act = ActionType.ActRemove
                    Case 96
                        CommentExt = Strings(1385)
                        Act = ActionType.ActEdit
                    Case 97
                        CommentExt = Strings(1386)
                        Act = ActionType.ActEdit
                    Case 98
                        CommentExt = Strings(1387)
                        Act = ActionType.ActEdit

                    Case 99
                        ' Here Target equal to 1 means start and anything else means stop. Codes
                        ' 107, 124 and 129 use the same rule.
                        If Parent.Target = 1 Then
                            CommentExt = Strings(1388)
                            Act = ActionType.ActStart
                        Else
                            CommentExt = Strings(1389)
                            Act = ActionType.ActStop
                        End If
                    Case 100
                        CommentExt = String.Format(Strings(1390), Parent.Comment)
                        Act = ActionType.ActAdd
                    Case 101
                        CommentExt = String.Format(Strings(1391), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 102
                        CommentExt = String.Format(Strings(1392), Parent.Comment)
                        Act = ActionType.ActRemove
                    Case 103
                        CommentExt = Strings(1393)
                        Act = ActionType.ActEdit
                    Case 104
                        CommentExt = String.Format(Strings(1394), Parent.Comment)
                        Act = ActionType.ActRemove
                    Case 105
                        ' Comment is inserted into the localized format text, just as in the other
                        ' cases here that pass Parent.Comment to String.Format.
                        CommentExt = String.Format(Strings(1409), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 106
                        'Обновлена статистика ЛС
                        CommentExt = String.Format(Strings(1418), Parent.Comment)
                        Act = ActionType.ActEdit

                    Case 107
                        If Parent.Target = 1 Then
                            CommentExt = Strings(1445)
                            Act = ActionType.ActStart
                        Else
                            CommentExt = Strings(1446)
                            Act = ActionType.ActStop
                        End If
                    Case 108
                        CommentExt = Strings(1465)
                        ' Action 108 fixes the first object's name to a literal and Tags(0) to 27,
                        ' and leaves Act as it was.
                        Obj1Name = "EldaTor"
                        Tags(0) = 27
                    Case 109
                        CommentExt = String.Format(Strings(1506), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 110
                        CommentExt = Strings(1524)
                        Act = ActionType.ActEdit

                    Case 111
                        CommentExt = Strings(1525)
                        Act = ActionType.ActAdd
                    Case 112
                        CommentExt = Strings(1526)
                        Act = ActionType.ActRemove
                    Case 113
                        CommentExt = Strings(1528)
                        Act = ActionType.ActEdit
                    Case 114
                        CommentExt = Strings(1527)
                        Act = ActionType.ActAdd
                    Case 115
                        CommentExt = Strings(1526)
                        Act = ActionType.ActRemove
                    Case 116
                        CommentExt = Strings(1530)
                        Act = ActionType.ActRemove
                    Case 117
                        If obj2 = 0 Then
                            CommentExt = Strings(1539)
                            Act = ActionType.ActStart
                        Else
                            CommentExt = Strings(1540)
                            Act = ActionType.ActStop
                        End If
                    Case 118
                        CommentExt = Strings(1541)
                        Act = ActionType.ActEdit
                    Case 119
                        CommentExt = Strings(1542)
                        Act = ActionType.ActAdd
                    Case 120
                        CommentExt = Strings(1543)
                        Act = ActionType.ActRemove
                    Case 121
                        CommentExt = Strings(1561)
                        Act = ActionType.ActEdit
                    Case 122
                        CommentExt = Strings(1562)
                        Act = ActionType.ActAdd
                    Case 123
                        CommentExt = Strings(1563)
                        Act = ActionType.ActRemove
                    Case 124
                        If Parent.Target = 1 Then
                            CommentExt = Strings(1564)
                            Act = ActionType.ActStart
                        Else
                            CommentExt = Strings(1565)
                            Act = ActionType.ActStop
                        End If
                    Case 125
                        CommentExt = Strings(1599)
                        Act = ActionType.ActAdd
                    Case 126
                        CommentExt = Strings(1600)
                        Act = ActionType.ActEdit
                    Case 127
                        CommentExt = Strings(1601)
                        Act = ActionType.ActRemove
                    Case 128 'переместить тест
                        CommentExt = Strings(1602)
                        ' Action 128 is the only code mapped to ActMove.
                        Act = ActionType.ActMove
                    Case 129
                        If Parent.Target = 1 Then
                            CommentExt = Strings(1607)
                            Act = ActionType.ActStart
                        Else
                            CommentExt = Strings(1608)
                            Act = ActionType.ActStop
                        End If
                    Case 130
                        ' obj2 is inserted into the text as {0}.
                        CommentExt = String.Format(Strings(1647), obj2)
                        Act = ActionType.ActStart
                    Case 131
                        CommentExt = Strings(1648)
                        Act = ActionType.ActStop
                    Case 132
                        ' obj2 equal to 1 picks the first text and any other value picks the
                        ' second.
                        If obj2 = 1 Then CommentExt = Strings(1689) Else CommentExt = Strings(1690)
                        Act = ActionType.ActEdit
                    Case 133
                        CommentExt = Strings(1691)
                        Act = ActionType.ActEdit
                    Case 134
                        'в информационных полях
                        Dim acc As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(Parent.Target)
                        ' Target is resolved as a money account. When one is found it replaces
                        ' Obj1Name and Obj2Ext; otherwise the earlier values stay. Tags(0) becomes
                        ' 33 either way.
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.Name
                            Obj2Ext = acc
                        End If
                        Tags(0) = 33
                        CommentExt = Strings(1692)
                        Act = ActionType.ActAdd
                    Case 135
                        'в информационных полях
                        Dim acc As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(Parent.Target)
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.Name
                            Obj2Ext = acc
                        End If
                        Tags(0) = 33
                        CommentExt = Strings(1693)
                        Act = ActionType.ActEdit
                    Case 136
                        CommentExt = Strings(1694)
                        Act = ActionType.ActRemove
                    ' Comment holds the old value, Comment2 the new value and Comment3 a Unix time
                    ' converted by DateFromUNIXtime2. CLng throws on text that is not a number,
                    ' and the Catch then leaves CommentExt and Act unchanged.
                    Case 137
                        'Начальный баланс изменен
                        CommentExt = Strings(1714) & ": " & Parent.Comment & " --> " & Parent.Comment2 & " " & MyParams.CurrencyName & " (" & CStr(DateFromUNIXtime2(CLng(Parent.Comment3))) & ")"
                        Act = ActionType.ActEdit
                    ' Comment holds the amount and Comment2 the Unix time, converted the same way
                    ' as for 137.
                    Case 138
                        'Кредит на счет
                        CommentExt = Strings(1715) & ": " & Parent.Comment & " " & MyParams.CurrencyName & " (" & CStr(DateFromUNIXtime2(CLng(Parent.Comment2))) & ")"
                        Act = ActionType.ActEdit
                    Case 139
                        'Одолжить сумму
                        CommentExt = Strings(1716) & ": " & Parent.Comment & " " & MyParams.CurrencyName & " (" & CStr(DateFromUNIXtime2(CLng(Parent.Comment2))) & ")"
                        Act = ActionType.ActEdit
                    Case 140
                        CommentExt = Strings(1754)
                        Act = ActionType.ActStart
                        ' Action 140 sets Tags(2) to 17, replacing whatever the rules above set.
                        Tags(2) = 17
                    Case 141
                        Act = ActionType.ActEdit
                        CommentExt = Strings(1776)
                    Case 142
                        'в информационных полях
                        Dim acc As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(Parent.Target)
                        ' Codes 142 and 143 are above 136, so the client block has already named
                        ' the first object. An account found here replaces that name, and Tags(0)
                        ' becomes 33 in any case.
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.Name
                            Obj2Ext = acc
                        End If
                        Tags(0) = 33
                        CommentExt = Strings(1807)
                        Act = ActionType.ActAdd
                    Case 143
                        'в информационных полях
                        Dim acc As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(Parent.Target)
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.Name
                            Obj2Ext = acc
                        End If
                        Tags(0) = 33
                        CommentExt = Strings(1808)
                        Act = ActionType.ActEdit

                    Case 144
                        CommentExt = Strings(1809)
                        Act = ActionType.ActRemove

                    Case 145
                        'в информационных полях
                        Dim acc As Settings.MasterInfo = FindIndexCore.FindMasterFromGUID(Parent.Target)
                        ' Target is resolved as a master and its PublicName is shown. Without a
                        ' match, the name set by the client block stays, while Tags(0) still
                        ' becomes 34.
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.PublicName
                            Obj2Ext = acc
                        End If
                        Tags(0) = 34
                        CommentExt = Strings(1813)
                        Act = ActionType.ActAdd
                    Case 146 'Обновлена информация о Мастере
                        'в информационных полях
                        Dim acc As Settings.MasterInfo = FindIndexCore.FindMasterFromGUID(Parent.Target)
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.PublicName
                            Obj2Ext = acc
                        End If
                        Tags(0) = 34
                        CommentExt = Strings(1814)
                        Act = ActionType.ActEdit
                    Case 147
                        CommentExt = Strings(1815)
                        Act = ActionType.ActRemove
                    Case 148 'Создан новый тип маршрутизатора 
                        'в информационных полях
                        Dim acc As Settings.RouterTypeInfo = FindIndexCore.FindRouterTypeIndexFromGUID(Parent.Target, -1)
                        ' Router types follow the same pattern: a found entry replaces the name
                        ' and Obj2Ext, and Tags(0) becomes 35 regardless.
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.Name
                            Obj2Ext = acc
                        End If
                        Tags(0) = 35
                        CommentExt = Strings(1823)
                        Act = ActionType.ActAdd
                    'Информация о типе маршрутизатора обновлена
                    Case 149
                        'в информационных полях
                        Dim acc As Settings.RouterTypeInfo = FindIndexCore.FindRouterTypeIndexFromGUID(Parent.Target, -1)
                        If Not IsNothing(acc) Then
                            Obj1Name = acc.Name
                            Obj2Ext = acc
                        End If
                        Tags(0) = 35
                        CommentExt = Strings(1824)
                        Act = ActionType.ActEdit
                    'Информация о типе маршрутизатора удалена
                    Case 150
                        CommentExt = Strings(1825)
                        Act = ActionType.ActRemove
                    Case 151 'Employee Group Modified
                        ' For 151 to 153 the group name from Comment fills the format string.
                        CommentExt = String.Format(Strings(1834), Parent.Comment)
                        Act = ActionType.ActEdit
                    Case 152 'Employee Group Added
                        CommentExt = String.Format(Strings(1833), Parent.Comment)
                        Act = ActionType.ActAdd
                    Case 153 'Employee Group Removed
                        CommentExt = String.Format(Strings(1835), Parent.Comment)
                        Act = ActionType.ActRemove
                End Select

            Catch ex As Exception
                ' The exception is logged and swallowed, so the entry keeps every field assigned
                ' before the failure.
                ErrorToLog(ex, "", False, False)
            End Try
        End Sub
    End Class
End Class
