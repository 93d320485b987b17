Imports System.Text

' Web cabinet, API and outside-service helpers: dates for scripts, free addresses of the pools,
' fixed option lists, payment accounts, client fields and address, UserSide, SKAT, Telegram, e-mail.
Partial Module Core

    ''' <summary>
    ''' Set when a client's address changes, so the web cabinet's first free address and login are
    ''' worked out again (NewWeb.MakeWorkparamsString clears it).
    ''' </summary>
    Friend UpdateFirstFree As Boolean = True

    ''' <summary>
    ''' A date as the script engine takes a value back: the date text in quotes.
    ''' </summary>
    Friend Function ReturnDate(D As Object) As String
        Return """" & CStr(D) & """"
    End Function

    ''' <summary>
    ''' The routers a client is served by: those linked to its tariff, or the group's routers when
    ''' the group names any (GUIDs).
    ''' </summary>
    Friend Function GetLinkedTiks(Usr As User) As List(Of Long)
        Dim Res As New List(Of Long)
        Try
            If Usr.Billing.Group.LinkedTiks.Count > 0 Then
                Res.AddRange(Usr.Billing.Group.LinkedTiks)
                Return Res
            End If
            For Each Con As Connection In MyParams.ConnectParams
                If Con.LinkedTarifs.IndexOf(Usr.Billing.Tarif.GUID) > -1 Then Res.Add(Con.GUID)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Returns the free address number NumberOfFree (0 = the first) of a pool, "" when there is
    ''' none. The pool of the group (the client's group, else Group) overrides PoolGUID (the
    ''' second pool for dial-in clients); PoolGUID 0 takes the tariff's (the client's tariff, else
    ''' Tariff); 0 then walks all pools.
    ''' An address is taken when a client holds it on one of the routers Tiks names (an index in
    ''' ConnectParams, router GUIDs or connections; Nothing or -1: any router). LastIndex gets the
    ''' place of the address in the pool.
    ''' </summary>
    Friend Function GetFirstFreeIP(Optional Quiet As Boolean = True, Optional PoolGUID As Long = 0, Optional NumberOfFree As Integer = 0, Optional Tiks As Object = Nothing, Optional USR As User = Nothing, Optional Group As GroupInfo = Nothing, Optional Tariff As TarifInfo = Nothing, Optional SpeedUp As Boolean = False, Optional ByRef LastIndex As Integer = -1) As String
        Dim OutString As String = ""
        Try
            Dim DialIn As Boolean = False
            If Not IsNothing(USR) Then
                DialIn = USR.Autorize.DialIn
                If IsNothing(Group) Then Group = USR.Billing.Group
                If IsNothing(Tariff) Then Tariff = USR.Billing.Tarif
            End If
            If Not IsNothing(Group) AndAlso If(DialIn, Group.LinkedPoolGUID2, Group.LinkedPoolGUID) > 0 Then
                PoolGUID = If(DialIn, Group.LinkedPoolGUID2, Group.LinkedPoolGUID)
            ElseIf PoolGUID = 0 AndAlso Not IsNothing(Tariff) Then
                PoolGUID = If(DialIn, Tariff.LinkedPoolGUID2, Tariff.LinkedPoolGUID)
            End If

            Dim Routers As List(Of Connection) = Nothing
            If TypeOf Tiks Is Integer Then
                If Tiks > -1 AndAlso Tiks < MyParams.ConnectParams.Count Then Routers = New List(Of Connection) From {MyParams.ConnectParams(Tiks)}
            ElseIf TypeOf Tiks Is IEnumerable Then
                Routers = New List(Of Connection)
                For Each T As Object In Tiks
                    If TypeOf T Is Connection Then
                        Routers.Add(T)
                    Else
                        For Each Con As Connection In MyParams.ConnectParams
                            If Con.GUID = CLng(T) Then Routers.Add(Con)
                        Next
                    End If
                Next
                If Routers.Count = 0 Then Routers = Nothing
            End If

            Dim Found As Integer = 0, Place As Integer = 0
            For Each Pool As DHCPpool In MyParams.DHCPPools.ToArray
                If PoolGUID <> 0 AndAlso Pool.GUID <> PoolGUID Then Continue For
                For Each Rng As IPRange In Pool.Ranges
                    If Rng.IsHost Then Continue For
                    Dim First As UInteger = IPtoHostOrder(Rng.StartIP), Last As UInteger = IPtoHostOrder(Rng.StopIP)
                    If First = 0 Or Last < First Then Continue For
                    For A As Long = First To Last
                        Dim IP As String = New Net.IPAddress(BitConverter.GetBytes(CUInt(A)).Reverse.ToArray).ToString
                        If IsNothing(FindUserFromIP2(ConvertIPtoINT(IP), 0, Routers)) Then
                            If Found = NumberOfFree Then
                                LastIndex = Place
                                Return IP
                            End If
                            Found += 1
                        End If
                        Place += 1
                    Next
                Next
            Next
            If Not Quiet Then MsgBox(Strings(220), MsgBoxStyle.Exclamation)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return OutString
    End Function

    Private Function IPtoHostOrder(IP As String) As UInteger
        Dim N As Net.IPAddress = Nothing
        If IsNothing(IP) OrElse Not Net.IPAddress.TryParse(IP.Trim, N) Then Return 0
        Dim B() As Byte = N.GetAddressBytes
        If B.Length <> 4 Then Return 0
        Array.Reverse(B)
        Return BitConverter.ToUInt32(B, 0)
    End Function

    ''' <summary>The priorities a queue takes (1 to 8), the options of the "priority" dropdown.</summary>
    Friend Function GetPriority_List() As List(Of String)
        Return New List(Of String) From {"1", "2", "3", "4", "5", "6", "7", "8"}
    End Function

    ''' <summary>The kinds of simple queue the routers take, the options of the "SQkind" dropdown.</summary>
    Friend Function GetSQkind_List() As List(Of String)
        Return New List(Of String) From {"sfq", "pfifo", "pcq", "cake", "codel"}
    End Function

    ''' <summary>
    ''' The connection a reader runs on: the caller's SQL object, else a new one of its own.
    ''' </summary>
    Private Function PaymentsSQL(Obj As Object, ByRef Own As Boolean) As SQL
        If TypeOf Obj Is SQL Then Return Obj
        Own = True
        Return New SQL("", False, MyParams.UseMySQL, , , True, , )
    End Function

    Private Sub ClosePaymentsSQL(SQLobj As SQL, Own As Boolean)
        Try
            If Own AndAlso Not IsNothing(SQLobj) Then SQLobj.ConnectionClose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the LiqPay accounts (`liqpay_params`) into MyParams.Liqpays. Obj is the SQL
    ''' connection to use, or the settings window's virtual list, whose size is then set; with
    ''' anything else a connection of its own is opened.
    ''' </summary>
    Friend Sub ReadLiqpays(Obj As Object)
        Dim Own As Boolean = False
        Dim SQLobj As SQL = Nothing
        Try
            SQLobj = PaymentsSQL(Obj, Own)
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim temp As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `guid`, `name`, `merchant_tel`, `key_1`, `key_2` FROM `liqpay_params`;")
                If Not IsNothing(temp) Then
                    SyncLock MyParams.Liqpays
                        MyParams.Liqpays.Clear()
                        For Each R As Object() In temp
                            MyParams.Liqpays.Add(New LiqpayInfo(CLng(R(0)), CStr(R(1)), CStr(R(2)), CStr(R(3)), CStr(R(4))))
                        Next
                    End SyncLock
                End If
            End If
            If TypeOf Obj Is ListView Then CType(Obj, ListView).VirtualListSize = MyParams.Liqpays.Count
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ClosePaymentsSQL(SQLobj, Own)
    End Sub

    ''' <summary>
    ''' Loads the YooMoney wallets (`yandex_params`) into MyParams.Yandexes; Obj as for ReadLiqpays.
    ''' </summary>
    Friend Sub ReadYandexes(Obj As Object)
        Dim Own As Boolean = False
        Dim SQLobj As SQL = Nothing
        Try
            SQLobj = PaymentsSQL(Obj, Own)
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim temp As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `guid`, `name`, `yandex_purse`, `key_1` FROM `yandex_params`;")
                If Not IsNothing(temp) Then
                    SyncLock MyParams.Yandexes
                        MyParams.Yandexes.Clear()
                        For Each R As Object() In temp
                            MyParams.Yandexes.Add(New YandexInfo(CLng(R(0)), CStr(R(1)), CStr(R(2)), CStr(R(3))))
                        Next
                    End SyncLock
                End If
            End If
            If TypeOf Obj Is ListView Then CType(Obj, ListView).VirtualListSize = MyParams.Yandexes.Count
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ClosePaymentsSQL(SQLobj, Own)
    End Sub

    ''' <summary>
    ''' Loads the payment plugins' parameters (`payment_params`: guid, name, type, then the tags as
    ''' "key||value||key||value") into MyParams.Payments, once until PaymentParamsInitialized is
    ''' cleared. NowClosing: the program is stopping, nothing is read.
    ''' </summary>
    Friend Sub ReadPaymentParams(Optional SQLobj As SQL = Nothing, Optional NowClosing As Boolean = False)
        Dim Own As Boolean = False
        Try
            If MyParams.PaymentParamsInitialized Or NowClosing Then Exit Sub
            SQLobj = PaymentsSQL(SQLobj, Own)
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim temp As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT * FROM `payment_params`;", False)
                If Not IsNothing(temp) Then
                    MyParams.PaymentParamsInitialized = True
                    MyParams.Payments.Clear()
                    For i = 0 To temp.Count - 1
                        If temp(i).Length > 3 Then
                            Dim Tags As New Dictionary(Of String, Object)
                            Dim TagStr() As String = Split(CStr(temp(i)(3)), "||")
                            If TagStr.Length > 1 Then
                                For si = 0 To TagStr.Length - 2 Step 2
                                    Tags(TagStr(si)) = TagStr(si + 1)
                                Next
                            End If
                            MyParams.Payments.Add(New PaymentTypeInfo(temp(i)(0), temp(i)(1), temp(i)(2), Tags))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ClosePaymentsSQL(SQLobj, Own)
    End Sub

    ''' <summary>Set in a build that shows the Chatra chat in the web cabinet (config.php gets its variables).</summary>
    Friend SHOW_CHATRA As Boolean
    ''' <summary>Set when several billings share one database: the web tables are not checked then.</summary>
    Friend MULTI_BILL_DB As Boolean
    ''' <summary>Handed to the installer's config (SelriVio): the remote part is in a bad state.</summary>
    Friend CurBadRemote As Boolean
    ''' <summary>Handed to the installer's config (SelriVio): install the service only.</summary>
    Friend INSTAL_SVC_ONLY As Boolean

    ''' <summary>True when the text is one IPv4 address (four numbers with dots).</summary>
    Friend Function CheckIPCorrect(IP As String) As Boolean
        If IsNothing(IP) Then Return False
        Return IP.Trim.Split("."c).Length = 4 AndAlso ConvertIPtoINT(IP.Trim) <> 0
    End Function

    ''' <summary>The address of an entry as the number MySQL's INET_ATON gives (a*2^24 + b*2^16 + c*2^8 + d).</summary>
    Friend Function INET_ATON(IP_Obj As IP_MAC_Info) As UInteger
        Return IPtoHostOrder(IP_Obj.IP)
    End Function

    ''' <summary>A phone number as the SMS gateways take it: its digits only.</summary>
    Friend Function PrepareMobTel(Tel As String) As String
        If IsNothing(Tel) Then Return ""
        Return New String(Tel.Where(Function(C) Char.IsDigit(C)).ToArray)
    End Function

    ''' <summary>
    ''' Pings address number Acc of the client from the server. Returns the round trip in
    ''' milliseconds, or the ping's status (or the error) with IsError set. Timeout in milliseconds.
    ''' </summary>
    Friend Function GetPing(Usr As User, Acc As Integer, ByRef IsError As Boolean, Optional Timeout As Integer = 1000) As String
        IsError = False
        Try
            If Timeout <= 0 Then Timeout = 1000
            Using P As New Net.NetworkInformation.Ping
                Dim R = P.Send(Usr.Autorize.IP_MAC(Acc).IP, Timeout)
                If R.Status = Net.NetworkInformation.IPStatus.Success Then Return CStr(R.RoundtripTime)
                IsError = True
                Return R.Status.ToString
            End Using
        Catch ex As Exception
            IsError = True
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Ends the client's live PPP sessions: on every router where one of its addresses holds a
    ''' session, the session is removed, and the client is marked not connected.
    ''' </summary>
    Friend Sub UserDisconnect(Usr As User, Initiator As InitiatorType, InitiatorGUID As Long)
        Try
            For Each MTik As MikroTikObjects In MyParams.MTikObjects.ToArray
                If IsNothing(MTik.MyConnection) Then Continue For
                For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    If Usr.Autorize.IP_MAC(i).GetPPPActiveID(MTik.MyConnection.GUID).Length > 0 Then
                        Usr.Billing.Connected = False
                        AddToActionStack(New DelayedAction2(Nothing, Usr.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.PPPactiveID, Nothing, DelayedAction2.ActionType.Remove, True, ""), MTik)
                    End If
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the client's value of the custom field FieldGUID; a field the client does not hold yet
    ''' is added with the type of its definition (an unknown field is left out). The value is
    ''' converted to the field's type by FieldsAndValues.
    ''' </summary>
    Friend Sub AddFieldValue(Usr As User, FieldGUID As Long, Value As String)
        Try
            Dim MyField As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInUser(Usr, FieldGUID)
            If IsNothing(MyField) Then
                Dim ExField As Settings.Fields = FindIndexCore.FindFields(FieldGUID)
                If IsNothing(ExField) Then Exit Sub
                MyField = New User.PersonalInfo2.FieldsAndValues(FieldGUID, "", ExField.FieldType)
                Usr.PersonalInfo.Fields.Add(MyField)
            End If
            MyField.FieldValue = Value
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the address text (parts separated by SplitChar, as GetAddressFromComponents joins
    ''' them) into the client's AddressComponents: each level is looked up in MyParams.Toponyms
    ''' under the level above and created in `toponyms` when missing. A sixth part "12-A" gives
    ''' house "12" and building "A". Levels after an empty part stay -1.
    ''' </summary>
    Friend Sub SetAddressComponents(Usr As User, Address As String, Optional SplitChar As String = ",")
        Dim SQLobj As SQL = Nothing
        Try
            For n As Integer = Usr.PersonalInfo.AddressComponents.Length - 1 To 0 Step -1
                Usr.PersonalInfo.AddressComponents(n) = -1
            Next
            If IsNothing(Address) OrElse Address.Trim.Length = 0 Then Exit Sub
            Dim ADatas() As String = Split(Address, SplitChar)
            If ADatas.Length = 6 Then
                Dim HS() As String = ADatas(5).Split("-"c)
                If HS.Length = 2 AndAlso HS(1).Length < 5 Then
                    ReDim Preserve ADatas(6)
                    ADatas(5) = HS(0)
                    ADatas(6) = HS(1)
                End If
            End If
            Dim ParentID As Long = 0
            For Lvl As Integer = 0 To Math.Min(ADatas.Length, Usr.PersonalInfo.AddressComponents.Length) - 1
                Dim Name As String = ADatas(Lvl).Trim
                If Name.Length = 0 Then Exit For
                Dim ID As Long = FindIndexCore.FindAddressComponentID(Name, Lvl, ParentID)
                If ID < 0 Then
                    If IsNothing(SQLobj) Then SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
                    ID = CreateToponym(SQLobj, Name, Lvl, ParentID)
                End If
                If ID < 0 Then Exit For
                Usr.PersonalInfo.AddressComponents(Lvl) = ID
                ParentID = ID
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Try
            If Not IsNothing(SQLobj) Then SQLobj.ConnectionClose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds a toponym (address part) of level LVL under ParentID to `toponyms` and to
    ''' MyParams.Toponyms; returns its id, -1 when it could not be written.
    ''' </summary>
    Friend Function CreateToponym(SQLobj As SQL, ToponymName As String, LVL As Integer, ParentID As Long) As Long
        Try
            If ToponymName.Length = 0 OrElse SQLobj.ConnectionError OrElse Not SQLobj.isConnected Then Return -1
            Using cmd As New MySqlConnector.MySqlCommand("INSERT INTO `toponyms` (`name`,`type`,`parent`) VALUES (@name, @type, @parent);", SQLobj.con)
                cmd.Parameters.AddWithValue("@name", ToponymName)
                cmd.Parameters.AddWithValue("@type", LVL)
                cmd.Parameters.AddWithValue("@parent", ParentID)
                cmd.ExecuteNonQuery()
                MyParams.Toponyms.Add(New Settings.ToponymsClass(cmd.LastInsertedId, ToponymName, LVL, ParentID))
                Return cmd.LastInsertedId
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>True while changes are sent to UserSide by its worker (UserSide_BG.ProcessStack).</summary>
    Private Function UserSidePush() As Boolean
        Return MyParams.UseUserSide And Not MyParams.NewUserSide
    End Function

    ''' <summary>
    ''' Queues the client for UserSide: a client without a UserSide id is added (the worker stores
    ''' the id it gets back, then sends the client again), else its data is edited. OnlyNew: queue
    ''' nothing for a client that has an id.
    ''' </summary>
    Friend Sub UpdateUserInUserSide(U As User, Optional OnlyNew As Boolean = False)
        Try
            If Not UserSidePush() Then Exit Sub
            Dim Data As String = "&login=" & Uri.EscapeDataString(U.Autorize.Login) &
                                 "&name=" & Uri.EscapeDataString(U.Autorize.Client) &
                                 "&address=" & Uri.EscapeDataString(U.PersonalInfo.Address) &
                                 "&phone=" & Uri.EscapeDataString(U.PersonalInfo.MobileTel) &
                                 "&email=" & Uri.EscapeDataString(U.PersonalInfo.Mail) &
                                 "&agreement_number=" & Uri.EscapeDataString(U.PersonalInfo.Contract)
            If U.Billing.UserSideID < 0 Then
                MyParams.UserSide_Stack_Commands.Add(New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.Add, U, "&cat=customer&subcat=add" & Data))
            ElseIf Not OnlyNew Then
                MyParams.UserSide_Stack_Commands.Add(New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.Edit, U, "&cat=customer&subcat=edit&id=" & U.Billing.UserSideID & Data))
                MyParams.UserSide_Stack_Commands.Add(New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.UpdateIPInClient, U, ""))
                UpdateUserSideUserTariff(U)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>Queues a change of the client's UserSide balance by Amount (the same call CheckMoney corrects with).</summary>
    Friend Sub UpdateUserSideMoney(U As User, Amount As Single, Comment As String)
        Try
            If Not UserSidePush() OrElse U.Billing.UserSideID < 0 Then Exit Sub
            MyParams.UserSide_Stack_Commands.Add(New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.AddMoney, U,
                String.Format("&cat=customer&subcat=change_balance&id={0}&amount={1}&comment={2}", U.Billing.UserSideID, Math.Round(Amount, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."), Uri.EscapeDataString(If(Comment, "")))))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Queues the tariff for UserSide: added when it has no UserSide id (the worker stores the id
    ''' and sends its clients again), else renamed.
    ''' </summary>
    Friend Sub UpdateUserSideTariff(T As TarifInfo)
        Try
            If Not UserSidePush() OrElse IsNothing(T) Then Exit Sub
            If T.UserSideTariffID < 0 Then
                MyParams.UserSide_Stack_Commands.Add(New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.TariffAdd, T, "&cat=tariff&subcat=add&name=" & Uri.EscapeDataString(T.Name)))
            Else
                MyParams.UserSide_Stack_Commands.Add(New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.TariffEdit, T, "&cat=tariff&subcat=edit&id=" & T.UserSideTariffID & "&name=" & Uri.EscapeDataString(T.Name)))
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>Queues the client's current tariff for UserSide, when both have UserSide ids.</summary>
    Friend Sub UpdateUserSideUserTariff(U As User)
        Try
            If Not UserSidePush() OrElse U.Billing.UserSideID < 0 OrElse U.Billing.Tarif.UserSideTariffID < 0 Then Exit Sub
            MyParams.UserSide_Stack_Commands.Add(New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.ChangeTariff, U, "&cat=customer&subcat=change_tariff&customer_id=" & U.Billing.UserSideID & "&tariff_new_id=" & U.Billing.Tarif.UserSideTariffID))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A client as the JSON object that UserSide reads through the PHP terminal
    ''' (GETCLIENTSFORUSERSIDE): id, login, name, contacts, balance, tariff, group and addresses.
    ''' </summary>
    Friend Function GetUserStringForUserSide(U As User) As String
        Try
            Dim J As New MyJSONwriter
            J.AddParam("id", U.Autorize.ShortGUID)
            J.AddParam("login", U.Autorize.Login, True)
            J.AddParam("name", U.Autorize.Client, True)
            J.AddParam("address", U.PersonalInfo.Address, True)
            J.AddParam("phone", U.PersonalInfo.MobileTel, True)
            J.AddParam("email", U.PersonalInfo.Mail, True)
            J.AddParam("contract", U.PersonalInfo.Contract, True)
            J.AddParam("balance", Math.Round(CDec(U.Billing.Money), 2, MidpointRounding.AwayFromZero))
            J.AddParam("tariff", U.Billing.Tarif.GUID)
            J.AddParam("group", U.Billing.Group.GUID)
            J.writer.WritePropertyName("ip")
            J.writer.WriteStartArray()
            For Each IPM In U.Autorize.IP_MAC.ToArray
                J.StartObject()
                J.AddParam("ip", IPM.IP, True)
                J.AddParam("mac", IPM.MAC, True)
                J.EndObject()
            Next
            J.EndArray()
            Return J.RedadToEnd
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    Private Function IdAndNameForUserSide(ID As Long, Name As String) As String
        Dim J As New MyJSONwriter
        J.AddParam("id", ID)
        J.AddParam("name", Name, True)
        Return J.RedadToEnd
    End Function

    ''' <summary>A tariff for UserSide (GETTARIFFSFORUSERSIDE): id and name.</summary>
    Friend Function GetTariffStringForUserSide(T As TarifInfo) As String
        Return IdAndNameForUserSide(T.GUID, T.Name)
    End Function

    ''' <summary>A group for UserSide: id and name.</summary>
    Friend Function GetGroupStringForUserSide(G As GroupInfo) As String
        Return IdAndNameForUserSide(G.GUID, G.Name)
    End Function

    ''' <summary>A service for UserSide: id and name.</summary>
    Friend Function GetServiceStringForUserSide(S As CustomServiceInfo) As String
        Return IdAndNameForUserSide(S.GUID, S.Name)
    End Function

    ''' <summary>A client status for UserSide: id and name.</summary>
    Friend Function GetStatusStringForUserSide(S As UsersStatusesInfo) As String
        Return IdAndNameForUserSide(S.GUID, S.StatusName)
    End Function

    ''' <summary>A custom field for UserSide: id and name.</summary>
    Friend Function GetFieldStringForUserSide(F As Fields) As String
        Return IdAndNameForUserSide(F.GUID, F.FieldName)
    End Function

    ''' <summary>
    ''' Queues for the SKAT DPI (run over SSH by Skat_BG) the removal of the client's addresses
    ''' from the policing profile ProfileName (the tariff's SKAT_DPI_Name).
    ''' </summary>
    Friend Sub RemoveUserFromSkat(U As User, ProfileName As String)
        Try
            If Not MyParams.SkatSyncEnabled OrElse String.IsNullOrEmpty(ProfileName) Then Exit Sub
            For Each IPM In U.Autorize.IP_MAC.ToArray
                If IPM.IsCorrectIP Then MyParams.Skat_Stack_Commands.Add("fdpi_ctrl del --policing --profile.name " & ProfileName & " --ip " & IPM.IP)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Queues for the SKAT DPI the binding of the client's addresses to its tariff's policing
    ''' profile (SKAT_DPI_Name); a tariff without one binds nothing.
    ''' </summary>
    Friend Sub UpdateUserInSkat(U As User)
        Try
            Dim ProfileName As String = U.Billing.Tarif.SKAT_DPI_Name
            If Not MyParams.SkatSyncEnabled OrElse String.IsNullOrEmpty(ProfileName) Then Exit Sub
            For Each IPM In U.Autorize.IP_MAC.ToArray
                If IPM.IsCorrectIP Then MyParams.Skat_Stack_Commands.Add("fdpi_ctrl load --policing --profile.name " & ProfileName & " --ip " & IPM.IP)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends Text by e-mail to the client's address (subject: Subject, else the informer's sender
    ''' name), on a thread of its own.
    ''' </summary>
    Friend Sub SendEmail(Usr As User, Text As String, Optional Subject As String = "")
        Try
            If IsNothing(Usr) OrElse Usr.PersonalInfo.Mail.Length = 0 Then Exit Sub
            Dim TMM As New Mail(Usr.PersonalInfo.Mail, Text, Usr)
            TMM.Subject = If(Subject.Length > 0, Subject, MyParams.SMSInformer.SMSSenderName)
            TMM.Yell = False
            Dim th As New Threading.Thread(AddressOf TMM.SendMail)
            th.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the client the HTML e-mail template chosen in the informer's settings: Template is
    ''' the template's id, or the array of ids per web language (entry 0 when one text serves all
    ''' languages). -1 sends nothing.
    ''' </summary>
    Friend Sub SendHTMLtemplate(Usr As User, Template As Object)
        Try
            Dim ID As Long = -1
            If IsArray(Template) Then
                Dim Ind As Integer = If(MyParams.SMSInformer.AllLanguagesOneText, 0, CInt(Usr.Billing.UserWEBlanguage))
                If Ind < 0 Or Ind > UBound(Template) Then Ind = 0
                ID = Template(Ind)
            Else
                ID = CLng(Template)
            End If
            If ID < 0 OrElse Usr.PersonalInfo.Mail.Length = 0 Then Exit Sub
            Dim WebT = FindIndexCore.FindWEBTemplateByID(ID)
            If IsNothing(WebT) Then Exit Sub
            Dim TMM As New Mail(Usr.PersonalInfo.Mail, "", Usr)
            TMM.Subject = MyParams.SMSInformer.SMSSenderName
            TMM.Yell = False
            TMM.HTML_File = WebT.FileName
            TMM.IsHTML = True
            Dim th As New Threading.Thread(AddressOf TMM.SendMail)
            th.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>Set once a request to the bot API failed on SSL; later requests then go the other way (AlternateSendToTelegram).</summary>
    Friend TelegramHTTPSerror As Boolean = False

    ''' <summary>
    ''' Sends a bot API request ("token/method?args") the other way, over plain HTTP, and returns
    ''' the answer.
    ''' </summary>
    Friend Function AlternateSendToTelegram(WC As MyWebClient, Request As String) As String
        Try
            Return WC.DownloadMyString("http://api.telegram.org/bot" & Request, 10000)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The Telegram bot that writes to the client: its group's bot, else the first bot card with a
    ''' token (as the web cabinet lists them).
    ''' </summary>
    Friend Function GetTelegramCardFromUser(Usr As User) As SMSCardsInfo
        Try
            Dim Card As SMSCardsInfo = FindIndexCore.FindSMSCardIndexFromGUID(Usr.Billing.Group.ParentTelegramCard)
            If Not IsNothing(Card) AndAlso Card.CardType = SMScard.TelegramBot Then Return Card
            For Each Card In MyParams.SMSCards.ToArray
                If Card.CardType = SMScard.TelegramBot AndAlso Card.ID.Length > 10 Then Return Card
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Points the bot's webhook at the web cabinet (PaySite), where the bot's updates are taken.
    ''' </summary>
    Friend Sub UpdateTelegramHook(Card As SMSCardsInfo)
        Try
            If Card.CardType <> SMScard.TelegramBot OrElse Card.ID.Length <= 10 OrElse MyParams.PaySite.Trim.Length < 9 Then Exit Sub
            Dim Req As String = Card.ID.Trim & "/setWebhook?url=" & Uri.EscapeDataString(MyParams.PaySite.Trim.TrimEnd("/"c) & "/telegram.php")
            Dim Ret As String
            Using WC As New MyWebClient
                If TelegramHTTPSerror Then
                    Ret = AlternateSendToTelegram(WC, Req)
                Else
                    Ret = WC.DownloadMyString("https://api.telegram.org/bot" & Req, 10000)
                End If
            End Using
            WriteToLog("[dbg] Telegram setWebhook = " & Ret, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>Points the webhooks of all bot cards at the web cabinet.</summary>
    Friend Sub UpdateTelegramHooks()
        For Each Card In MyParams.SMSCards.ToArray
            UpdateTelegramHook(Card)
        Next
    End Sub

    ''' <summary>
    ''' The clients as text, one line each: the texts of the client list's columns Columns,
    ''' joined with SepChar (a SepChar inside a text becomes "#SEP#").
    ''' </summary>
    Friend Function ExportUsrData(IndArr() As User, Columns As List(Of Long), SepChar As String) As String
        Dim SB As New StringBuilder(IndArr.Length * 500)
        For Each U As User In IndArr
            Dim Items() As ListViewItem.ListViewSubItem = GetSubitemText(Columns.ToArray, U, U.Billing.Tarif, True)
            Dim Texts As New List(Of String)
            For Each Item In Items
                Texts.Add(Item.Text.Replace(SepChar, "#SEP#"))
            Next
            SB.AppendLine(String.Join(SepChar, Texts))
        Next
        Return SB.ToString
    End Function

    ''' <summary>
    ''' Opens the web cabinet's receipt page (PaySite/kassa/receipt.php) for a payment of the client:
    ''' the client's VAT and the date, or the payment PayID, signed with the MD5 of the cashier login,
    ''' the SHA1 of its password and the site secret. The local console has no cashier of its own:
    ''' login and password are empty. Date: now when none is given.
    ''' </summary>
    Friend Sub PrintReceipt(PaySize As Decimal, Comment As String, Caption As String, Usr As User, Optional DstDate As Date = Nothing, Optional PayID As Long = -1)
        Try
            If MyParams.PaySite.Trim.Length < 9 Then
                MsgBox(Strings(1403), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            If DstDate = Nothing Then DstDate = Now
            Dim CashierLogin As String = "", CashierPassword As String = ""
            Dim addr As String = MyParams.PaySite.Trim.TrimEnd("/"c) & "/kassa/receipt.php?client=" & Usr.Autorize.ShortGUID &
                If(PayID < 0, "&vat=" & Usr.PersonalInfo.MyVAT.ToString.Replace(",", "."), "&payid=" & PayID) &
                "&date=" & DateToUNIXtime(DstDate.ToUniversalTime) &
                "&secret=" & Uri.EscapeDataString(GenerateMD5_UTF8(CashierLogin & SHA1(CashierPassword) & MyParams.EldaTor_Secret)) &
                "&cash=" & CStr(PaySize).Replace(",", ".") & "&comment=" & Uri.EscapeDataString(Comment) & "&secret_login=" & Uri.EscapeDataString(CashierLogin)
            Process.Start(addr)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Reads clients from a text file in the form ExportUsrData writes: one client a line, the
    ''' values of the columns Columns joined with SepChar ("#SEP#" stands for SepChar inside a
    ''' value). A line is matched to a client by its name (column 0). A client found takes the
    ''' line's values when EditRewrite is set; a name not found is added as a new client on the
    ''' tariff of column 1, with the first free address of its pool, when CreateRewrite is set
    ''' (name and login of at least 3 characters, as API_AddClient). Columns taken: 0 name,
    ''' 7 login, 8 password, 16 mobile phone, 21 contract, 22 address, 23 comments, 24 inform,
    ''' 27 e-mail; the others are shown values and are left alone, as are "-" and masked passwords.
    ''' </summary>
    Friend Sub ImportUsrData(FileName As String, Columns As List(Of Long), SepChar As String, CreateRewrite As Boolean, EditRewrite As Boolean, Enc As Encoding)
        Try
            If Columns.IndexOf(0) < 0 OrElse Not IO.File.Exists(FileName) Then Exit Sub
            For Each Line As String In IO.File.ReadAllLines(FileName, Enc)
                Try
                    Dim Vals() As String = Split(Line, SepChar)
                    Dim Val = Function(Col As Long) As String
                                  Dim I As Integer = Columns.IndexOf(Col)
                                  If I < 0 OrElse I >= Vals.Length Then Return Nothing
                                  Dim V As String = Vals(I).Replace("#SEP#", SepChar).Trim
                                  Return If(V = "-", Nothing, V)
                              End Function
                    Dim Name As String = Val(0)
                    If String.IsNullOrEmpty(Name) Then Continue For
                    Dim U As User = FindIndexCore.FindUSRindex2(Name)
                    Dim IsNew As Boolean = IsNothing(U)
                    If IsNew Then
                        If Not CreateRewrite OrElse Name.Length < 3 OrElse If(Val(7), "").Length < 3 Then Continue For
                        U = New User(False)
                        Do While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(U.Autorize.ShortGUID, 0))
                            U.Autorize.ShortGUID = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
                        Loop
                    ElseIf Not EditRewrite Then
                        Continue For
                    End If
                    For Each Col As Long In Columns
                        Dim V As String = Val(Col)
                        If IsNothing(V) Then Continue For
                        Select Case Col
                            Case 0 : U.Autorize.Client = V
                            Case 7 : U.Autorize.Login = V
                            Case 8 : If V.Trim("*"c).Length > 0 Then U.Autorize.Pass = V
                            Case 16 : U.PersonalInfo.MobileTel = V
                            Case 21 : U.PersonalInfo.Contract = V
                            Case 22 : U.PersonalInfo.Address = V
                            Case 23 : U.PersonalInfo.Comments = V
                            Case 24 : U.PersonalInfo.Comments2 = V
                            Case 27 : U.PersonalInfo.Mail = V
                        End Select
                    Next
                    If IsNew Then
                        U.Autorize.IP_MAC.Clear()
                        AddInitServicesForClient(U)
                        U.Billing.ChangeTariffInitiator = 1
                        U.Billing.SetTarif(If(Val(1), ""), False, False, False, False, False, False, False, True, True, False, False)
                        Dim FreeIP As String = GetFirstFreeIP(True, U.Billing.Tarif.LinkedPoolGUID, 0, GetLinkedTiks(U), U, Nothing, Nothing, False, -1)
                        U.Autorize.IP_MAC.Add(New IP_MAC_Info(FreeIP, "", ConvertIPtoINT(FreeIP), "", 0, U))
                        U.Billing.RemovedDate = Date.MaxValue
                        WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Script, 0, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                        If CleanUserAndAdd(U, False) Then InitUser(U, True, False, Nothing)
                    Else
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, 0, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                    End If
                    RefreshWorkparams(U.Billing.Tarif, U.Billing.Group)
                Catch ex As Exception
                    ErrorToLog(ex, Line, False, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Core_Base.MyWebClient is the shared web client (MyWebClient.vb).
    ''' </summary>
    Friend Class MyWebClient
        Inherits Global.MyWebClient
    End Class
End Module
