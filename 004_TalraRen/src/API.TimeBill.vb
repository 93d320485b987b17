' Turns stored configuration into runtime objects: XML nodes become money accounts and cashiers,
' and a time-billing string becomes per-interval speed or cost objects for clients, tariffs and
' LAN interfaces, or a flat 24-hour table. The billing string holds records split by "/\". Each
' record starts with an "HH:MM  --  HH:MM" range, followed by "||"-separated fields: Rx, Tx,
' priority, comment, GUID, a select flag and a day number. Money-account parsing looks up the
' shared MoneyAccounts list through FindMoneyAccountFromGUID, so an account already loaded is
' updated in place instead of being built again. Numeric text has BadDecimalSeparator replaced by
' GoodDecimalSeparator before conversion. ExecuteCommandByPath sends a command over SVC_Connector
' and matches the reply to the request by a random GUID.
Partial Public Class API

    ''' <summary>
    ''' Searched newest-first by FindMoneyAccountFromGUID; it must be assigned before any lookup,
    ''' otherwise the lookup logs the error and returns Nothing.
    ''' </summary>
    Friend MoneyAccounts As List(Of MoneyAccountInfo)


    ''' <summary>
    ''' Reads the optional Name, GUID, Comment and Money attributes, defaulting to "", 0, "" and 0.
    ''' If an account with that GUID already exists, its fields are overwritten under a lock on that
    ''' object, so the same instance held elsewhere sees the new values; otherwise a new account is
    ''' built with API_BG. Any failure outside the Money block is logged and Nothing is returned.
    ''' </summary>
    Friend Function GetMoneyAccountFromXML(ByVal Bonus_Node As Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As MoneyAccountInfo
        Try
            Dim Name_ As String = ""
            Dim GUID_ As Long = 0
            Dim Comment_ As String = ""
            Dim Money_ As Decimal
            Money_ = 0
            If Not IsNothing(Bonus_Node.Attributes("Name")) Then Name_ = Bonus_Node.Attributes("Name").Value
            If Not IsNothing(Bonus_Node.Attributes("GUID")) Then GUID_ = CType(Bonus_Node.Attributes("GUID").Value, Long)
            If Not IsNothing(Bonus_Node.Attributes("Comment")) Then Comment_ = Bonus_Node.Attributes("Comment").Value
            ' A bad Money value is logged on its own and leaves the amount at 0, so the rest of
            ' the account still loads.
            Try
                If Not IsNothing(Bonus_Node.Attributes("Money")) Then Money_ = CType(Bonus_Node.Attributes("Money").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator), Decimal)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' A node without a GUID attribute keeps GUID_ at 0, so every such node resolves to the
            ' same account with GUID 0, if one exists.
            Dim U As MoneyAccountInfo = FindMoneyAccountFromGUID(GUID_)
            If IsNothing(U) Then
                U = New MoneyAccountInfo(GUID_, Name_, CType(Money_, Single), Comment_, API_BG)
            Else
                SyncLock U
                    U._Name = Name_
                    U._Comment = Comment_
                    ' The Decimal parsed above is stored as Single, the same narrowing used when a
                    ' new account is constructed.
                    U._Money = CType(Money_, Single)
                End SyncLock
            End If
            Return U
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a Cashier from attributes; each missing attribute keeps its default: empty text,
    ''' Created = Now, Enabled = True and both feature flags False. The password, full name, phone
    ''' and email attributes go through BILL_Crp.Decrypt before use. A failure outside the Access
    ''' block, such as a non-numeric GUID or a failed Decrypt call, is logged and yields Nothing.
    ''' </summary>
    Friend Function GetCashierFromXML(ByVal CashierObj As Xml.XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As Cashier
        Try
            Dim Login_ As String = ""
            Dim GUID_ As Long
            Dim Passwd_ As String = ""
            Dim Previlegies_ As String = ""
            Dim FIO_ As String = ""
            Dim Tel_ As String = ""
            Dim Email_ As String = ""
            Dim Groups_ As New List(Of String)
            Dim UseMikroREMOTE_ As Boolean = False
            Dim UseAPI_Engine_ As Boolean = False
            Dim Comment_ As String = ""
            Dim InitialColumnsParams As String = ""
            Dim PersonalParams As String = ""
            Dim Created As Date = Now
            Dim Enabled As Boolean = True
            ' The access grid is 7 days by 24 hours; Boolean cells start False, so a cashier with
            ' no Access attribute has every hour False.
            Dim Access As Boolean(,) = New Boolean(6, 23) {}
            If Not IsNothing(CashierObj.Attributes("GUID")) Then GUID_ = CType(CashierObj.Attributes("GUID").Value, Long)
            If Not IsNothing(CashierObj.Attributes("Created")) Then Created = DateFromBinary(CType(CashierObj.Attributes("Created").Value, Long))
            If Not IsNothing(CashierObj.Attributes("CashierLogin")) Then Login_ = CashierObj.Attributes("CashierLogin").Value
            If Not IsNothing(CashierObj.Attributes("CashierPass")) Then Passwd_ = BILL_Crp.Decrypt(CashierObj.Attributes("CashierPass").Value, True)
            If Not IsNothing(CashierObj.Attributes("CashierFIO")) Then FIO_ = BILL_Crp.Decrypt(CashierObj.Attributes("CashierFIO").Value, True)
            If Not IsNothing(CashierObj.Attributes("CashierTel")) Then Tel_ = BILL_Crp.Decrypt(CashierObj.Attributes("CashierTel").Value, True)
            If Not IsNothing(CashierObj.Attributes("CashierEmail")) Then Email_ = BILL_Crp.Decrypt(CashierObj.Attributes("CashierEmail").Value, True)
            If Not IsNothing(CashierObj.Attributes("UseMikroREMOTE")) Then UseMikroREMOTE_ = CType(CashierObj.Attributes("UseMikroREMOTE").Value, Boolean)
            If Not IsNothing(CashierObj.Attributes("UseAPI_Engine")) Then UseAPI_Engine_ = CType(CashierObj.Attributes("UseAPI_Engine").Value, Boolean)
            If Not IsNothing(CashierObj.Attributes("Enabled")) Then Enabled = CType(CashierObj.Attributes("Enabled").Value, Boolean)
            If Not IsNothing(CashierObj.Attributes("Comment")) Then Comment_ = CashierObj.Attributes("Comment").Value
            If Not IsNothing(CashierObj.Attributes("InitialColumnsParams")) Then InitialColumnsParams = CashierObj.Attributes("InitialColumnsParams").Value
            If Not IsNothing(CashierObj.Attributes("PersonalParams")) Then PersonalParams = CashierObj.Attributes("PersonalParams").Value
            If Not IsNothing(CashierObj.Attributes("CashierPrevilegies")) Then Previlegies_ = CashierObj.Attributes("CashierPrevilegies").Value
            If Not IsNothing(CashierObj.Attributes("CashierGroups")) Then Groups_.AddRange(Split(CashierObj.Attributes("CashierGroups").Value, "||"))
            If Not IsNothing(CashierObj.Attributes("Access")) Then
                Try
                    ' The attribute is a comma-separated list of flags in day-major order: all 24
                    ' hours of day 0, then day 1, and so on.
                    Dim Params As String() = CashierObj.Attributes("Access").Value.Split(","c)
                    For D As Integer = 0 To 6
                        For T As Integer = 0 To 23
                            ' D * 23 + T + D equals D * 24 + T, the flat index of hour T on day D;
                            ' for D = 2 and T = 5 it is 53.
                            Dim Idx As Integer = D * 23 + T + D
                            ' Positions past the end of the list become True, so a short list sets
                            ' the missing hours True. A value CBool cannot read throws; the error
                            ' is logged and that cell and every later one stay False.
                            Access(D, T) = CBool(If(Idx < Params.Length, Params(Idx), CObj(True)))
                        Next
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If
            Return New Cashier(GUID_, FIO_, Login_, Passwd_, Tel_, Email_, Enabled, UseMikroREMOTE_, UseAPI_Engine_, Comment_, Created, API_BG, Access)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns each billing record into a client speed interval. Only the part before ":" on each
    ''' side of "  --  " is read, so minutes are dropped: "08:30  --  17:45" gives 8 and 17. Records
    ''' without "  --  " or with four or fewer "||" fields are skipped. An exception while building
    ''' an interval is caught outside the loop, so the remaining records are not read and the list
    ''' built so far is returned.
    ''' </summary>
    Friend Function GetTimeBill(ByVal U As Client, ByVal TimeBillingData As String) As List(Of Client.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval)
        Dim _SpeedIntervals As New List(Of Client.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval)
        Try
            Dim TimeIntervals As String() = Strings.Split(TimeBillingData, "/\")
            Dim Rx(23) As Long
            Dim Tx(23) As Long
            Dim Comment(23) As String
            Dim Priority(23) As Integer
            Dim Access24h(6, 23) As Boolean
            TimeBill(TimeIntervals, Rx, Tx, Priority, Comment, Access24h, False)
            For Each SrcTimeIntervals As String In TimeIntervals
                Dim SubRows As String() = Strings.Split(SrcTimeIntervals, "  --  ")
                Dim SubRows2 As String() = Strings.Split(SrcTimeIntervals, "||")
                If SubRows.Length > 1 Then
                    Dim HH1 As String() = Strings.Split(SubRows(0), ":")
                    Dim HH2 As String() = Strings.Split(SubRows(1), ":")
                    Dim t1 As Integer = CInt(HH1(0))
                    Dim t2 As Integer = CInt(HH2(0))
                    Dim Select_ As Boolean = True
                    Dim Day As DayOfWeek = DayOfWeek.Monday
                    ' Field positions after the "||" split: 0 time range, 1 Rx, 2 Tx, 3 priority,
                    ' 4 comment, 5 GUID, 6 select flag, 7 day.
                    If SubRows2.Length > 4 Then
                        Try
                            ' The select flag defaults to True; when field 6 is absent or
                            ' unreadable, the conversion throws, the error is logged and the
                            ' default stays.
                            If SubRows2.Length > 5 Then Select_ = CBool(SubRows2(6))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Try
                            ' The day number is cast to DayOfWeek, where 0 is Sunday and 6 is
                            ' Saturday; without a readable day field the interval is set to
                            ' Monday.
                            If SubRows2.Length > 6 Then Day = CInt(SubRows2(7))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Dim TimeInterval As New Client.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval(U, CType(SubRows2(5), Long), t1, t2, CType(SubRows2(1), Long), CType(SubRows2(2), Long), CType(SubRows2(3), Integer), SubRows2(4), Select_, Day)
                        _SpeedIntervals.Add(TimeInterval)
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return _SpeedIntervals
    End Function

    ''' <summary>
    ''' Parses records the same way as GetTimeBill, but reads fields 1 to 3 as Single values after
    ''' the decimal separator is replaced, producing tariff traffic-cost intervals. As there, one
    ''' record that fails to convert stops the rest and returns the list built so far.
    ''' </summary>
    Friend Function GetTimeBill2(ByVal T As Tariff, ByVal TimeBillingData As String) As List(Of Tariff.BillingInfo.VariableTrafficCostInfo)
        Dim _VariableTrafficCostIntervals As New List(Of Tariff.BillingInfo.VariableTrafficCostInfo)
        Try
            Dim TimeIntervals As String() = Strings.Split(TimeBillingData, "/\")
            Dim Rx(23) As Long
            Dim Tx(23) As Long
            Dim Comment(23) As String
            Dim Priority(23) As Integer
            Dim Access24h(6, 23) As Boolean
            TimeBill(TimeIntervals, Rx, Tx, Priority, Comment, Access24h, False)
            For Each SrcTimeIntervals As String In TimeIntervals
                Dim SubRows As String() = Strings.Split(SrcTimeIntervals, "  --  ")
                Dim SubRows2 As String() = Strings.Split(SrcTimeIntervals, "||")
                If SubRows.Length > 1 Then
                    Dim HH1 As String() = Strings.Split(SubRows(0), ":")
                    Dim HH2 As String() = Strings.Split(SubRows(1), ":")
                    Dim t1 As Integer = CInt(HH1(0))
                    Dim t2 As Integer = CInt(HH2(0))
                    Dim Select_ As Boolean = True
                    Dim Day As DayOfWeek = DayOfWeek.Monday
                    If SubRows2.Length > 4 Then
                        Try
                            If SubRows2.Length > 5 Then Select_ = CBool(SubRows2(6))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Try
                            If SubRows2.Length > 6 Then Day = CInt(SubRows2(7))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Dim VariableTrafficCostInterval As New Tariff.BillingInfo.VariableTrafficCostInfo _
                            (T, CType(SubRows2(5), Long), t1, t2, CType(SubRows2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single), CType(SubRows2(2).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single), CType(SubRows2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single), SubRows2(4), Select_, Day)
                        _VariableTrafficCostIntervals.Add(VariableTrafficCostInterval)
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return _VariableTrafficCostIntervals
    End Function

    ''' <summary>
    ''' Parses records the same way as GetTimeBill, building LAN interface speed intervals with Rx
    ''' and Tx read as Long after the decimal separator is replaced.
    ''' </summary>
    Friend Function GetTimeBill3(ByVal T As LANInterface, ByVal TimeBillingData As String) As List(Of LANInterface.SpeedAndTimeInterval)
        Dim _SpeedIntervals As New List(Of LANInterface.SpeedAndTimeInterval)
        Try
            Dim TimeIntervals As String() = Strings.Split(TimeBillingData, "/\")
            Dim Rx(23) As Long
            Dim Tx(23) As Long
            Dim Comment(23) As String
            Dim Priority(23) As Integer
            Dim Access24h(6, 23) As Boolean
            TimeBill(TimeIntervals, Rx, Tx, Priority, Comment, Access24h, False)
            For Each SrcTimeIntervals As String In TimeIntervals
                Dim SubRows As String() = Strings.Split(SrcTimeIntervals, "  --  ")
                Dim SubRows2 As String() = Strings.Split(SrcTimeIntervals, "||")
                If SubRows.Length > 1 Then
                    Dim HH1 As String() = Strings.Split(SubRows(0), ":")
                    Dim HH2 As String() = Strings.Split(SubRows(1), ":")
                    Dim t1 As Integer = CInt(HH1(0))
                    Dim t2 As Integer = CInt(HH2(0))
                    Dim Select_ As Boolean = True
                    Dim Day As DayOfWeek = DayOfWeek.Monday
                    If SubRows2.Length > 4 Then
                        Try
                            If SubRows2.Length > 5 Then Select_ = CBool(SubRows2(6))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Try
                            If SubRows2.Length > 6 Then Day = CInt(SubRows2(7))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        ' A non-numeric priority is replaced by 1 before conversion, so a blank or
                        ' text priority field does not stop the remaining records from loading.
                        If IsNumeric(SubRows2(3)) = False Then SubRows2(3) = CStr(1)
                        Dim TimeInterval As New LANInterface.SpeedAndTimeInterval(T, CType(SubRows2(5), Long), t1, t2, CType(SubRows2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Long), CType(SubRows2(2).Replace(BadDecimalSeparator, GoodDecimalSeparator), Long), CType(SubRows2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator), Integer), SubRows2(4), Select_, Day)
                        _SpeedIntervals.Add(TimeInterval)
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return _SpeedIntervals
    End Function

    ''' <summary>
    ''' Parses records the same way as GetTimeBill3, for tariff speed limits, but without the
    ''' priority fallback, so a non-numeric priority stops the remaining records.
    ''' </summary>
    Friend Function GetTimeBill4(ByVal T As Tariff, ByVal TimeBillingData As String) As List(Of Tariff.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval)
        Dim _SpeedIntervals As New List(Of Tariff.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval)
        Try
            Dim TimeIntervals As String() = Strings.Split(TimeBillingData, "/\")
            Dim Rx(23) As Long
            Dim Tx(23) As Long
            Dim Comment(23) As String
            Dim Priority(23) As Integer
            Dim Access24h(6, 23) As Boolean
            TimeBill(TimeIntervals, Rx, Tx, Priority, Comment, Access24h, False)
            For Each SrcTimeIntervals As String In TimeIntervals
                Dim SubRows As String() = Strings.Split(SrcTimeIntervals, "  --  ")
                Dim SubRows2 As String() = Strings.Split(SrcTimeIntervals, "||")
                If SubRows.Length > 1 Then
                    Dim HH1 As String() = Strings.Split(SubRows(0), ":")
                    Dim HH2 As String() = Strings.Split(SubRows(1), ":")
                    Dim t1 As Integer = CInt(HH1(0))
                    Dim t2 As Integer = CInt(HH2(0))
                    Dim Select_ As Boolean = True
                    Dim Day As DayOfWeek = DayOfWeek.Monday
                    If SubRows2.Length > 4 Then
                        Try
                            If SubRows2.Length > 5 Then Select_ = CBool(SubRows2(6))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Try
                            If SubRows2.Length > 6 Then Day = CInt(SubRows2(7))
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Dim TimeInterval As New Tariff.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval _
                            (T, CType(SubRows2(5), Long), t1, t2, CType(SubRows2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Long), CType(SubRows2(2).Replace(BadDecimalSeparator, GoodDecimalSeparator), Long), CType(SubRows2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator), Integer), SubRows2(4), Select_, Day)
                        _SpeedIntervals.Add(TimeInterval)
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return _SpeedIntervals
    End Function

    ''' <summary>
    ''' Flattens records into four 24-entry arrays indexed by hour and resizes the ByRef arrays, so
    ''' callers may pass Nothing or shorter arrays. Priority starts at 1 when A is True and at 8
    ''' otherwise. Rx, Tx and comment keep their existing values for hours no record covers. Later
    ''' records overwrite earlier ones where their hours overlap.
    ''' </summary>
    Friend Sub TimeBill(ByVal TimeBillingData As String(), ByRef TopRx24h As Long(), ByRef TopTx24h As Long(), ByRef Priority24h As Integer(), ByRef Comment24h As String(), ByRef Access As Boolean(,), Optional ByVal A As Boolean = False)
        Try
            ReDim Preserve TopRx24h(23)
            ReDim Preserve TopTx24h(23)
            ReDim Preserve Priority24h(23)
            ReDim Preserve Comment24h(23)
            ' ReDim Preserve on a two-dimensional array may change only the last dimension, so an
            ' Access array whose first dimension is not 7 throws here, and the call ends with the
            ' error logged.
            ReDim Preserve Access(6, 23)

            '7 дней в неделе
            '24 часа в сутках
            For t As Integer = 0 To 23
                Priority24h(t) = If(A, 1, 8)
            Next

            If IsNothing(TimeBillingData) = False Then
                Dim ARR_INDX As Integer = TimeBillingData.Length - 1
                For I As Integer = 0 To ARR_INDX
                    ' Records of seven characters or fewer, such as the empty string left by a
                    ' trailing "/\", are skipped.
                    If TimeBillingData(I).Length > 7 Then
                        Dim Params() As String = Split(TimeBillingData(I), "||")
                        For IND As Integer = 0 To 23
                            Dim SubRows As String() = Strings.Split(Params(0), "  --  ")
                            If SubRows.Length > 1 Then
                                Dim HH1 As String() = Strings.Split(SubRows(0), ":")
                                Dim HH2 As String() = Strings.Split(SubRows(1), ":")
                                Dim t1 As Integer = CInt(HH1(0))
                                Dim t2 As Integer = CInt(HH2(0))

                                ' An hour is covered when t1 <= hour < t2, so "08:00  --  12:00"
                                ' fills hours 8 to 11, and a range that crosses midnight, such as
                                ' "22:00  --  02:00", fills none.
                                If IND >= t1 And IND < t2 Then
                                    ' Values are read as Single and then converted by CLng or
                                    ' CInt, which round halves to even: "2.5" gives 2 and "3.5"
                                    ' gives 4.
                                    TopRx24h(IND) = CLng(CType(Params(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single))
                                    TopTx24h(IND) = CLng(CType(Params(2).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single))
                                    Priority24h(IND) = CInt(CType(Params(3).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single))
                                    Comment24h(IND) = CType(Params(4), String)
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Scans from the end, so when GUIDs are duplicated the most recently appended account wins; no
    ''' match, or MoneyAccounts being Nothing, returns Nothing.
    ''' </summary>
    Public Function FindMoneyAccountFromGUID(ByVal GUID As Long) As MoneyAccountInfo
        Try
            For I As Integer = MoneyAccounts.Count - 1 To 0 Step -1
                If MoneyAccounts(I).GUID = GUID Then Return MoneyAccounts(I)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The not-connected exception is raised outside the Try, so it reaches the caller, while
    ''' failures after that point are logged and return Nothing.
    ''' </summary>
    Public Function ExecuteCommandByPath(ByVal CMD As String) As String
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            ' Sixteen random decimal digits always fit in a Long, whose maximum has 19 digits;
            ' this value tags the request so its reply can be matched.
            Dim GUID As Long = CType(GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), Long)
            Dim _SendString As New Text.StringBuilder
            AddArgsToString(_SendString, GUID, CMD)
            SVC_Connector.Send("EXECUTECOMMANDBYPATH" & Chr(1) & _SendString.ToString, Nothing)
            ' The reply is looked up by the same GUID; element 2 of the returned waiter holds the
            ' response text.
            Dim W As Object = GetWaiter(GUID, False, False, False)
            If Not IsNothing(W) Then
                Return CType(W(2), String)
            Else
                ' When no reply is found, a fixed JSON error with code 99 is returned rather than
                ' Nothing, so callers can tell a silent server from a local exception.
                Return "{""return"":""Server did not respond"", ""code"": 99}"
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Describes a named field with an action string and a type that defaults to a text value.
    ''' </summary>
    Public Class Fields

        Friend GUID As Long = 0
        Friend FieldType As FieldTypeInfo = FieldTypeInfo.TextValue
        Friend FieldName As String = ""
        Friend FieldAction As String = ""

        Sub New(ByVal GUID_ As Long, ByVal FieldName_ As String, ByVal FieldAction_ As String, ByVal FieldType_ As FieldTypeInfo)
            ' Any GUID below 9999, including 0 or a negative number, is treated as unassigned and
            ' replaced by a random 16-digit number.
            If GUID_ < 9999 Then GUID_ = CType(GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), Long)
            GUID = GUID_
            FieldName = FieldName_
            FieldAction = FieldAction_
            FieldType = FieldType_
        End Sub

    End Class

    ''' <summary>
    ''' Pairs a name with data carried as a string.
    ''' </summary>
    Friend Class BinaryDataInfo

        Friend Name As String = ""
        Friend Data As String = ""

        Friend Sub New(ByVal _Name As String, ByVal _Data As String)
            Name = _Name
            Data = _Data
        End Sub

    End Class

    Partial Public Class RADIUS_Attribute_Info

        Public ReadOnly Property GUID As Integer
            Get
                Return _GUID
            End Get
        End Property

        Friend _Parent As Object

        Friend API_Parent As API

    End Class

End Class
