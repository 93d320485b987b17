' Turns XML nodes from a saved or imported configuration into settings objects for LANs, speed
' tests, binary data, Telnet/SSH connections and cashiers. Each reader copies optional attributes
' into locals that start at defaults. Apart from the binary-data reader, each one then looks the
' item up by GUID and either updates the existing object in place or builds a new one, so
' reloading the same file refreshes objects instead of duplicating them. The Telnet and cashier
' readers also upgrade data written under older config versions, keyed on CFG_VER. Any exception
' is logged through ErrorToLog and the reader returns Nothing, so callers must handle Nothing for
' a bad node.
Imports System.Xml
Imports Newtonsoft.Json
Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Builds or refreshes one LAN entry from a node. A missing GUID attribute leaves LanGUID at 0,
    ''' and that 0 is what gets looked up. When LinkedToTikExt is supplied and the LAN already
    ''' exists, the LAN's previous tik links are appended to it before they are replaced.
    ''' </summary>
    Friend Function GetLanListFromXML(ByVal LANs_Node As XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByRef LinkedToTikExt As List(Of Long) = Nothing) As Settings.LanListInfo
        Try
            Dim LanName As String = ""
            Dim LanGUID As Long = 0L
            Dim LinkedToTik As New List(Of Long)
            ' The six traffic counters reach only the constructor of a new LAN; the update branch
            ' leaves an existing LAN's counters as they were.
            Dim CurDayTraffic As ULong = 0UL
            Dim CurMonthTraffic As ULong = 0UL
            Dim Traffic As ULong = 0UL            ' Трафик Входящий
            Dim CurDayTrafficOut As ULong = 0UL
            Dim CurMonthTrafficOut As ULong = 0UL
            Dim TrafficOut As ULong = 0UL         ' Трафик Исходящий
            Dim NoWriteFlow As Boolean = False

            If Not IsNothing(LANs_Node.Attributes("LanName")) Then LanName = LANs_Node.Attributes("LanName").Value
            If Not IsNothing(LANs_Node.Attributes("GUID")) Then LanGUID = CLng(LANs_Node.Attributes("GUID").Value)

            Dim TrafCostCorrectionRx As String = ""
            ' The decimal separator is normalised before the IsNumeric test, so a value written
            ' with the other separator is still accepted.
            If Not IsNothing(LANs_Node.Attributes("TrafCostCorrectionRx")) Then TrafCostCorrectionRx = LANs_Node.Attributes("TrafCostCorrectionRx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)

            Dim TrafCostCorrectionTx As String = ""
            If Not IsNothing(LANs_Node.Attributes("TrafCostCorrectionTx")) Then TrafCostCorrectionTx = LANs_Node.Attributes("TrafCostCorrectionTx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)

            Dim Lan_IPs As String = ""
            If Not IsNothing(LANs_Node.Attributes("IPs")) Then Lan_IPs = LANs_Node.Attributes("IPs").Value

            Dim UseTrafCost As Boolean = False
            ' The implicit String-to-Boolean conversion accepts "True"/"False" and numeric text;
            ' any other text throws and sends the whole node to the outer Catch.
            If Not IsNothing(LANs_Node.Attributes("UseTrafCost")) Then UseTrafCost = LANs_Node.Attributes("UseTrafCost").Value


            ' A missing attribute leaves an empty string, which is not numeric, so it becomes 100
            ' here (stored as the string "100"); the same holds for Tx below.
            If Not IsNumeric(TrafCostCorrectionRx) Then TrafCostCorrectionRx = 100

            If Not IsNumeric(TrafCostCorrectionTx) Then TrafCostCorrectionTx = 100

            Dim RxTraffic As Single = 100
            Dim TxTraffic As Single = 100

            ' RxTraffic and TxTraffic stay at 100 when their attributes are absent; unparsable
            ' text throws to the outer Catch.
            If Not IsNothing(LANs_Node.Attributes("RxTrafCorrection")) Then RxTraffic = CSng(LANs_Node.Attributes("RxTrafCorrection").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator))

            If Not IsNothing(LANs_Node.Attributes("TxTrafCorrection")) Then TxTraffic = CSng(LANs_Node.Attributes("TxTrafCorrection").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator))

            If Not IsNothing(LANs_Node.Attributes("LinkedToTik")) Then
                ' Split on "||" yields empty pieces around leading, trailing or doubled
                ' separators; the length and IsNumeric checks drop them.
                Dim link_list = Split(LANs_Node.Attributes("LinkedToTik").Value, "||")
                For Each TikID In link_list
                    ' Pieces of one or two characters are skipped as well as empty ones, so an ID
                    ' such as "42" is ignored while "420" is kept.
                    If TikID.Length > 2 Then
                        If IsNumeric(TikID) Then LinkedToTik.Add(CLng(TikID))
                    End If
                Next
            End If

            If Not IsNothing(LANs_Node.Attributes("CurDayTraffic")) Then CurDayTraffic = CULng(LANs_Node.Attributes("CurDayTraffic").Value)
            If Not IsNothing(LANs_Node.Attributes("CurMonthTraffic")) Then CurMonthTraffic = CULng(LANs_Node.Attributes("CurMonthTraffic").Value)
            If Not IsNothing(LANs_Node.Attributes("Traffic")) Then Traffic = CULng(LANs_Node.Attributes("Traffic").Value)

            If Not IsNothing(LANs_Node.Attributes("CurDayTrafficOut")) Then CurDayTrafficOut = CULng(LANs_Node.Attributes("CurDayTrafficOut").Value)
            If Not IsNothing(LANs_Node.Attributes("CurMonthTrafficOut")) Then CurMonthTrafficOut = CULng(LANs_Node.Attributes("CurMonthTrafficOut").Value)
            If Not IsNothing(LANs_Node.Attributes("TrafficOut")) Then TrafficOut = CULng(LANs_Node.Attributes("TrafficOut").Value)

            If Not IsNothing(LANs_Node.Attributes("NoWriteFlow")) Then NoWriteFlow = CBool(LANs_Node.Attributes("NoWriteFlow").Value)

            ' A Nothing result means no LAN with this GUID exists yet, which selects the
            ' constructor path.
            Dim TargetLan As Settings.LanListInfo = FindLanIndexFromGUID2(LanGUID)

            If IsNothing(TargetLan) Then
                TargetLan = New Settings.LanListInfo(LanName, Lan_IPs, UseTrafCost, TrafCostCorrectionRx, TrafCostCorrectionTx, RxTraffic, TxTraffic, LanGUID,
                                                     LinkedToTik, CurDayTraffic, CurMonthTraffic, Traffic, CurDayTrafficOut, CurMonthTrafficOut, TrafficOut)
                TargetLan.NoWriteFlow = NoWriteFlow
            Else
                ' The existing object is updated under its own lock, so other code that locks the
                ' same LanListInfo sees either the old or the new set of fields, never a mix.
                SyncLock TargetLan
                    ' This must run before LinkedToTik is cleared at the end of the block, or the
                    ' caller would receive no previous links.
                    If Not IsNothing(LinkedToTikExt) Then LinkedToTikExt.AddRange(TargetLan.LinkedToTik)
                    TargetLan.Name = LanName
                    ' While IsBadHosts is set, the stored host text and its parsed IpRanges are
                    ' kept, and the IPs from the file are ignored.
                    If Not TargetLan.IsBadHosts Then
                        TargetLan.LanText = Lan_IPs
                        TargetLan.IpRanges = GetAddressesRangeFromLanList(Lan_IPs)
                    End If
                    TargetLan.UseTrafCost = UseTrafCost
                    TargetLan.TrafCostCorrectionRx = TrafCostCorrectionRx
                    TargetLan.TrafCostCorrectionTx = TrafCostCorrectionTx
                    TargetLan.RxTrafCorrection = RxTraffic
                    TargetLan.TxTrafCorrection = TxTraffic
                    ' Clearing before reassigning also empties the old list instance for any code
                    ' that still holds a reference to it.
                    TargetLan.LinkedToTik.Clear()
                    TargetLan.LinkedToTik = LinkedToTik
                    TargetLan.NoWriteFlow = NoWriteFlow
                End SyncLock
            End If
            ' RefDBoj runs on both the create and the update path, after the object is complete.
            RefDBoj()
            Return TargetLan
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a speed-test entry: name, GUID, URL and a size that defaults to Medium. It updates the
    ''' entry found by GUID or constructs a new one. It does not call RefDBoj.
    ''' </summary>
    Friend Function GetSpeedTestFromXML(ByVal SPDs_Node As XmlNode, Optional ByVal IsImport As Boolean = False) As Settings.SpeedTestInfo
        Try
            Dim spName As String = ""
            Dim spGUID As Long = 0L
            Dim spUri As String = ""
            Dim SpeedTestSize As Settings.SpeedTestInfo.SpeedTestSizeInfo = Settings.SpeedTestInfo.SpeedTestSizeInfo.Medium

            If Not IsNothing(SPDs_Node.Attributes("Name")) Then spName = SPDs_Node.Attributes("Name").Value
            If Not IsNothing(SPDs_Node.Attributes("GUID")) Then spGUID = CLng(SPDs_Node.Attributes("GUID").Value)
            If Not IsNothing(SPDs_Node.Attributes("URL")) Then spUri = SPDs_Node.Attributes("URL").Value
            ' The integer attribute is converted straight to the enum with no range check, so a
            ' number outside the enum's named values is stored as it is.
            If Not IsNothing(SPDs_Node.Attributes("SpeedTestSize")) Then SpeedTestSize = CInt(SPDs_Node.Attributes("SpeedTestSize").Value)

            Dim TargetST As Settings.SpeedTestInfo = FindSpeedTestFromGUID(spGUID)

            If IsNothing(TargetST) Then
                TargetST = New Settings.SpeedTestInfo(spGUID, spName, spUri, SpeedTestSize)
            Else
                TargetST.Name = spName
                TargetST.URL = spUri
                TargetST.SpeedTestSize = SpeedTestSize
            End If

            Return TargetST
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a BinaryDataInfo from a node and always creates a new object, with no lookup by GUID.
    ''' The Data attribute passes through BASE64ToUTF8String, and a decoding error sends the node to
    ''' the Catch and returns Nothing.
    ''' </summary>
    Friend Function GetBinaryDataFromXML(ByVal BDs_Node As XmlNode, Optional ByVal IsImport As Boolean = False) As Settings.BinaryDataInfo
        Try
            Dim Base64Name As String = ""
            Dim CashierGUID As Long = 0L
            Dim Base64Data As String = ""

            If Not IsNothing(BDs_Node.Attributes("Name")) Then Base64Name = BDs_Node.Attributes("Name").Value
            If Not IsNothing(BDs_Node.Attributes("CashierGUID")) Then CashierGUID = CLng(BDs_Node.Attributes("CashierGUID").Value)
            If Not IsNothing(BDs_Node.Attributes("Data")) Then Base64Data = BASE64ToUTF8String(BDs_Node.Attributes("Data").Value)

            Dim TargetBD As New Settings.BinaryDataInfo(CashierGUID, Base64Name, Base64Data)

            Return TargetBD
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one Telnet or SSH connection. Port defaults to 23 and Timeout to 10. The password
    ''' passes through Crp.Decrypt. CFG_VER defaults to 999, which skips the old-version rewrite of
    ''' Name and feeds the constructor flag below.
    ''' </summary>
    Friend Function GetTelnetFromXML(ByVal TelnetItem As XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As Settings.TelnetConnectionInfo
        Try
            Dim TelnetGUID As Long = 0L
            Dim IPAddr As String = ""
            Dim Port As Integer = 23
            Dim Login As String = ""
            Dim Pass As String = ""
            Dim Comment As String = ""
            Dim Enabled As Boolean = True

            Dim Name As String = ""

            Dim IsSSH As Boolean = False
            Dim Timeout As Integer = 10

            If Not IsNothing(TelnetItem.Attributes("GUID")) Then TelnetGUID = CLng(TelnetItem.Attributes("GUID").Value)
            If Not IsNothing(TelnetItem.Attributes("Name")) Then Name = TelnetItem.Attributes("Name").Value
            If Not IsNothing(TelnetItem.Attributes("IP")) Then IPAddr = TelnetItem.Attributes("IP").Value
            If Not IsNothing(TelnetItem.Attributes("Port")) Then Port = CInt(TelnetItem.Attributes("Port").Value)
            If Not IsNothing(TelnetItem.Attributes("Login")) Then Login = TelnetItem.Attributes("Login").Value
            If Not IsNothing(TelnetItem.Attributes("Pass")) Then Pass = Crp.Decrypt(TelnetItem.Attributes("Pass").Value, False)
            If Not IsNothing(TelnetItem.Attributes("Comment")) Then Comment = TelnetItem.Attributes("Comment").Value
            If Not IsNothing(TelnetItem.Attributes("Enabled")) Then Enabled = TelnetItem.Attributes("Enabled").Value
            If Not IsNothing(TelnetItem.Attributes("IsSSH")) Then IsSSH = TelnetItem.Attributes("IsSSH").Value
            If Not IsNothing(TelnetItem.Attributes("Timeout")) Then Timeout = CInt(TelnetItem.Attributes("Timeout").Value)

            ' A node with empty IP, login, password and name is treated as no entry: Nothing is
            ' returned and nothing is created or refreshed.
            If IPAddr.Length > 0 Or Login.Length > 0 Or Pass.Length > 0 Or Name.Length > 0 Then

                If Not IsNothing(SLC.OldTelnetConnections) Then

                    ' When an import brings in a GUID that already exists, a new 14-digit numeric
                    ' GUID is generated, and the old/new pair is recorded in
                    ' SLC.OldTelnetConnections. The imported connection is then created under the
                    ' new GUID instead of overwriting the existing one. A string of 14 digits
                    ' always fits in a Long.
                    If IsImport AndAlso Not IsNothing(FindTelnetIndexFromGUID2(TelnetGUID)) Then
                        Dim newTelnetGUID As Long = CLng(GetRandomString(14, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
                        SLC.OldTelnetConnections.Add({TelnetGUID, newTelnetGUID})
                        TelnetGUID = newTelnetGUID
                    End If

                End If

                ' Configs older than version 6 have their name rebuilt from address and port; for
                ' example, IP "a" with port 23 gives "a:23", replacing any Name attribute.
                If CFG_VER < 6 Then Name = IPAddr & ":" & Port

                ' Timeouts outside 1 to 99 are reset to 10; for example, 0 or 120 both become 10.
                If Timeout < 1 Or Timeout > 99 Then Timeout = 10

                ' After a GUID remap on import this lookup finds nothing, so a new object is
                ' constructed.
                Dim TargetTelnet As Settings.TelnetConnectionInfo = FindTelnetIndexFromGUID2(TelnetGUID)

                If IsNothing(TargetTelnet) Then
                    ' The second-to-last-but-one flag is True when CFG_VER was left at its default
                    ' of 999 or MyParams is not yet initialised.
                    TargetTelnet = New Settings.TelnetConnectionInfo(IPAddr, Port, Login, Pass, TelnetGUID, Comment, Enabled, Name,
                                                                     (CFG_VER = 999) Or Not MyParams.Initialized, IsSSH, Timeout)
                Else
                    TargetTelnet.IP = IPAddr
                    TargetTelnet.Port = Port
                    TargetTelnet.Login = Login
                    TargetTelnet.Pass = Pass
                    TargetTelnet.Comment = Comment
                    TargetTelnet.Enabled = Enabled
                    TargetTelnet.Name = Name
                    TargetTelnet.IsSSH = IsSSH
                    TargetTelnet.Timeout = Timeout
                End If
                RefDBoj()
                Return TargetTelnet
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one cashier, fills in a GUID if none is usable, and rebuilds the tool panel. It
    ''' migrates the "||"-separated permission string across config versions, then creates the
    ''' cashier or updates it in place. The fields that the constructor does not take are set
    ''' afterwards on both paths.
    ''' </summary>
    Friend Function GetCashierFromXML(ByVal CashierObj As XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As Settings.CashierInfo
        Try
            Dim CashierGUID As Long = 0L
            Dim MasterGUID As Long = 0L
            Dim NetMasterGUID As Long = 0L
            Dim CashierLogin As String = ""
            Dim CashierPass As String = ""
            Dim CashierPermissions As String = ""
            Dim CashierGroups As New List(Of String)
            Dim CashierFIO As String = ""
            Dim CashierTel As String = ""
            Dim CashierEmail As String = ""
            Dim UseMikroREMOTE As Boolean = False
            Dim UseAPI_Engine As Boolean = False
            Dim InitialColumnsParams As String = ""
            Dim PersonalParams As String = ""
            Dim Enabled As Boolean = True
            Dim Comment As String = ""
            Dim Created As DateTime = Now
            Dim AvailableFrom As String = ""
            Dim UsePHP_API As Boolean = False

            Dim HideObjects As New List(Of ULong)
            Dim ToolPanel As New List(Of ULong)

            ' A non-numeric GUID is ignored rather than thrown, leaving 0 so that a random GUID is
            ' assigned next.
            If Not IsNothing(CashierObj.Attributes("GUID")) Then
                If IsNumeric(CashierObj.Attributes("GUID").Value) Then
                    CashierGUID = CashierObj.Attributes("GUID").Value
                End If
            End If

            ' Cashiers without a usable GUID get a random 15-digit numeric one, which fits in a
            ' Long.
            If CashierGUID = 0L Then CashierGUID = CLng(GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))

            ' These implicit conversions throw on non-numeric text, which sends the whole cashier
            ' to the outer Catch.
            If Not IsNothing(CashierObj.Attributes("MasterGUID")) Then MasterGUID = CashierObj.Attributes("MasterGUID").Value
            If Not IsNothing(CashierObj.Attributes("NetMasterGUID")) Then NetMasterGUID = CashierObj.Attributes("NetMasterGUID").Value
            If Not IsNothing(CashierObj.Attributes("CashierLogin")) Then CashierLogin = CashierObj.Attributes("CashierLogin").Value
            If Not IsNothing(CashierObj.Attributes("CashierPass")) Then CashierPass = Crp.Decrypt(CashierObj.Attributes("CashierPass").Value, False)
            If Not IsNothing(CashierObj.Attributes("CashierPrevilegies")) Then CashierPermissions = CashierObj.Attributes("CashierPrevilegies").Value
            ' Groups are split on "||" with no filtering, so empty strings from stray separators
            ' are kept as group entries.
            If Not IsNothing(CashierObj.Attributes("CashierGroups")) Then CashierGroups.AddRange(Split(CashierObj.Attributes("CashierGroups").Value, "||"))
            If Not IsNothing(CashierObj.Attributes("CashierFIO")) Then CashierFIO = Crp.Decrypt(CashierObj.Attributes("CashierFIO").Value, False)
            If Not IsNothing(CashierObj.Attributes("CashierTel")) Then CashierTel = Crp.Decrypt(CashierObj.Attributes("CashierTel").Value, False)
            If Not IsNothing(CashierObj.Attributes("CashierEmail")) Then CashierEmail = Crp.Decrypt(CashierObj.Attributes("CashierEmail").Value, False)
            If Not IsNothing(CashierObj.Attributes("UseMikroREMOTE")) Then UseMikroREMOTE = CashierObj.Attributes("UseMikroREMOTE").Value
            If Not IsNothing(CashierObj.Attributes("UseAPI_Engine")) Then UseAPI_Engine = CashierObj.Attributes("UseAPI_Engine").Value
            If Not IsNothing(CashierObj.Attributes("UsePHP_API")) Then UsePHP_API = CashierObj.Attributes("UsePHP_API").Value
            If Not IsNothing(CashierObj.Attributes("InitialColumnsParams")) Then InitialColumnsParams = CashierObj.Attributes("InitialColumnsParams").Value
            If Not IsNothing(CashierObj.Attributes("PersonalParams")) Then PersonalParams = CashierObj.Attributes("PersonalParams").Value
            If Not IsNothing(CashierObj.Attributes("Enabled")) Then Enabled = CashierObj.Attributes("Enabled").Value
            If Not IsNothing(CashierObj.Attributes("Comment")) Then Comment = CashierObj.Attributes("Comment").Value
            If Not IsNothing(CashierObj.Attributes("AvailableFrom")) Then AvailableFrom = CashierObj.Attributes("AvailableFrom").Value
            ' A bad Created value is swallowed here, and Created keeps the load time from Now
            ' instead of failing the cashier.
            Try
                If Not IsNothing(CashierObj.Attributes("Created")) Then Created = DateFromBinary(CLng(CashierObj.Attributes("Created").Value))
            Catch ex As Exception
            End Try

            If Not IsNothing(CashierObj.Attributes("HideObjects")) Then
                ' Hidden-object IDs use a single "|" separator; pieces that are not numeric are
                ' dropped.
                Dim objlst = CashierObj.Attributes("HideObjects").Value.Split("|"c)
                For Each strObj In objlst
                    If IsNumeric(strObj) Then HideObjects.Add(CULng(strObj))
                Next
            End If

            Dim AddDefaultTools As Boolean = True
            If Not IsNothing(CashierObj.Attributes("ToolPanel")) Then
                Dim toolpan = CashierObj.Attributes("ToolPanel").Value.Split("|"c)
                For Each strObj In toolpan
                    If IsNumeric(strObj) Then
                        ' The per-item Try drops a single value that CULng cannot hold, such as a
                        ' negative number, without losing the rest of the panel.
                        Try
                            ToolPanel.Add(CULng(strObj))
                        Catch ex As Exception
                        End Try
                    End If
                Next
                ' The stored panel is used only when CFG_VER is 47 or later. For older configs the
                ' parsed list is discarded and the defaults below are used instead, as they are
                ' when the attribute is absent. An attribute that is present but empty under a
                ' newer config gives an empty panel.
                If CFG_VER < 47 Then
                    ToolPanel.Clear()
                Else
                    AddDefaultTools = False
                End If
            End If

            If AddDefaultTools Then
                ' The default panel is these 15 entries, each stored as the GetInt64HashCode of
                ' its menu item name.
                ToolPanel.Add(GetInt64HashCode("ЗапуститьАбонентаToolStripMenuItem"))
                ToolPanel.Add(GetInt64HashCode("ОстановитьАбонентаToolStripMenuItem"))
                ToolPanel.Add(GetInt64HashCode("AddCashMenu"))
                ToolPanel.Add(GetInt64HashCode("РазъединитьToolStripMenuItem"))
                ToolPanel.Add(GetInt64HashCode("PaymentsMenu"))
                ToolPanel.Add(GetInt64HashCode("PlanedPayments"))
                ToolPanel.Add(GetInt64HashCode("NetActivity"))
                ToolPanel.Add(GetInt64HashCode("КартыОплатыToolStripMenuItem"))
                ToolPanel.Add(GetInt64HashCode("SpeedGraph"))
                ToolPanel.Add(GetInt64HashCode("TicketsMenu"))
                ToolPanel.Add(GetInt64HashCode("SendMailMenu"))
                ToolPanel.Add(GetInt64HashCode("SendSMSmenu"))
                ToolPanel.Add(GetInt64HashCode("NewsMenu"))
                ToolPanel.Add(GetInt64HashCode("CopyClinetInfo"))
                ToolPanel.Add(GetInt64HashCode("ClientsOnMap"))
            End If


            Try
                ' This step is gated on Ver, not on the CFG_VER argument. It builds a 24-slot list
                ' of "False" and moves the first eight old flags into their enum positions. If the
                ' old string has fewer than eight parts, the index error is swallowed and the
                ' permissions stay as read.
                If Ver < 121 Then
                    Dim oldPerm = Split(CashierPermissions, "||")
                    Dim newPerm As New List(Of String)({"False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False", "False"})
                    newPerm(Core_Base.CashierPermission.InitPayments) = oldPerm(0)
                    newPerm(Core_Base.CashierPermission.NetInitPayments) = oldPerm(1)
                    newPerm(Core_Base.CashierPermission.InitSignals) = oldPerm(2)
                    newPerm(Core_Base.CashierPermission.NetInitSignals) = oldPerm(3)
                    newPerm(Core_Base.CashierPermission.NetAccessDenied) = oldPerm(4)
                    newPerm(Core_Base.CashierPermission.ViewAllNews) = oldPerm(5)
                    newPerm(Core_Base.CashierPermission.Cashiers) = oldPerm(6)
                    newPerm(Core_Base.CashierPermission.FullNetInfo) = oldPerm(7)
                    CashierPermissions = String.Join("||", newPerm.ToArray)
                End If
            Catch ex As Exception
            End Try

            Try
                If CFG_VER < 7 Then
                    Dim oldPerm = Split(CashierPermissions, "||")
                    ' ReDim Preserve to 33 gives 34 slots (0 to 33). Slots that are new or empty
                    ' become "False"; for example, "True||False" becomes 34 values, the first two
                    ' kept.
                    ReDim Preserve oldPerm(33)
                    For c = 0 To oldPerm.Length - 1
                        If IsNothing(oldPerm(c)) Then
                            oldPerm(c) = "False"
                        Else
                            If oldPerm(c).Length = 0 Then oldPerm(c) = "False"
                        End If
                    Next
                    ' NewsSending is inverted for these old configs. If that slot is not Boolean
                    ' text, CBool throws, and the shared Catch skips this and every later
                    ' migration step.
                    oldPerm(Core_Base.CashierPermission.NewsSending) = Not CBool(oldPerm(Core_Base.CashierPermission.NewsSending))
                    CashierPermissions = String.Join("||", oldPerm)
                End If
                If CFG_VER < 19 Then
                    Dim newPerm = Split(CashierPermissions, "||")
                    ReDim Preserve newPerm(33)
                    For c = 0 To newPerm.Length - 1
                        If IsNothing(newPerm(c)) Then
                            newPerm(c) = "False"
                        Else
                            If newPerm(c).Length = 0 Then newPerm(c) = "False"
                        End If
                    Next
                    ' Configs older than version 19 have TurnOffRestrictions switched on, after
                    ' the same padding to 34 slots.
                    newPerm(Core_Base.CashierPermission.TurnOffRestrictions) = True
                    CashierPermissions = String.Join("||", newPerm)
                End If
                If CFG_VER < 54 Then
                    Dim newPerm = Split(CashierPermissions, "||")
                    ReDim Preserve newPerm(33)
                    ' The right-hand side is a comparison. Payments becomes "True" only when
                    ' MoveDeposits holds "True", and "False" otherwise, including when that slot
                    ' is Nothing after the ReDim.
                    newPerm(Core_Base.CashierPermission.Payments) = newPerm(Core_Base.CashierPermission.MoveDeposits) = "True"
                    CashierPermissions = String.Join("||", newPerm)
                End If
            Catch ex As Exception
            End Try

            ' A Nothing result here selects the constructor path; otherwise the existing cashier
            ' is overwritten field by field.
            Dim TargetCashIndex As Settings.CashierInfo = FindCashierIndexFromGUID(CashierGUID)

            If IsNothing(TargetCashIndex) Then
                TargetCashIndex = New Settings.CashierInfo(CashierLogin, CashierPass, CashierPermissions, CashierGroups, CashierFIO, CashierGUID, CashierTel, CashierEmail, HideObjects,
                                                           ToolPanel, MasterGUID, NetMasterGUID, Nothing)
            Else
                TargetCashIndex.CashierLogin = CashierLogin
                TargetCashIndex.CashierPassword = CashierPass
                TargetCashIndex.CashierPermissions = CashierPermissions
                ' Each list is cleared before the new one is assigned, so any other holder of the
                ' old list instance also sees it emptied.
                TargetCashIndex.CashierGroups.Clear()
                TargetCashIndex.CashierGroups = CashierGroups
                ' The linked groups and tariffs follow the new list.
                TargetCashIndex.ProcessCashierGroups()
                TargetCashIndex.CashierFIO = CashierFIO
                TargetCashIndex.CashierTel = CashierTel
                TargetCashIndex.CashierEmail = CashierEmail
                TargetCashIndex.HideObjects.Clear()
                TargetCashIndex.HideObjects = HideObjects
                TargetCashIndex.ToolPanel.Clear()
                TargetCashIndex.ToolPanel = ToolPanel
                TargetCashIndex.MasterGUID = MasterGUID
                TargetCashIndex.NetMasterGUID = NetMasterGUID
            End If

            ' These fields are not constructor arguments, so they are applied here on both the
            ' create and the update path.
            TargetCashIndex.UseMikroREMOTE = UseMikroREMOTE
            TargetCashIndex.UseAPI_Engine = UseAPI_Engine
            TargetCashIndex.UsePHP_API = UsePHP_API
            TargetCashIndex.InitialColumnsParams = InitialColumnsParams
            TargetCashIndex.PersonalParams = PersonalParams
            TargetCashIndex.Enabled = Enabled
            TargetCashIndex.Comment = Comment
            TargetCashIndex.Created = Created
            TargetCashIndex.AvailableFrom = AvailableFrom

            ' For configs older than 61 or 89, cashiers with Administration permission get the
            ' StockMenu and then the GroupsCashAcc panel entry. The IndexOf check prevents a
            ' duplicate when the entry is already present.
            If CFG_VER < 61 Then If TargetCashIndex.CheckPermission(Core_Base.CashierPermission.Administration) Then If TargetCashIndex.ToolPanel.IndexOf(GetInt64HashCode("StockMenu")) < 0 Then TargetCashIndex.ToolPanel.Add(GetInt64HashCode("StockMenu"))
            If CFG_VER < 89 Then If TargetCashIndex.CheckPermission(Core_Base.CashierPermission.Administration) Then If TargetCashIndex.ToolPanel.IndexOf(GetInt64HashCode("GroupsCashAcc")) < 0 Then TargetCashIndex.ToolPanel.Add(GetInt64HashCode("GroupsCashAcc"))

            ' RefDBoj runs only after every field, including the version-based panel additions,
            ' has been set.
            RefDBoj()

            Return TargetCashIndex
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
