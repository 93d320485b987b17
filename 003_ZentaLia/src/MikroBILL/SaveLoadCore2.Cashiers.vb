' Rebuilds cashier accounts and turbo entries from XML configuration nodes. Each function reads
' attributes into locals and keeps a default for any attribute that is missing. It then upgrades
' older layouts by comparing CFG_VER, and in places the outer Ver, against thresholds. Finally it
' either updates the object already registered under the same GUID or constructs a new one, calls
' RefDBoj, and returns it. Any exception that reaches the outer Catch is logged through ErrorToLog
' and yields Nothing. CFG_VER defaults to 999, which skips every CFG_VER-gated step and, for
' cashiers, also skips applying column and personal parameters.
Imports System.Xml
Imports MikroBILL.CollectorsCore
Imports MikroBILL.FindIndexCore
Imports MikroBILL.PoolsCore
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Builds or refreshes a cashier from one XML node, looked up by GUID so a reload updates the
    ''' existing object instead of duplicating it. String attributes are converted implicitly to
    ''' Long or Boolean, so a malformed MasterGUID or Enabled value throws into the outer Catch and
    ''' the whole cashier is dropped (Nothing).
    ''' </summary>
    Friend Function GetCashierFromXML(ByVal CashierObj As XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As Settings.CashierInfo
        Try
            Dim CashierGUID As Long = 0
            Dim MasterGUID As Long = 0
            Dim NetMasterGUID As Long = 0
            Dim CashierLogin As String = ""
            Dim CashierPass As String = ""
            Dim CashierPrev As String = ""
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
            Dim Created As Date = Now
            Dim AvailableFrom As String = ""

            Dim UsePHP_API As Boolean = False
            Dim HideObjects As New List(Of ULong)
            Dim ToolPanel As New List(Of ULong)
            ' 7 by 24 grid of Boolean flags, all True until the Access attribute overrides them,
            ' so any cell without stored data stays allowed.
            Dim Access(6, 23) As Boolean

            For i As Integer = 0 To 6
                For j As Integer = 0 To 23
                    Access(i, j) = True
                Next
            Next
            ' Only a numeric GUID is taken; a missing, non-numeric or zero GUID falls through to
            ' the generated one below.
            If Not IsNothing(CashierObj.Attributes("GUID")) AndAlso IsNumeric(CashierObj.Attributes("GUID").Value) Then
                CashierGUID = CashierObj.Attributes("GUID").Value
            End If
            If CashierGUID = 0 Then
                ' Result of GetRandomString with 15 positions and the digits 0 to 9, converted to
                ' Long; 15 digits stay inside the Long range.
                CashierGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            End If
            If Not IsNothing(CashierObj.Attributes("MasterGUID")) Then
                MasterGUID = CashierObj.Attributes("MasterGUID").Value
            End If
            If Not IsNothing(CashierObj.Attributes("NetMasterGUID")) Then
                NetMasterGUID = CashierObj.Attributes("NetMasterGUID").Value
            End If
            If Not IsNothing(CashierObj.Attributes("CashierLogin")) Then
                CashierLogin = CashierObj.Attributes("CashierLogin").Value
            End If
            If Not IsNothing(CashierObj.Attributes("CashierPass")) Then
                ' Password, full name, phone and e-mail are stored passed through Crp, so each is
                ' run through Crp.Decrypt on the way in; the other attributes are read as plain
                ' text.
                CashierPass = Crp.Decrypt(CashierObj.Attributes("CashierPass").Value)
            End If
            If Not IsNothing(CashierObj.Attributes("CashierPrevilegies")) Then
                CashierPrev = CashierObj.Attributes("CashierPrevilegies").Value
            End If

            If Not IsNothing(CashierObj.Attributes("CashierGroups")) Then
                ' Groups are stored as one "||"-separated string, for example "A||B" gives two
                ' entries.
                CashierGroups.AddRange(Split(CashierObj.Attributes("CashierGroups").Value, "||"))
            End If
            If Not IsNothing(CashierObj.Attributes("CashierFIO")) Then
                CashierFIO = Crp.Decrypt(CashierObj.Attributes("CashierFIO").Value)
            End If
            If Not IsNothing(CashierObj.Attributes("CashierTel")) Then
                CashierTel = Crp.Decrypt(CashierObj.Attributes("CashierTel").Value)
            End If
            If Not IsNothing(CashierObj.Attributes("CashierEmail")) Then
                CashierEmail = Crp.Decrypt(CashierObj.Attributes("CashierEmail").Value)
            End If

            If Not IsNothing(CashierObj.Attributes("UseMikroREMOTE")) Then
                UseMikroREMOTE = CashierObj.Attributes("UseMikroREMOTE").Value
            End If

            If Not IsNothing(CashierObj.Attributes("UseAPI_Engine")) Then
                UseAPI_Engine = CashierObj.Attributes("UseAPI_Engine").Value
            End If

            If Not IsNothing(CashierObj.Attributes("UsePHP_API")) Then
                UsePHP_API = CashierObj.Attributes("UsePHP_API").Value
            End If
            If Not IsNothing(CashierObj.Attributes("InitialColumnsParams")) Then
                InitialColumnsParams = CashierObj.Attributes("InitialColumnsParams").Value
            End If
            If Not IsNothing(CashierObj.Attributes("PersonalParams")) Then
                PersonalParams = CashierObj.Attributes("PersonalParams").Value
            End If
            If Not IsNothing(CashierObj.Attributes("Enabled")) Then
                Enabled = CashierObj.Attributes("Enabled").Value
            End If
            If Not IsNothing(CashierObj.Attributes("Comment")) Then
                Comment = CashierObj.Attributes("Comment").Value
            End If

            If Not IsNothing(CashierObj.Attributes("AvailableFrom")) Then
                AvailableFrom = CashierObj.Attributes("AvailableFrom").Value
            End If

            If Not IsNothing(CashierObj.Attributes("Access")) Then
                Try
                    ' Access is a flat comma list in row-major order, 24 values per row.
                    Dim acc As String() = CashierObj.Attributes("Access").Value.Split(",")
                    For i As Integer = 0 To 6
                        For j As Integer = 0 To 23
                            ' i * 23 + j + i equals i * 24 + j, for example i = 2 and j = 5 gives
                            ' 53. Positions past the end of a short list keep True, and each
                            ' present value is converted from its text to Boolean.
                            Dim index As Integer = i * 23 + j + (i)
                            Access(i, j) = If(index < acc.Length, acc(index), True)
                        Next
                    Next
                Catch ex As Exception
                    ' A value that isn't a Boolean stops the loop here; cells already filled keep
                    ' their parsed values and the rest stay True.
                    ErrorToLog(ex)
                End Try
            End If
            ' If Created can't be decoded, the error is ignored and the creation date stays at the
            ' current time.
            Try
                If Not IsNothing(CashierObj.Attributes("Created")) Then
                    Created = DateFromBinary(CashierObj.Attributes("Created").Value)
                End If
            Catch ex As Exception
            End Try
            If Not IsNothing(CashierObj.Attributes("HideObjects")) Then
                Dim hideSpl As String() = CashierObj.Attributes("HideObjects").Value.Split("|")
                For Each hs As String In hideSpl
                    ' Only numeric parts are kept, so empty parts from "||" or a trailing "|" are
                    ' skipped. A numeric part that doesn't fit ULong, such as a negative one,
                    ' throws into the outer Catch.
                    If IsNumeric(hs) Then
                        HideObjects.Add(hs)
                    End If
                Next
            End If
            ' Default toolbar buttons are used when ToolPanel is absent or when the config
            ' predates version 47. In that case, parsed entries are discarded first so only the
            ' default set remains.
            Dim AddDefaultToolPanel As Boolean = True
            If Not IsNothing(CashierObj.Attributes("ToolPanel")) Then
                Dim hideSpl As String() = CashierObj.Attributes("ToolPanel").Value.Split("|")
                For Each hs As String In hideSpl
                    If IsNumeric(hs) Then
                        ' Unlike HideObjects, a per-item conversion failure here is swallowed and
                        ' only that entry is lost.
                        Try
                            ToolPanel.Add(hs)
                        Catch ex As Exception
                        End Try
                    End If
                Next
                If CFG_VER < 47 Then
                    ToolPanel.Clear()
                Else
                    ' From version 47 the stored list is taken as is, even if it parses to no
                    ' entries.
                    AddDefaultToolPanel = False
                End If
            End If
            If AddDefaultToolPanel Then
                ' Each button is kept as the value GetInt64HashCode returns for its menu item
                ' name, the same key form the later StockMenu and GroupsCashAcc checks use.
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
                ' Depends on Ver, not on the CFG_VER parameter. Moves the first eight "||" fields
                ' of the old permission string to their new slots in a 24-entry list, with every
                ' other slot set to "False"; for example, old field 0 lands in slot 8.
                If Ver < 121 Then
                    Dim spl As String() = Split(CashierPrev, "||")
                    Dim lst As New List(Of String)
                    lst.AddRange({False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False})
                    '-- OLD
                    lst(8) = spl(0)     ' VieworEdit
                    lst(7) = spl(1)    '  AllowModem
                    lst(6) = spl(2)    '  AllowDeleteClient
                    lst(11) = spl(3)     ' UseMikrotik_KaDatabase
                    lst(2) = spl(4)     '  UseMikrotik_PPTP
                    lst(5) = spl(5)     '  UseMikroREMOTE
                    lst(4) = spl(6)     '  UseMikrotikRX
                    lst(3) = spl(7)     '  UseMikrotikTX

                    ' If the old string has fewer than eight fields, indexing spl throws. The
                    ' empty Catch then leaves CashierPrev exactly as it was read.
                    CashierPrev = lst.ToArray.MyJoin("||")
                End If
            Catch ex As Exception
            End Try
            ' The three CFG_VER steps run in sequence, so a config at version 5 passes through all
            ' of them. Each one re-splits the current CashierPrev and writes it back before the
            ' next, and an exception keeps what the earlier steps produced.
            Try
                If CFG_VER < 7 Then
                    Dim spl As String() = Split(CashierPrev, "||")
                    ' Pads to 34 entries so fixed indexes up to 33 exist; padded and blank entries
                    ' become "False" in the loop below.
                    ReDim Preserve spl(33)
                    For i As Integer = 0 To spl.Length - 1
                        If IsNothing(spl(i)) Then
                            spl(i) = "False"
                        Else
                            If spl(i).Length = 0 Then spl(i) = "False"
                        End If
                    Next
                    ' Inverts flag 26; CBool throws on a value that isn't Boolean text, which
                    ' abandons this and the later steps.
                    spl(26) = Not CBool(spl(26))
                    CashierPrev = spl.MyJoin("||")
                End If
                If CFG_VER < 19 Then
                    Dim spl As String() = Split(CashierPrev, "||")
                    ReDim Preserve spl(33)
                    For i As Integer = 0 To spl.Length - 1
                        If IsNothing(spl(i)) Then
                            spl(i) = "False"
                        Else
                            If spl(i).Length = 0 Then spl(i) = "False"
                        End If
                    Next
                    spl(28) = True
                    CashierPrev = spl.MyJoin("||")
                End If
                If CFG_VER < 54 Then
                    Dim spl As String() = Split(CashierPrev, "||")
                    ReDim Preserve spl(33)
                    ' This is a comparison, not a double assignment: flag 30 becomes True only
                    ' when flag 23 is exactly "True". There is no blank-filling loop in this step.
                    spl(30) = spl(23) = "True"
                    CashierPrev = spl.MyJoin("||")
                End If
            Catch ex As Exception
            End Try

            ' An existing cashier with the same GUID is updated in place, so other holders of that
            ' object see the new values.
            Dim CFnd As Settings.CashierInfo = FindCashierIndexFromGUID(CashierGUID)
            If IsNothing(CFnd) Then
                CFnd = New Settings.CashierInfo(CashierLogin, CashierPass, CashierPrev, CashierGroups, CashierFIO, CashierGUID, CashierTel, CashierEmail, HideObjects, ToolPanel, MasterGUID, NetMasterGUID, Access)
            Else
                CFnd.CashierLogin = CashierLogin
                CFnd.CashierPassword = CashierPass
                CFnd.CashierPermissions = CashierPrev
                ' Clearing before reassigning also empties the old list object for anyone still
                ' holding a reference to it.
                CFnd.CashierGroups.Clear()
                CFnd.CashierGroups = CashierGroups
                CFnd.CashierFIO = CashierFIO
                CFnd.CashierTel = CashierTel
                CFnd.CashierEmail = CashierEmail
                CFnd.HideObjects.Clear()
                CFnd.HideObjects = HideObjects
                CFnd.ToolPanel.Clear()
                CFnd.ToolPanel = ToolPanel
                CFnd.MasterGUID = MasterGUID
                CFnd.NetMasterGUID = NetMasterGUID
                CFnd.Access = Access
            End If
            ' The fields below are set on both the new and existing paths, since the constructor
            ' does not take them.
            CFnd.UseMikroREMOTE = UseMikroREMOTE
            CFnd.UseAPI_Engine = UseAPI_Engine
            CFnd.UsePHP_API = UsePHP_API
            ' With the default CFG_VER of 999, these two parameters are never applied from XML.
            If CFG_VER < 999 Then
                CFnd.InitialColumnsParams = InitialColumnsParams
                CFnd.PersonalParams = PersonalParams
            End If
            CFnd.Enabled = Enabled
            CFnd.Comment = Comment
            CFnd.Created = Created
            CFnd.AvailableFrom = AvailableFrom
            If CFG_VER < 61 Then     ' 19.02.2020
                ' For configs before 61, administrators get the StockMenu button if their toolbar
                ' doesn't already contain it. IndexOf keeps repeated loads from adding duplicates.
                If CFnd.CheckPermission(CashierPermission.Administration) Then
                    If CFnd.ToolPanel.IndexOf(GetInt64HashCode("StockMenu")) < 0 Then
                        CFnd.ToolPanel.Add(GetInt64HashCode("StockMenu"))
                    End If
                End If
            End If
            If CFG_VER < 89 Then
                '-- Добавим кнопку групповой кассы
                If CFnd.CheckPermission(CashierPermission.Administration) Then
                    If CFnd.ToolPanel.IndexOf(GetInt64HashCode("GroupsCashAcc")) < 0 Then
                        CFnd.ToolPanel.Add(GetInt64HashCode("GroupsCashAcc"))
                    End If
                End If
            End If
            ' Called on both paths once the cashier is fully filled, just before returning it.
            RefDBoj()
            Return CFnd
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Builds or refreshes a turbo entry from one XML node, reusing the entry registered under the
    ''' same GUID. Defaults apply to missing attributes: pause 24 * 60 = 1440, length 60, both
    ''' percentages 100 and cost 100. A malformed numeric or Boolean attribute throws into the outer
    ''' Catch, which logs the error and returns Nothing.
    ''' </summary>
    Friend Function GetTurboFromXML(ByVal Turbos_Node As XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As Settings.TurboInfo
        Try
            Dim Enabled As Boolean = True
            Dim TurboGUID As Long = 0
            Dim TurboName As String = ""
            Dim TurboPause As Long = 24 * 60
            Dim TurboLen As Single = 60
            Dim TurboProzRx As Single = 100
            Dim TurboProzTx As Single = 100
            Dim TurboCost As Single = 100
            Dim TurboType As Integer = 0
            Dim PayTime As Settings.PayTimeInfo = Settings.PayTimeInfo.PreFee
            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Long = 0
            Dim OnCommands As String = ""
            Dim OffCommands As String = ""
            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Long = 0
            Dim LinkedOffScriptGUID As Long = 0

            ' A missing GUID stays 0, and that 0 is what the lookup below searches for.
            If Not IsNothing(Turbos_Node.Attributes("GUID")) Then TurboGUID = Turbos_Node.Attributes("GUID").Value
            If Not IsNothing(Turbos_Node.Attributes("Enabled")) Then Enabled = Turbos_Node.Attributes("Enabled").Value
            If Not IsNothing(Turbos_Node.Attributes("TurboName")) Then TurboName = Turbos_Node.Attributes("TurboName").Value
            If Not IsNothing(Turbos_Node.Attributes("TurboType")) Then TurboType = CInt(Turbos_Node.Attributes("TurboType").Value)
            ' The stored integer is converted straight to PayTimeInfo, keeping PreFee only when
            ' the attribute is absent.
            If Not IsNothing(Turbos_Node.Attributes("PayTime")) Then PayTime = CInt(Turbos_Node.Attributes("PayTime").Value)

            ' BadDecimalSeparator is replaced with GoodDecimalSeparator before the implicit
            ' conversion to Single, so values such as "1,5" and "1.5" read alike.
            If Not IsNothing(Turbos_Node.Attributes("TurboLen")) Then TurboLen = Turbos_Node.Attributes("TurboLen").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            ' The legacy single TurboProz sets both directions; the separate Rx and Tx attributes
            ' read next override it. For example, TurboProz = 50 with TurboProzTx = 75 gives Rx 50
            ' and Tx 75.
            If Not IsNothing(Turbos_Node.Attributes("TurboProz")) Then
                TurboProzRx = Turbos_Node.Attributes("TurboProz").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                TurboProzTx = TurboProzRx
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboProzRx")) Then TurboProzRx = Turbos_Node.Attributes("TurboProzRx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Turbos_Node.Attributes("TurboProzTx")) Then TurboProzTx = Turbos_Node.Attributes("TurboProzTx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)

            If Not IsNothing(Turbos_Node.Attributes("TurboCost")) Then TurboCost = Turbos_Node.Attributes("TurboCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Turbos_Node.Attributes("TurboPause")) Then TurboPause = Turbos_Node.Attributes("TurboPause").Value
            If Not IsNothing(Turbos_Node.Attributes("UseTelnet")) Then UseTelnet = Turbos_Node.Attributes("UseTelnet").Value
            If Not IsNothing(Turbos_Node.Attributes("TelnetConnection")) Then TelnetConnection = Turbos_Node.Attributes("TelnetConnection").Value
            If Not IsNothing(Turbos_Node.Attributes("OnCommands")) Then OnCommands = Turbos_Node.Attributes("OnCommands").Value
            If Not IsNothing(Turbos_Node.Attributes("OffCommands")) Then OffCommands = Turbos_Node.Attributes("OffCommands").Value
            If Not IsNothing(Turbos_Node.Attributes("UseScript")) Then UseScript = Turbos_Node.Attributes("UseScript").Value
            If Not IsNothing(Turbos_Node.Attributes("LinkedOnScriptGUID")) Then LinkedOnScriptGUID = Turbos_Node.Attributes("LinkedOnScriptGUID").Value
            If Not IsNothing(Turbos_Node.Attributes("LinkedOffScriptGUID")) Then LinkedOffScriptGUID = Turbos_Node.Attributes("LinkedOffScriptGUID").Value
            ' Depends on Ver, not CFG_VER: double quotes in older names are turned into single
            ' quotes.
            If Ver < 143 Then TurboName = TurboName.Replace("""", "'")
            If CFG_VER < 23 Then '-- возможно выяснится, что версий имеет смысл оставить именно так
                ''--- Добавим проверку на оплату абонентских платежей с билинга 23.10.15
                Dim PayWithSubscriptionFee As Boolean = False
                If Not IsNothing(Turbos_Node.Attributes("PayWithSubscriptionFee")) Then PayWithSubscriptionFee = Turbos_Node.Attributes("PayWithSubscriptionFee").Value
                ' For configs before 23, a true PayWithSubscriptionFee forces PostFee, overriding
                ' any PayTime attribute read above.
                If PayWithSubscriptionFee Then PayTime = Settings.PayTimeInfo.PostFee
            End If

            Dim CFnd As Settings.TurboInfo

            CFnd = FindTurboFromGUID(TurboGUID)
            If IsNothing(CFnd) Then
                ' Constructor and update paths assign the same core fields. The Telnet and script
                ' fields below are set afterwards on both paths.
                CFnd = New Settings.TurboInfo(TurboGUID, TurboName, TurboLen, TurboProzRx, TurboCost, TurboPause, TurboType, Enabled, PayTime, TurboProzTx)
            Else
                CFnd.Name = TurboName
                CFnd.TurboLen = TurboLen
                CFnd.TurboProzRx = TurboProzRx
                CFnd.TurboCost = TurboCost
                CFnd.TurboPause = TurboPause
                CFnd.TurboType = TurboType
                CFnd.Enabled = Enabled
                CFnd.PayTime = PayTime
                CFnd.TurboProzTx = TurboProzTx
            End If
            CFnd.UseTelnet = UseTelnet
            CFnd.TelnetConnection = TelnetConnection
            CFnd.OnCommands = OnCommands
            CFnd.OffCommands = OffCommands
            CFnd.UseScript = UseScript
            CFnd.LinkedOnScriptGUID = LinkedOnScriptGUID
            CFnd.LinkedOffScriptGUID = LinkedOffScriptGUID
            ' Called once the turbo is filled, on both paths, before the object is returned.
            RefDBoj()
            Return CFnd
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try


    End Function


End Class

End Namespace
