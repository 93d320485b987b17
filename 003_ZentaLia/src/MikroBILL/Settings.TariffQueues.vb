' Holds a tariff's speed settings and pushes rate changes to routers as PCQ queue-type updates.
' Assigning a new value to SetRx or SetTx walks the router objects in MyParams.MTikObjects that
' have a connection. For each one it looks up the queue-type IDs stored for that connection and
' derives a rate and burst rate for the normal, blocked, credit and turbo variants. Each result
' becomes a RouterOS API "/queue/type/set" sentence handed to AddToActionStack as a DelayedAction2
' change. The Set…/Get… helper pairs keep those per-connection ID lists, so an ID must be stored
' before a rate change can reach that queue type. FeeTime turns an "HH:MM" string into seconds
' before and after that time of day.
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Renci.SshNet

Namespace ZentaLia
Partial Class Settings
    Partial Class TarifInfo

    ''' <summary>
    ''' Download speed of the tariff, in units that are multiplied by MyParams.Kbit_Size to get the
    ''' value sent as pcq-rate.
    ''' </summary>
    Private _SetRx As Long
    ''' <summary>
    ''' Typed Object, so the comparison and the assignment below rely on late-bound conversion to
    ''' Long. A value that cannot convert throws before the Try block and reaches the caller
    ''' unlogged.
    ''' </summary>
    Friend Property SetRx As Object
        Get
            Return _SetRx
        End Get
        Set(value As Object)
            If _SetRx <> value Then
                ' The new value is stored before any router work, so it stays set even if building
                ' or queuing an update fails further down.
                _SetRx = value
                Try

                    ' Each router object is visited from the end of the list back to the start. An
                    ' object whose MyConnection is Nothing gets no update.
                    For CHK_Objects As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim O = MyParams.MTikObjects(CHK_Objects)
                        Dim M As Connection = O.MyConnection
                        If IsNothing(M) = False Then
                            Dim ID As String = ""
                            ' The connection GUID is the key into the ID lists. An empty result
                            ' means no queue type is recorded for that connection, so this variant
                            ' is skipped and no action is queued for it.
                            ID = GetPCQ_DOWN_ID(M.GUID)
                            If ID.Length > 0 Then
                                Dim SB As New System.Text.StringBuilder
                                Dim PCQ_rate As Long
                                ' A zero or negative speed is not sent as zero. pcq-rate falls
                                ' back to 1,000,000,000 instead.
                                If _SetRx > 0 Then
                                    PCQ_rate = _SetRx * MyParams.Kbit_Size
                                Else
                                    PCQ_rate = Long.Parse("1000000000")
                                End If
                                ' Caps the rate just under 2^32 so it stays inside the 32-bit
                                ' unsigned range. The burst rate gets its own cap one higher.
                                If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    ' Burst rate = rate + speed × BurstProz × 10 + 1. For example,
                                    ' with _SetRx = 1000 and BurstProz = 20 the burst is 1000 ×
                                    ' Kbit_Size + 200,001. With _SetRx = 0 the rate is the
                                    ' 1,000,000,000 fallback, but the burst works out to 1.
                                    PCQ_brate = _SetRx * MyParams.Kbit_Size + (_SetRx * BurstProz * 10) + 1
                                End If
                                If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na

                                ' Builds one API sentence, one word per Append: the command, the
                                ' target queue type, and the two rates. The vbNullChar after the
                                ' last word is the zero-length word that closes a RouterOS API
                                ' sentence.
                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                ' The sentence is queued against this router object rather than
                                ' written to the connection here. One action is queued per variant
                                ' whose ID was found.
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                            ' Blocked variant: the speed used while access is blocked, derived
                            ' from _SetRx or from AccessWhenBlockedSpeedPercent.
                            ID = GetPCQ_Blocled_DOWN_ID(M.GUID)
                            If ID.Length > 0 Then
                                Dim SB As New System.Text.StringBuilder

                                Dim tmp As Single = 1
                                Dim download As Long = _SetRx
                                ' Type 0 treats AccessWhenBlockedSpeedPercent as a share of the
                                ' tariff speed. For example, 25 gives 0.25, so _SetRx = 10000
                                ' becomes 2500. A setting of 0 becomes 1, i.e. full tariff speed.
                                If AccessWhenBlockedType = 0 Then
                                    tmp = AccessWhenBlockedSpeedPercent / 100
                                    If tmp = 0 Then tmp = 1
                                    ' Long multiplied by Single is converted back to Long,
                                    ' rounding to nearest with ties to even.
                                    download *= tmp
                                Else
                                    'full 
                                    tmp = AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                                    If tmp = 0 Then tmp = 1
                                    ' In this branch download ignores _SetRx and takes
                                    ' AccessWhenBlockedSpeedPercent × Kbit_Size, or 1 when that is
                                    ' 0. The rate computation below multiplies it by Kbit_Size
                                    ' once more.
                                    download = tmp
                                End If

                                Dim PCQ_rate As Long
                                ' As in the normal variant, a non-positive blocked speed falls
                                ' back to 1,000,000,000.
                                If download > 0 Then
                                    PCQ_rate = download * MyParams.Kbit_Size
                                Else
                                    PCQ_rate = Long.Parse("1000000000")
                                End If
                                If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    PCQ_brate = download * MyParams.Kbit_Size + (download * BurstProz * 10) + 1
                                End If
                                If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na
                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                            ' Credit variant: the speed while the customer runs on credit, scaled
                            ' by CreditSpeedProz according to CreditSpeedType.
                            ID = GetPCQ_Credit_DOWN_ID(M.GUID)
                            If ID.Length > 0 Then
                                Dim SB As New System.Text.StringBuilder

                                Dim download As Long = _SetRx

                                Dim tmp As Single = 0
                                ' Type 0 is a percentage of _SetRx, with 0 meaning 100%. For
                                ' example, CreditSpeedProz = 50 and _SetRx = 8000 give 4000. Any
                                ' other type replaces the speed with CreditSpeedProz × Kbit_Size.
                                If CreditSpeedType = 0 Then
                                    tmp = CreditSpeedProz / 100
                                    If tmp = 0 Then tmp = 1
                                    download *= tmp
                                Else
                                    'full
                                    tmp = CreditSpeedProz * MyParams.Kbit_Size
                                    If tmp = 0 Then tmp = 1
                                    download = tmp
                                End If

                                Dim PCQ_rate As Long
                                ' Unlike the normal and blocked variants, a zero speed here is
                                ' sent as pcq-rate 0 with pcq-burst-rate 0, not as the
                                ' 1,000,000,000 fallback.
                                If download = 0 Then
                                    PCQ_rate = download
                                Else
                                    PCQ_rate = download * MyParams.Kbit_Size
                                    ' The cap sits inside the non-zero branch, so a zero rate is
                                    ' sent unchanged.
                                    If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                End If
                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    PCQ_brate = download * MyParams.Kbit_Size + (download * BurstProz * 10) + 1
                                End If
                                If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na

                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                            'turbo down
                            ID = GetPCQ_Turbo_DOWN_ID(M.GUID)
                            If ID.Length > 0 Then
                                ' Turbo holds the boost settings. TurboType picks between a
                                ' percentage boost and an added fixed amount.
                                Dim setter = Turbo
                                Dim SB As New System.Text.StringBuilder
                                Dim download As Long = _SetRx
                                ' Percentage boost: TurboProzRx = 50 multiplies the speed by 1.5,
                                ' so 10000 becomes 15000. 0 leaves the speed unchanged.
                                If setter.TurboType = 0 Then
                                    download *= (setter.TurboProzRx / 100 + 1)
                                Else
                                    ' Fixed boost: TurboProzRx × Kbit_Size is added on top of the
                                    ' tariff speed before the rate is scaled.
                                    download += (setter.TurboProzRx * MyParams.Kbit_Size)
                                End If
                                Dim PCQ_rate As Long
                                ' A boosted speed of zero sends pcq-rate 0 and burst 0, the same
                                ' as the credit variant.
                                If download = 0 Then
                                    PCQ_rate = download
                                Else
                                    PCQ_rate = download * MyParams.Kbit_Size
                                    If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                End If
                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    PCQ_brate = download * MyParams.Kbit_Size + (download * BurstProz * 10) + 1
                                End If
                                If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na
                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                        End If
                    Next

                Catch ex As Exception
                    ' An exception ends the whole walk. Actions already queued for earlier objects
                    ' stay queued, and later objects are not updated.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Upload speed of the tariff. It mirrors _SetRx and feeds the *_UP_ID queue types.
    ''' </summary>
    Private _SetTx As Long
    Friend Property SetTx As Object
        Get
            Return _SetTx
        End Get
        Set(value As Object)
            ' Same late-bound Object conversion as SetRx. Assigning the current value again queues
            ' nothing.
            If _SetTx <> value Then
                _SetTx = value
                Try

                    ' Same reverse walk over router objects as SetRx, using the upload ID lists
                    ' and the Tx turbo percentage.
                    For CHK_Objects As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim O = MyParams.MTikObjects(CHK_Objects)
                        Dim M As Connection = O.MyConnection
                        If IsNothing(M) = False Then
                            Dim ID As String = ""
                            ID = GetPCQ_UP_ID(M.GUID)
                            If ID.Length > 0 Then
                                Dim SB As New System.Text.StringBuilder
                                Dim PCQ_rate As Long
                                ' A non-positive upload speed falls back to a pcq-rate of
                                ' 1,000,000,000.
                                If _SetTx > 0 Then
                                    PCQ_rate = _SetTx * MyParams.Kbit_Size
                                Else
                                    PCQ_rate = Long.Parse("1000000000")
                                End If
                                If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    ' Same burst formula as download. For example, _SetTx = 500
                                    ' and BurstProz = 10 give 500 × Kbit_Size + 50,001.
                                    PCQ_brate = _SetTx * MyParams.Kbit_Size + (_SetTx * BurstProz * 10) + 1
                                End If
                                If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na
                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                ' Queued per router object, just like the download sentences.
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                            ID = GetPCQ_Blocled_UP_ID(M.GUID)
                            If ID.Length > 0 Then
                                Dim SB As New System.Text.StringBuilder
                                Dim tmp As Single = 1
                                Dim upload As Long = _SetTx
                                ' AccessWhenBlockedType 0 scales the upload speed by
                                ' AccessWhenBlockedSpeedPercent / 100, with 0 meaning full speed.
                                ' Any other type replaces it with the absolute value.
                                If AccessWhenBlockedType = 0 Then
                                    tmp = AccessWhenBlockedSpeedPercent / 100
                                    If tmp = 0 Then tmp = 1
                                    upload *= tmp
                                Else
                                    'full 
                                    tmp = AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                                    If tmp = 0 Then tmp = 1
                                    ' This branch ignores _SetTx, and the result is multiplied by
                                    ' Kbit_Size again when the rate is computed.
                                    upload = tmp
                                End If
                                Dim PCQ_rate As Long
                                If upload > 0 Then
                                    PCQ_rate = upload * MyParams.Kbit_Size
                                Else
                                    PCQ_rate = Long.Parse("1000000000")
                                End If
                                If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    PCQ_brate = upload * MyParams.Kbit_Size + (upload * BurstProz * 10) + 1
                                End If
                                If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na
                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                            ID = GetPCQ_Credit_UP_ID(M.GUID)
                            If ID.Length > 0 Then
                                Dim SB As New System.Text.StringBuilder

                                Dim Upload As Long = _SetTx
                                Dim tmp As Single = 0
                                ' CreditSpeedType 0 scales the upload by CreditSpeedProz / 100.
                                ' Any other value replaces it with CreditSpeedProz × Kbit_Size, or
                                ' 1 if that is 0.
                                If CreditSpeedType = 0 Then
                                    tmp = CreditSpeedProz / 100
                                    If tmp = 0 Then tmp = 1
                                    Upload *= tmp
                                Else
                                    'full
                                    tmp = CreditSpeedProz * MyParams.Kbit_Size
                                    If tmp = 0 Then tmp = 1
                                    Upload = tmp
                                End If


                                Dim PCQ_rate As Long
                                ' A zero credit upload is sent as rate 0 and burst 0.
                                If Upload = 0 Then
                                    PCQ_rate = Upload
                                Else
                                    PCQ_rate = Upload * MyParams.Kbit_Size
                                    If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                End If
                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    PCQ_brate = Upload * MyParams.Kbit_Size + (Upload * BurstProz * 10) + 1
                                    ' Here the burst cap sits inside the non-zero branch, which
                                    ' gives the same result as capping afterwards, since a zero
                                    ' burst is never capped.
                                    If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na
                                End If
                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                            'turbo up
                            ID = GetPCQ_Turbo_UP_ID(M.GUID)
                            If ID.Length > 0 Then
                                Dim setter = Turbo
                                Dim SB As New System.Text.StringBuilder
                                Dim upload As Long = _SetTx
                                ' TurboType 0 multiplies the upload by 1 + TurboProzTx / 100. Any
                                ' other value adds TurboProzTx × Kbit_Size.
                                If setter.TurboType = 0 Then
                                    upload *= (setter.TurboProzTx / 100 + 1)
                                Else
                                    upload += (setter.TurboProzTx * MyParams.Kbit_Size)
                                End If
                                Dim PCQ_rate As Long
                                If upload = 0 Then
                                    PCQ_rate = upload
                                Else
                                    PCQ_rate = upload * MyParams.Kbit_Size
                                    If PCQ_rate > 4294967293 Then PCQ_rate = 4294967293 '4gbit max. na
                                End If

                                Dim PCQ_brate As Long
                                If PCQ_rate = 0 Then
                                    PCQ_brate = 0
                                Else
                                    PCQ_brate = upload * MyParams.Kbit_Size + (upload * BurstProz * 10) + 1
                                End If
                                If PCQ_brate > 4294967294 Then PCQ_brate = 4294967294 '4gbit max. na
                                SB.Append(ReturnWithLen("/queue/type/set"))
                                SB.Append(ReturnWithLen("=numbers=" & ID))
                                SB.Append(ReturnWithLen("=pcq-burst-rate=" & PCQ_brate))
                                SB.Append(ReturnWithLen("=pcq-rate=" & PCQ_rate) & "" & vbNullChar)
                                AddToActionStack(New DelayedAction2(SB, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, ""), O)
                            End If

                        End If
                    Next

                Catch ex As Exception
                    ' Logs and stops the upload walk. Already-queued actions are kept.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Upper-case copy of SQkind, refreshed on every assignment so comparisons can skip calling
    ''' ToUpper each time.
    ''' </summary>
    Friend SQkind_UP As String
    Private _SQkind As String
    Friend Property SQkind As String
        Get
            Return _SQkind
        End Get
        Set(ByVal Value As String)
            _SQkind = Value
            ' Assigning Nothing throws here, because ToUpper is called on the value. _SQkind is
            ' already set at that point.
            SQkind_UP = Value.ToUpper()
        End Set
    End Property

    Friend _TelnetConnection As Long
    Friend Property TelnetConnection As Long
        Get
            Return _TelnetConnection
        End Get
        Set(ByVal value As Long)
            _TelnetConnection = value
        End Set
    End Property

    Private _LinkedFriendlyAccess As Long
    Friend Property LinkedFriendlyAccess As Long
        Get
            Return _LinkedFriendlyAccess
        End Get
        Set(ByVal value As Long)
            ' Only a real change clears _CurFrienlyAccess. Re-assigning the same value keeps the
            ' cached CustomServiceInfo.
            If Not value = _LinkedFriendlyAccess Then
                _LinkedFriendlyAccess = value
                _CurFrienlyAccess = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both fields are filled by the FeeTime setter. FeeDivSecs counts seconds from midnight up to
    ''' FeeTime, and FeeDivSecs2 counts seconds from FeeTime to the next midnight.
    ''' </summary>
    Friend FeeDivSecs, FeeDivSecs2 As Integer 'Kolik kap z hodiny
    Private _FeeTime As String
    Friend Property FeeTime As String
        Get
            Return _FeeTime
        End Get
        Set(ByVal Value As String)
            _FeeTime = Value
            ' Expects "HH:MM". Parts after the second colon are ignored. Input with no colon is
            ' treated as "00:00".
            Dim dataspl = _FeeTime.Split(":"c)
            If dataspl.Length < 2 Then
                ReDim dataspl(1)
                dataspl(0) = "00"
                dataspl(1) = "00"
            End If
            ' A non-numeric hour or minute part is replaced with "00" rather than rejected.
            If Not IsNumeric(dataspl(0)) Then
                dataspl(0) = "00"
            End If
            If Not IsNumeric(dataspl(1)) Then
                dataspl(1) = "00"
            End If
            ' Hours above 23 and minutes above 59 are reset to 00, keeping the seconds arithmetic
            ' within one day.
            If Int(dataspl(0)) > "23" Then dataspl(0) = "00"
            If Int(dataspl(1)) > "59" Then dataspl(1) = "00"

            ' For example, "06:30" gives 3600 × 6 + 60 × 30 = 23400 seconds.
            FeeDivSecs = (3600 * Int(dataspl(0)) + 60 * Int(dataspl(1)))

            ' For "06:30" this is 3600 × 17 + 60 × 30 = 63000, so the two values add up to 86400.
            ' For "00:00" it gives 3600 × 23 + 3600 = 86400.
            FeeDivSecs2 = (3600 * (23 - Int(dataspl(0))) + 60 * (60 - Int(dataspl(1))))

            ' The full-day case from "00:00" is folded to 0.
            If FeeDivSecs2 = 24 * 3600 Then FeeDivSecs2 = 0
        End Set
    End Property

    ''' <summary>
    ''' Stores the queue-type ID for one connection key. The list is scanned from the end and only
    ''' the first matching entry is touched. A non-empty ID overwrites that entry and an empty ID
    ''' removes it. With no match, a new pair is appended even when ID is empty. Any exception, such
    ''' as the list being Nothing, is logged and swallowed.
    ''' </summary>
    Friend Sub SetPCQ_Blocled_UP_ID(ByVal ID As String, ByVal TikName As Long)
        Try
            For chk As Int16 = PCQ_Blocled_UP_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Blocled_UP_ID(chk)) = False Then

                    If PCQ_Blocled_UP_ID(chk).TikName = TikName Then
                        If ID.Length > 0 Then
                            PCQ_Blocled_UP_ID(chk).ID = ID
                        Else
                            PCQ_Blocled_UP_ID.RemoveAt(chk)
                        End If
                        ' Leaves right after the first match, so the append below runs only when
                        ' no entry has this TikName.
                        Exit Sub
                    End If
                End If
            Next
            PCQ_Blocled_UP_ID.Add(New IDsAndTiks4(ID, TikName))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the ID of the last entry whose TikName matches, or "" when none matches or an error
    ''' occurs. The rate setters treat "" as "skip this variant".
    ''' </summary>
    Friend Function GetPCQ_Blocled_UP_ID(ByVal TikName As Long) As String
        Try
            For chk As Int16 = PCQ_Blocled_UP_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Blocled_UP_ID(chk)) = False Then
                    If PCQ_Blocled_UP_ID(chk).TikName = TikName Then
                        Return PCQ_Blocled_UP_ID(chk).ID
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same store/replace/remove rules as the blocked upload helper, applied to the blocked
    ''' download list.
    ''' </summary>
    Friend Sub SetPCQ_Blocled_DOWN_ID(ByVal ID As String, ByVal TikName As Long)
        Try
            For chk As Int16 = PCQ_Blocled_DOWN_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Blocled_DOWN_ID(chk)) = False Then

                    If PCQ_Blocled_DOWN_ID(chk).TikName = TikName Then
                        If ID.Length > 0 Then
                            PCQ_Blocled_DOWN_ID(chk).ID = ID
                        Else
                            PCQ_Blocled_DOWN_ID.RemoveAt(chk)
                        End If
                        Exit Sub
                    End If
                End If
            Next
            PCQ_Blocled_DOWN_ID.Add(New IDsAndTiks4(ID, TikName))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Lookup used by SetRx for the blocked download queue type. It returns "" when nothing is
    ''' stored.
    ''' </summary>
    Friend Function GetPCQ_Blocled_DOWN_ID(ByVal TikName As Long) As String
        Try
            For chk As Int16 = PCQ_Blocled_DOWN_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Blocled_DOWN_ID(chk)) = False Then
                    If PCQ_Blocled_DOWN_ID(chk).TikName = TikName Then
                        Return PCQ_Blocled_DOWN_ID(chk).ID
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Keeps the credit upload IDs under the same rules: an empty ID removes a match, and with no
    ''' match a new pair is appended.
    ''' </summary>
    Friend Sub SetPCQ_Credit_UP_ID(ByVal ID As String, ByVal TikName As Long)
        Try
            For chk As Int16 = PCQ_Credit_UP_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Credit_UP_ID(chk)) = False Then

                    If PCQ_Credit_UP_ID(chk).TikName = TikName Then
                        If ID.Length > 0 Then
                            PCQ_Credit_UP_ID(chk).ID = ID
                        Else
                            PCQ_Credit_UP_ID.RemoveAt(chk)
                        End If
                        Exit Sub
                    End If
                End If
            Next
            PCQ_Credit_UP_ID.Add(New IDsAndTiks4(ID, TikName))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Lookup used by SetTx for the credit upload queue type.
    ''' </summary>
    Friend Function GetPCQ_Credit_UP_ID(ByVal TikName As Long) As String
        Try
            For chk As Int16 = PCQ_Credit_UP_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Credit_UP_ID(chk)) = False Then
                    If PCQ_Credit_UP_ID(chk).TikName = TikName Then
                        Return PCQ_Credit_UP_ID(chk).ID
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Keeps the credit download IDs, matched by TikName from the end of the list.
    ''' </summary>
    Friend Sub SetPCQ_Credit_DOWN_ID(ByVal ID As String, ByVal TikName As Long)
        Try
            For chk As Int16 = PCQ_Credit_DOWN_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Credit_DOWN_ID(chk)) = False Then

                    If PCQ_Credit_DOWN_ID(chk).TikName = TikName Then
                        If ID.Length > 0 Then
                            PCQ_Credit_DOWN_ID(chk).ID = ID
                        Else
                            PCQ_Credit_DOWN_ID.RemoveAt(chk)
                        End If
                        Exit Sub
                    End If
                End If
            Next
            PCQ_Credit_DOWN_ID.Add(New IDsAndTiks4(ID, TikName))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Lookup used by SetRx for the credit download queue type.
    ''' </summary>
    Friend Function GetPCQ_Credit_DOWN_ID(ByVal TikName As Long) As String
        Try
            For chk As Int16 = PCQ_Credit_DOWN_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Credit_DOWN_ID(chk)) = False Then
                    If PCQ_Credit_DOWN_ID(chk).TikName = TikName Then
                        Return PCQ_Credit_DOWN_ID(chk).ID
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Keeps the turbo upload IDs under the same replace, remove and append rules.
    ''' </summary>
    Friend Sub SetPCQ_Turbo_UP_ID(ByVal ID As String, ByVal TikName As Long)
        Try
            For chk As Int16 = PCQ_Turbo_UP_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Turbo_UP_ID(chk)) = False Then

                    If PCQ_Turbo_UP_ID(chk).TikName = TikName Then
                        If ID.Length > 0 Then
                            PCQ_Turbo_UP_ID(chk).ID = ID
                        Else
                            PCQ_Turbo_UP_ID.RemoveAt(chk)
                        End If
                        Exit Sub
                    End If
                End If
            Next
            PCQ_Turbo_UP_ID.Add(New IDsAndTiks4(ID, TikName))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Lookup used by SetTx for the turbo upload queue type.
    ''' </summary>
    Friend Function GetPCQ_Turbo_UP_ID(ByVal TikName As Long) As String
        Try
            For chk As Int16 = PCQ_Turbo_UP_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Turbo_UP_ID(chk)) = False Then
                    If PCQ_Turbo_UP_ID(chk).TikName = TikName Then
                        Return PCQ_Turbo_UP_ID(chk).ID
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Keeps the turbo download IDs that GetPCQ_Turbo_DOWN_ID reads back.
    ''' </summary>
    Friend Sub SetPCQ_PCQ_Turbo_DOWN_ID(ByVal ID As String, ByVal TikName As Long)
        Try
            For chk As Int16 = PCQ_Turbo_DOWN_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Turbo_DOWN_ID(chk)) = False Then

                    If PCQ_Turbo_DOWN_ID(chk).TikName = TikName Then
                        If ID.Length > 0 Then
                            PCQ_Turbo_DOWN_ID(chk).ID = ID
                        Else
                            PCQ_Turbo_DOWN_ID.RemoveAt(chk)
                        End If
                        Exit Sub
                    End If
                End If
            Next
            PCQ_Turbo_DOWN_ID.Add(New IDsAndTiks4(ID, TikName))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Lookup used by SetRx for the turbo download queue type.
    ''' </summary>
    Friend Function GetPCQ_Turbo_DOWN_ID(ByVal TikName As Long) As String
        Try
            For chk As Int16 = PCQ_Turbo_DOWN_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_Turbo_DOWN_ID(chk)) = False Then
                    If PCQ_Turbo_DOWN_ID(chk).TikName = TikName Then
                        Return PCQ_Turbo_DOWN_ID(chk).ID
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Keeps the normal upload IDs under the same rules as the other Set helpers.
    ''' </summary>
    Friend Sub SetPCQ_UP_ID(ByVal ID As String, ByVal TikName As Long)
        Try
            For chk As Int16 = PCQ_UP_ID.Count - 1 To 0 Step -1
                If IsNothing(PCQ_UP_ID(chk)) = False Then

                    If PCQ_UP_ID(chk).TikName = TikName Then
                        If ID.Length > 0 Then
                            PCQ_UP_ID(chk).ID = ID
                        Else
                            PCQ_UP_ID.RemoveAt(chk)
                        End If
                        Exit Sub
                    End If
                End If
            Next
            PCQ_UP_ID.Add(New IDsAndTiks4(ID, TikName))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Each list pairs a router-side queue-type ID with the connection key it belongs to. The rate
    ''' setters read these lists through the Get helpers.
    ''' </summary>
    Friend PCQ_Blocled_UP_ID As List(Of IDsAndTiks4)
    Friend PCQ_Blocled_DOWN_ID As List(Of IDsAndTiks4)
    Friend PCQ_Credit_UP_ID As List(Of IDsAndTiks4)
    Friend PCQ_Credit_DOWN_ID As List(Of IDsAndTiks4)
    Friend PCQ_Turbo_UP_ID As List(Of IDsAndTiks4)
    Friend PCQ_Turbo_DOWN_ID As List(Of IDsAndTiks4)
    Friend PCQ_UP_ID As List(Of IDsAndTiks4)

    ''' <summary>
    ''' Read according to AccessWhenBlockedType: with type 0 it is a percentage of the tariff speed,
    ''' otherwise an absolute amount multiplied by Kbit_Size. 0 is replaced by 1 in both cases.
    ''' </summary>
    Public AccessWhenBlockedSpeedPercent As Single
    Public AccessWhenBlockedType As Integer

    ''' <summary>
    ''' Picks how CreditSpeedProz is applied: 0 means a percentage of the tariff speed, any other
    ''' value means an absolute amount.
    ''' </summary>
    Public CreditSpeedType As Integer
    Friend Information As String

    ''' <summary>
    ''' Cached CustomServiceInfo for LinkedFriendlyAccess. It is reset to Nothing whenever that link
    ''' changes.
    ''' </summary>
    Friend _CurFrienlyAccess As CustomServiceInfo
    ''' <summary>
    ''' Burst factor used in every burst-rate formula here: burst = rate + speed × BurstProz × 10 +
    ''' 1.
    ''' </summary>
    Public BurstProz As Integer
    End Class
End Class
End Namespace
