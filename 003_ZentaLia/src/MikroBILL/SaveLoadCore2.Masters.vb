' Reads settings objects (network-activity masters, masters, user statuses, shortcuts, custom
' fields, selling points, triggers and DHCP pools) from XML element attributes. Each reader
' follows the same path. It fills local defaults, overwrites them from whichever attributes are
' present (decrypting some with Crp.Decrypt), looks up an existing object by GUID through
' FindIndexCore, and then either updates that object in place or constructs a new one. Because
' found objects are mutated rather than replaced, any holder of them sees the new values. Any
' exception is passed to ErrorToLog and turned into a Nothing result, so callers must check for
' Nothing.
Namespace ZentaLia
Partial Friend Class SaveLoadCore2

    ''' <summary>
    ''' Returns the registered NetActivityMasterInfo with the node's GUID, refreshed from the node,
    ''' or a newly constructed one when no object with that GUID is found.
    ''' </summary>
    Friend Function GetNetActivityMasterFromXML(Master_Node As Xml.XmlNode, Optional IsImport As Boolean = False) As Settings.NetActivityMasterInfo
        Try
            ' These defaults stay in place for any missing attribute, so a node without GUID is
            ' looked up as ID 0, and a node without Enabled yields an enabled master.
            Dim ID As Long = 0
            Dim Name As String = ""
            Dim SecondName As String = ""
            Dim ThirdName As String = ""
            Dim Login As String = ""
            Dim Password As String = ""
            Dim Enabled As Boolean = True
            Dim Tel As String = ""
            Dim Comment As String = ""
            Dim Email As String = ""

            ' The attribute text is converted implicitly to Long; a non-numeric GUID throws,
            ' reaches the Catch below, and the method returns Nothing.
            If Not IsNothing(Master_Node.Attributes("GUID")) Then ID = Master_Node.Attributes("GUID").Value
            ' Name parts, login, password, phone and email are stored encrypted and pass through
            ' Crp.Decrypt; Comment and Enabled are read as plain attribute text.
            If Not IsNothing(Master_Node.Attributes("Name")) Then Name = Crp.Decrypt(Master_Node.Attributes("Name").Value, False)
            If Not IsNothing(Master_Node.Attributes("SecondName")) Then SecondName = Crp.Decrypt(Master_Node.Attributes("SecondName").Value, False)
            If Not IsNothing(Master_Node.Attributes("ThirdName")) Then ThirdName = Crp.Decrypt(Master_Node.Attributes("ThirdName").Value, False)
            If Not IsNothing(Master_Node.Attributes("Login")) Then Login = Crp.Decrypt(Master_Node.Attributes("Login").Value, False)
            If Not IsNothing(Master_Node.Attributes("Password")) Then Password = Crp.Decrypt(Master_Node.Attributes("Password").Value, False)
            ' The text is converted implicitly to Boolean, so "True"/"False" work, and other text
            ' throws into the Catch.
            If Not IsNothing(Master_Node.Attributes("Enabled")) Then Enabled = Master_Node.Attributes("Enabled").Value
            If Not IsNothing(Master_Node.Attributes("Tel")) Then Tel = Crp.Decrypt(Master_Node.Attributes("Tel").Value, False)
            If Not IsNothing(Master_Node.Attributes("Comment")) Then Comment = Master_Node.Attributes("Comment").Value
            If Not IsNothing(Master_Node.Attributes("Email")) Then Email = Crp.Decrypt(Master_Node.Attributes("Email").Value, False)

            ' When a match is found, the same instance is modified below, so lists already holding
            ' it change without being re-added.
            Dim Master As Settings.NetActivityMasterInfo = FindIndexCore.FindNetworkActivityMasterFromGUID(ID)

            If IsNothing(Master) Then
                Master = New Settings.NetActivityMasterInfo(Name, SecondName, ThirdName, Tel, Comment, ID, Email, Login, Password, Enabled)
            Else
                ' Every field is overwritten, including from defaults, so an attribute missing
                ' from the node clears the stored value (a missing Email sets Email to "").
                Master.Name = Name
                Master.SecondName = SecondName
                Master.ThirdName = ThirdName
                Master.Login = Login
                Master.Password = Password
                Master.Enabled = Enabled
                Master.Tel = Tel
                Master.Comment = Comment
                Master.Email = Email
            End If

            Return Master
        Catch ex As Exception
            ' Failures in conversion, decryption or lookup all end here; the error is logged and
            ' Nothing is returned instead of a partial object.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same read-lookup-update flow as GetNetActivityMasterFromXML, plus linked user/cashier flags,
    ''' a CFG_VER-dependent name format, and NeedUpd, which reports through ByRef whether an
    ''' existing master's FIO2 changed.
    ''' </summary>
    Friend Function GetMasterFromXML(Master_Node As Xml.XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = &H3E7, Optional ByRef NeedUpd As Boolean = False) As Settings.MasterInfo
        Try
            Dim ID As Long = 0
            Dim Name As String = ""
            Dim SecondName As String = ""
            Dim ThirdName As String = ""
            Dim Login As String = ""
            Dim Password As String = ""
            Dim Enabled As Boolean = True
            ' Both linked-creation flags default to False when their attributes are absent.
            Dim CreateLinkedUser As Boolean = False
            Dim CreateLinkedCashier As Boolean = False
            Dim Tel As String = ""
            Dim Comment As String = ""
            Dim Email As String = ""
            If Not IsNothing(Master_Node.Attributes("GUID")) Then ID = Master_Node.Attributes("GUID").Value
            If Not IsNothing(Master_Node.Attributes("Name")) Then Name = Crp.Decrypt(Master_Node.Attributes("Name").Value, False)
            If Not IsNothing(Master_Node.Attributes("SecondName")) Then SecondName = Crp.Decrypt(Master_Node.Attributes("SecondName").Value, False)
            If Not IsNothing(Master_Node.Attributes("ThirdName")) Then ThirdName = Crp.Decrypt(Master_Node.Attributes("ThirdName").Value, False)
            If Not IsNothing(Master_Node.Attributes("Login")) Then Login = Crp.Decrypt(Master_Node.Attributes("Login").Value, False)
            If Not IsNothing(Master_Node.Attributes("Password")) Then Password = Crp.Decrypt(Master_Node.Attributes("Password").Value, False)
            If Not IsNothing(Master_Node.Attributes("Enabled")) Then Enabled = Master_Node.Attributes("Enabled").Value
            If Not IsNothing(Master_Node.Attributes("Tel")) Then Tel = Crp.Decrypt(Master_Node.Attributes("Tel").Value, False)
            If Not IsNothing(Master_Node.Attributes("Comment")) Then Comment = Master_Node.Attributes("Comment").Value
            If Not IsNothing(Master_Node.Attributes("CreateLinkedUser")) Then CreateLinkedUser = Master_Node.Attributes("CreateLinkedUser").Value
            If Not IsNothing(Master_Node.Attributes("CreateLinkedCashier")) Then CreateLinkedCashier = Master_Node.Attributes("CreateLinkedCashier").Value
            If Not IsNothing(Master_Node.Attributes("Email")) Then Email = Crp.Decrypt(Master_Node.Attributes("Email").Value, False)


            ' For CFG_VER below 74 the three name parts come from the single FIO attribute and
            ' replace whatever Name, SecondName and ThirdName were read above.
            If CFG_VER < 74 Then
                Dim FIO As String = ""
                ' Each pair of spaces is collapsed once before splitting, so "X  Y" becomes "X Y"
                ' and splits into two parts.
                If Not IsNothing(Master_Node.Attributes("FIO")) Then FIO = Crp.Decrypt(Master_Node.Attributes("FIO").Value, False).Replace("  ", " ")
                ' When FIO is absent, FIO stays "" and Split returns one empty element, so
                ' SecondName becomes "".
                Dim FIOarr() = FIO.Split(" "c)
                ' Parts are taken in order: "X Y Z" gives SecondName X, Name Y, ThirdName Z, while
                ' "X" alone sets only SecondName and leaves Name and ThirdName as read from their
                ' attributes.
                SecondName = FIOarr(0)
                If FIOarr.Length > 1 Then Name = FIOarr(1)
                If FIOarr.Length > 2 Then ThirdName = FIOarr(2)
            End If

            Dim Master = FindIndexCore.FindMasterFromGUID(ID)

            If IsNothing(Master) Then
                Master = New Settings.MasterInfo(Name, SecondName, ThirdName, Tel, Comment, ID, Email, Login, Password, CreateLinkedUser, CreateLinkedCashier, Enabled)
            Else
                ' FIO2 is captured before the name fields change so the value read after the
                ' updates can be compared with it.
                Dim LastFIO2 As String = Master.FIO2
                Master.Name = Name
                Master.SecondName = SecondName
                Master.ThirdName = ThirdName
                Master.Login = Login
                Master.Password = Password
                Master.Tel = Tel
                Master.Comment = Comment
                Master.Email = Email
                Master.Enabled = Enabled
                Master.CreateLinkedUser = CreateLinkedUser
                Master.CreateLinkedCashier = CreateLinkedCashier
                ' NeedUpd becomes True only when FIO2 differs after the update; for a newly
                ' constructed master this line is skipped and the caller's value is left as
                ' passed.
                NeedUpd = Not Master.FIO2 = LastFIO2
            End If

            Return Master
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads a user status (name and colour) by GUID, updating the found status or creating a new
    ''' one.
    ''' </summary>
    Friend Function GetStatusFromXML(Status_Node As Xml.XmlNode, Optional IsImport As Boolean = False) As Settings.UsersStatusesInfo
        Try
            Dim ID As Long = 0
            Dim Name As String = ""
            ' Color has no explicit initializer, so a missing StatusColor attribute gives 0.
            Dim Color As Integer

            If Not IsNothing(Status_Node.Attributes("GUID")) Then ID = Status_Node.Attributes("GUID").Value
            If Not IsNothing(Status_Node.Attributes("StatusName")) Then Name = Status_Node.Attributes("StatusName").Value
            ' The colour is stored as integer text and converted implicitly; non-numeric text
            ' throws into the Catch.
            If Not IsNothing(Status_Node.Attributes("StatusColor")) Then Color = Status_Node.Attributes("StatusColor").Value

            Dim Status = FindIndexCore.FindStatus(ID)

            If IsNothing(Status) Then
                Status = New Settings.UsersStatusesInfo(ID, Name, Color)
            Else
                Status.StatusName = Name
                Status.StatusColor = Color
            End If

            Return Status
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds or refreshes a ShortcutInfo, including the HTTP request settings, which are applied
    ''' after the lookup on both the new and existing paths.
    ''' </summary>
    Friend Function GetShortcutFromXML(Shortcuts_Node As Xml.XmlNode, Optional IsImport As Boolean = False) As Settings.ShortcutInfo
        Try
            Dim ID As Long = 0
            Dim Name As String = ""
            Dim ShortcutType As Integer = 0
            Dim Command As String = ""
            Dim LinkedObject As Long = 0
            Dim FileName As String = ""
            Dim CRC As String = ""
            ' KeyCombination and IconID default to -1 when their attributes are absent, unlike the
            ' other numeric fields, which default to 0.
            Dim KeyCombination As Long = -1
            Dim IconID As Long = -1
            Dim POST_Query As String = ""
            Dim UseBasicAuth As Boolean = False
            Dim HTTP_Headers As New List(Of SMSCardsInfo.HTTP_Header_Info)
            Dim HTTP_Basic_Login As String = ""
            Dim HTTP_Basic_Password As String = ""
            ' This user-agent string is used only when the node has no HTTP_UserAgent attribute.
            Dim UserAgent As String = "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36"
            Dim Content As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.URLENCODE

            If Not IsNothing(Shortcuts_Node.Attributes("GUID")) Then ID = Shortcuts_Node.Attributes("GUID").Value
            If Not IsNothing(Shortcuts_Node.Attributes("Name")) Then Name = Shortcuts_Node.Attributes("Name").Value
            If Not IsNothing(Shortcuts_Node.Attributes("ShortcutType")) Then ShortcutType = Shortcuts_Node.Attributes("ShortcutType").Value
            If Not IsNothing(Shortcuts_Node.Attributes("Command")) Then Command = Shortcuts_Node.Attributes("Command").Value
            If Not IsNothing(Shortcuts_Node.Attributes("LinkedObject")) Then LinkedObject = Shortcuts_Node.Attributes("LinkedObject").Value
            If Not IsNothing(Shortcuts_Node.Attributes("FileName")) Then FileName = Shortcuts_Node.Attributes("FileName").Value
            If Not IsNothing(Shortcuts_Node.Attributes("CRC")) Then CRC = Shortcuts_Node.Attributes("CRC").Value
            If Not IsNothing(Shortcuts_Node.Attributes("ShortcutKeys")) Then KeyCombination = Shortcuts_Node.Attributes("ShortcutKeys").Value
            If Not IsNothing(Shortcuts_Node.Attributes("IconID")) Then IconID = Shortcuts_Node.Attributes("IconID").Value
            If Not IsNothing(Shortcuts_Node.Attributes("POST_Query")) Then POST_Query = Shortcuts_Node.Attributes("POST_Query").Value
            If Not IsNothing(Shortcuts_Node.Attributes("UseBasicAuth")) Then UseBasicAuth = Shortcuts_Node.Attributes("UseBasicAuth").Value
            ' The HTTP basic-auth login and password are read as plain attribute text, without
            ' Crp.Decrypt.
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Basic_Login")) Then HTTP_Basic_Login = Shortcuts_Node.Attributes("HTTP_Basic_Login").Value
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Basic_Password")) Then HTTP_Basic_Password = Shortcuts_Node.Attributes("HTTP_Basic_Password").Value
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_UserAgent")) Then UserAgent = Shortcuts_Node.Attributes("HTTP_UserAgent").Value
            ' The attribute text is converted to the enum through its underlying number, and a
            ' value that cannot convert throws into the Catch.
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Content")) Then Content = Shortcuts_Node.Attributes("HTTP_Content").Value

            ' Headers are stored as name||value pairs joined by "/\": "A||1/\B||2" yields two
            ' headers, and any entry that does not split into exactly two parts, such as "X" or
            ' "A||B||C", is dropped.
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Headers")) Then
                For Each HEADER_STR In Split(Shortcuts_Node.Attributes("HTTP_Headers").Value, "/\")
                    Dim HEADER_ARR = Split(HEADER_STR, "||")
                    If HEADER_ARR.Length = 2 Then
                        Dim HeaderInfo As New SMSCardsInfo.HTTP_Header_Info(HEADER_ARR(0), HEADER_ARR(1))
                        If Not IsNothing(HeaderInfo) Then HTTP_Headers.Add(HeaderInfo)
                    End If
                Next
            End If


            ' The lookup result decides whether the constructor runs; either way, the same object
            ' then receives the HTTP fields below.
            Dim Shortcut As Settings.ShortcutInfo = FindIndexCore.FindShortcuts(ID)

            If IsNothing(Shortcut) Then
                ' The constructor takes only the basic fields, so the request settings and
                ' ShortcutKeys must be assigned afterwards.
                Shortcut = New Settings.ShortcutInfo(ID, Name, ShortcutType, Command, LinkedObject, FileName, CRC, IconID)
            Else
                Shortcut.Name = Name
                Shortcut.ShortcutType = ShortcutType
                Shortcut.Command = Command
                Shortcut.LinkedObject = LinkedObject
                Shortcut.FileName = FileName
                Shortcut.CRC = CRC
                Shortcut.IconID = IconID
            End If
            ' These assignments sit outside the If so a new shortcut and an updated one both get
            ' the node's HTTP settings, with defaults wherever attributes are missing.
            Shortcut.POST_Query = POST_Query
            Shortcut.UseBasicAuth = UseBasicAuth
            Shortcut.HTTP_Basic_Login = HTTP_Basic_Login
            Shortcut.HTTP_Basic_Password = HTTP_Basic_Password
            Shortcut.UserAgent = UserAgent
            Shortcut.Content = Content
            ' The header list built above replaces the shortcut's list outright instead of being
            ' merged into it.
            Shortcut.HTTP_Headers = HTTP_Headers
            Shortcut.ShortcutKeys = KeyCombination
            Return Shortcut
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads a custom field definition (name, type and parent list) and creates or updates the
    ''' Fields object with the node's GUID.
    ''' </summary>
    Friend Function GetFieldsFromXML(Fields_Node As Xml.XmlNode, Optional IsImport As Boolean = False) As Settings.Fields
        Try
            Dim ID As Long = 0
            Dim Name As String = ""
            Dim FieldType As Integer = 0
            Dim ParentArray As New List(Of String)

            If Not IsNothing(Fields_Node.Attributes("GUID")) Then ID = Fields_Node.Attributes("GUID").Value


            ' ParentArray entries are joined by "||"; duplicates and empty entries are skipped, so
            ' "A||B||A||" yields A and B in first-seen order.
            If Not IsNothing(Fields_Node.Attributes("ParentArray")) Then
                For Each PARNAME In Split(Fields_Node.Attributes("ParentArray").Value, "||")
                    If ParentArray.IndexOf(PARNAME) < 0 And PARNAME.Length > 0 Then ParentArray.Add(PARNAME)
                Next
            End If
            If Not IsNothing(Fields_Node.Attributes("FieldName")) Then Name = Fields_Node.Attributes("FieldName").Value
            If Not IsNothing(Fields_Node.Attributes("FieldType")) Then FieldType = Fields_Node.Attributes("FieldType").Value

            ' On an existing object, the parent list is replaced by a new array rather than merged
            ' with the old one.
            Dim Flds As Settings.Fields = FindIndexCore.FindFields(ID)

            If IsNothing(Flds) Then
                Flds = New Settings.Fields(ID, Name, FieldType, ParentArray.ToArray)
            Else
                Flds.FieldName = Name
                Flds.FieldType = FieldType
                Flds.ParentArray = ParentArray.ToArray
            End If

            Return Flds
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads a selling point's name, address and contacts by GUID, creating or updating it, and
    ''' then calls RefDBoj.
    ''' </summary>
    Friend Function GetSellingPointFromXML(Selling_Node As Xml.XmlNode, Optional IsImport As Boolean = False) As Settings.SellingPointInfo
        Try
            Dim ID As Long = 0
            Dim Name As String = ""
            Dim Address As String = ""
            Dim Contacts As String = ""

            If Not IsNothing(Selling_Node.Attributes("GUID")) Then ID = Selling_Node.Attributes("GUID").Value
            If Not IsNothing(Selling_Node.Attributes("Address")) Then Address = Selling_Node.Attributes("Address").Value
            If Not IsNothing(Selling_Node.Attributes("Contacts")) Then Contacts = Selling_Node.Attributes("Contacts").Value
            If Not IsNothing(Selling_Node.Attributes("Name")) Then Name = Selling_Node.Attributes("Name").Value

            Dim SellingPoint As Settings.SellingPointInfo = FindIndexCore.FindSellingPointIndexFromGUID2(ID)

            If IsNothing(SellingPoint) Then
                SellingPoint = New Settings.SellingPointInfo(ID, Name, Address, Contacts)
            Else
                SellingPoint.Name = Name
                SellingPoint.Address = Address
                SellingPoint.Contacts = Contacts
            End If
            ' RefDBoj is called on every successful parse here, whether the point was found or
            ' newly created; the DHCP pool reader does the same.
            RefDBoj()
            Return SellingPoint
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads a trigger's settings and linked-object list; CFG_VER decides whether one fixed linked
    ''' ID is appended.
    ''' </summary>
    Friend Function GetTriggerFromXML(Triggers_Node As Xml.XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = &H3E7) As Settings.TriggerInfo
        Try
            Dim Enabled As Boolean = True
            Dim TrType As Integer = 0
            Dim GUID As Long = 0
            Dim Name As String = ""
            ' TelnetGUID keeps this default when the node has no TelnetGUID attribute, while
            ' ScriptGUID and GUID default to 0.
            Dim TelnetGUID As Long = 1440
            Dim TelnetCommands As String = ""
            Dim ScriptGUID As Long = 0
            Dim TrafLimit As String = ""
            Dim TrafType As Integer = 0
            Dim TrafCalculationType As Integer = 0
            ' UseScript has no initializer, so it is False unless the attribute is present.
            Dim UseScript As Boolean
            Dim TicksWithoutPing As Integer = 0
            Dim RunsCount As Integer = 0
            Dim LinkedObjects As New List(Of Long)

            If Not IsNothing(Triggers_Node.Attributes("GUID")) Then GUID = Triggers_Node.Attributes("GUID").Value
            If Not IsNothing(Triggers_Node.Attributes("Enabled")) Then Enabled = Triggers_Node.Attributes("Enabled").Value
            If Not IsNothing(Triggers_Node.Attributes("Name")) Then Name = Triggers_Node.Attributes("Name").Value
            If Not IsNothing(Triggers_Node.Attributes("TriggerType")) Then TrType = Triggers_Node.Attributes("TriggerType").Value
            If Not IsNothing(Triggers_Node.Attributes("TrafLimit")) Then TrafLimit = Triggers_Node.Attributes("TrafLimit").Value
            If Not IsNothing(Triggers_Node.Attributes("TrafType")) Then TrafType = Triggers_Node.Attributes("TrafType").Value
            If Not IsNothing(Triggers_Node.Attributes("TrafCalculationType")) Then TrafCalculationType = Triggers_Node.Attributes("TrafCalculationType").Value

            If Not IsNothing(Triggers_Node.Attributes("TelnetGUID")) Then TelnetGUID = Triggers_Node.Attributes("TelnetGUID").Value
            If Not IsNothing(Triggers_Node.Attributes("TelnetCommands")) Then TelnetCommands = Triggers_Node.Attributes("TelnetCommands").Value
            If Not IsNothing(Triggers_Node.Attributes("ScriptGUID")) Then ScriptGUID = Triggers_Node.Attributes("ScriptGUID").Value
            If Not IsNothing(Triggers_Node.Attributes("UseScript")) Then UseScript = Triggers_Node.Attributes("UseScript").Value
            If Not IsNothing(Triggers_Node.Attributes("TicksWithoutPing")) Then TicksWithoutPing = Triggers_Node.Attributes("TicksWithoutPing").Value
            If Not IsNothing(Triggers_Node.Attributes("RunsCount")) Then RunsCount = Triggers_Node.Attributes("RunsCount").Value

            ' LinkedObjects is split on "|", and only numeric parts are kept and converted to
            ' Long: "5|x|7" yields 5 and 7, and an empty attribute yields none.
            If Not IsNothing(Triggers_Node.Attributes("LinkedObjects")) Then
                For Each LO_GUID As String In Triggers_Node.Attributes("LinkedObjects").Value.Split("|"c)
                    If IsNumeric(LO_GUID) Then
                        LinkedObjects.Add(LO_GUID)
                    End If
                Next
            End If
            ' Only for trigger type 0 is the traffic limit text rewritten from BadDecimalSeparator
            ' to GoodDecimalSeparator; other types keep it as stored.
            If TrType = 0 Then TrafLimit = TrafLimit.Replace(BadDecimalSeparator, GoodDecimalSeparator)

            ' An existing trigger with this GUID is updated in place; otherwise, a new one is
            ' constructed from the values read above.
            Dim Trigger As Settings.TriggerInfo = FindIndexCore.FindTriggerIndexFromGUID2(GUID)

            If IsNothing(Trigger) Then
                Trigger = New Settings.TriggerInfo(GUID, Name, TrType, Enabled, TelnetGUID, TelnetCommands, ScriptGUID, TrafLimit, UseScript, TrafType, TrafCalculationType, TicksWithoutPing, RunsCount)

            Else
                Trigger.Name = Name
                Trigger.TriggerType = TrType
                Trigger.Enabled = Enabled
                Trigger.TelnetGUID = TelnetGUID
                Trigger.TelnetCommands = TelnetCommands
                Trigger.ScriptGUID = ScriptGUID
                Trigger.TrafLimit = TrafLimit
                Trigger.UseScript = UseScript
                Trigger.TrafType = TrafType
                Trigger.TrafCalculationType = TrafCalculationType
                Trigger.TicksWithoutPing = TicksWithoutPing
                Trigger.RunsCount = RunsCount
            End If
            ' The list is cleared before refilling, so an existing trigger ends up with exactly
            ' the node's linked objects and not a union with the old ones.
            Trigger.LinkedObjects.Clear()
            Trigger.LinkedObjects.AddRange(LinkedObjects)
            ' For CFG_VER below &H35 this fixed ID is appended after the node's list, so it is
            ' present even when the node lists no linked objects.
            If CFG_VER < &H35 Then Trigger.LinkedObjects.Add(12211221122112L)
            Return Trigger
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds or refreshes a DHCP pool from paired start and end address lists; it returns Nothing
    ''' without any lookup when PoolName is missing or empty.
    ''' </summary>
    Friend Function GetDHCPpoolFromXML(Pool As Xml.XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As DHCPpool
        Try
            Dim IP1 As String = ""
            Dim IP2 As String = ""
            Dim Name As String = ""
            Dim GUID As Long = 0
            Dim GUID2 As String = ""
            Dim IsWhitePool As Boolean = False
            ' The parsed CFG_VER and ExcLudeTime values are not read further in this method.
            Dim ExcLudeTime As String = ""

            If Not IsNothing(Pool.Attributes("PoolName")) Then Name = Pool.Attributes("PoolName").Value
            If Not IsNothing(Pool.Attributes("IP1")) Then IP1 = Pool.Attributes("IP1").Value
            If Not IsNothing(Pool.Attributes("IP2")) Then IP2 = Pool.Attributes("IP2").Value
            If Not IsNothing(Pool.Attributes("GUID")) Then GUID = Pool.Attributes("GUID").Value
            If Not IsNothing(Pool.Attributes("GUID2")) Then GUID2 = Pool.Attributes("GUID2").Value

            If Not IsNothing(Pool.Attributes("IsWhitePool")) Then IsWhitePool = Pool.Attributes("IsWhitePool").Value


            ' A pool is produced only for a non-empty name; otherwise the Else branch returns
            ' Nothing.
            If Name.Length > 0 Then
                ' This check reads Ver, not the CFG_VER argument; when Ver is below 55, GUID is
                ' forced to 0 before the lookup.
                If Ver < 55 Then GUID = 0

                ' IP1 holds range starts and IP2 holds range ends, both joined by ";", and they
                ' are paired by position, so IP1 "a;b" with IP2 "c;d" gives ranges a-c and b-d.
                Dim IPP1 = IP1.Split(";"c)
                Dim IPP2 = IP2.Split(";"c)


                ' GUID2 holds one number per range in the same positions; a missing or non-numeric
                ' entry leaves that range's value at 0.
                Dim Arr = GUID2.Split(";"c)
                Dim Arr2 = GUID2.Split(";"c)
                Dim Ranges As New List(Of IPRange)

                For i = 0 To IPP1.Length - 1
                    Dim Exclids As Long = 0
                    If IPP1(i).Length > 6 And IPP2(i).Length > 6 Then
                        If Arr.Length > i Then
                            If IsNumeric(Arr(i)) Then Exclids = Arr(i)
                        End If

                        Dim IPCURR() = IPP1(i).Split("."c)
                        For x = 0 To IPCURR.Length - 1
                            If IsNumeric(IPCURR(x)) Then
                                IPCURR(x) = CInt(IPCURR(x))
                            Else
                                ' A non-numeric octet in either end jumps past Ranges.Add,
                                ' dropping only this range, and the loop continues with the next
                                ' index.
                                GoTo SKIPERR
                            End If
                        Next
                        IPP1(i) = JsonConversionExtensions.MyJoin(IPCURR, ".")
                        IPCURR = IPP2(i).Split("."c)
                        For x = 0 To IPCURR.Length - 1
                            If IsNumeric(IPCURR(x)) Then
                                IPCURR(x) = CInt(IPCURR(x))
                            Else
                                GoTo SKIPERR
                            End If
                        Next
                        IPP2(i) = JsonConversionExtensions.MyJoin(IPCURR, ".")

                        Ranges.Add(New IPRange(IPP1(i), IPP2(i), Exclids))
SKIPERR:
                    End If
                Next


                ' The pool is matched by GUID, which may be 0 after the Ver check above.
                Dim Pool_New = FindIndexCore.FindPoolIndexFromGUID(GUID)

                If IsNothing(Pool_New) Then
                    Pool_New = New DHCPpool(Name, Ranges, GUID, IsWhitePool)
                Else
                    Pool_New.Name = Name
                    ' The old Ranges list is emptied before the new list replaces it, so any other
                    ' reference to the old list also sees it emptied.
                    Pool_New.Ranges.Clear()
                    Pool_New.Ranges = Ranges
                    Pool_New.IsWhitePool = IsWhitePool
                End If
                RefDBoj()
                ' RefDBoj runs before an existing or new pool is returned, matching the
                ' selling-point reader.
                Return Pool_New
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Any exception, including a conversion failure on GUID or IsWhitePool, is logged and
            ' Nothing is returned.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
