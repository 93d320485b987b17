' Reads configuration entities from XML nodes, with one function for each kind: network-activity
' masters, masters, user statuses, shortcuts, custom fields, selling points, triggers and DHCP
' pools. Every function follows the same path. Locals start at defaults, and each attribute that
' is present overwrites its default. The GUID is then looked up through a Find helper, and the
' matching object is updated in place or a new one is built from the values. Any exception,
' including a failed string-to-number or string-to-Boolean conversion, is logged through
' ErrorToLog and becomes a Nothing result, so callers must check for Nothing; functions taking
' CFG_VER use it to reshape data saved by older configuration versions.
Imports System.Xml
Imports System.Windows.Forms
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class SaveLoadCore2
#Region "XML"

    ''' <summary>
    ''' Builds or refreshes a network-activity master from a node. An existing object found by GUID
    ''' is updated in place, so every holder of that reference sees the new values, and a field
    ''' whose attribute is missing is reset to its default rather than kept.
    ''' </summary>
    Friend Function GetNetActivityMasterFromXML(Master_Node As XmlNode, Optional IsImport As Boolean = False) As Settings.NetActivityMasterInfo
        Try
            ' Defaults used when an attribute is absent: GUID 0, empty strings and Enabled True.
            Dim NetActivityGUID As Long = 0 'Загружаем данные мастера
            Dim NetActivityName As String = ""
            Dim NetActivitySecondName As String = ""
            Dim NetActivityThirdName As String = ""
            Dim NetActivityLogin As String = ""
            Dim NetActivityPassword As String = ""
            Dim NetActivityEnable As Boolean = True
            Dim NetActivityTel As String = ""
            Dim NetActivityComment As String = ""
            Dim NetActivityEmail As String = ""
            ' The attribute text is converted implicitly to Long; a non-numeric GUID throws, and
            ' the whole call returns Nothing through the Catch block.
            If Not IsNothing(Master_Node.Attributes("GUID")) Then NetActivityGUID = Master_Node.Attributes("GUID").Value
            ' Name, second and third name, login, password, phone and email go through
            ' Crp.Decrypt, while Comment is read as plain text.
            If Not IsNothing(Master_Node.Attributes("Name")) Then NetActivityName = Crp.Decrypt(Master_Node.Attributes("Name").Value, False)
            If Not IsNothing(Master_Node.Attributes("SecondName")) Then NetActivitySecondName = Crp.Decrypt(Master_Node.Attributes("SecondName").Value, False)
            If Not IsNothing(Master_Node.Attributes("ThirdName")) Then NetActivityThirdName = Crp.Decrypt(Master_Node.Attributes("ThirdName").Value, False)
            If Not IsNothing(Master_Node.Attributes("Login")) Then NetActivityLogin = Crp.Decrypt(Master_Node.Attributes("Login").Value, False)
            If Not IsNothing(Master_Node.Attributes("Password")) Then NetActivityPassword = Crp.Decrypt(Master_Node.Attributes("Password").Value, False)
            If Not IsNothing(Master_Node.Attributes("Enabled")) Then NetActivityEnable = Master_Node.Attributes("Enabled").Value
            If Not IsNothing(Master_Node.Attributes("Tel")) Then NetActivityTel = Crp.Decrypt(Master_Node.Attributes("Tel").Value, False)
            If Not IsNothing(Master_Node.Attributes("Comment")) Then NetActivityComment = Master_Node.Attributes("Comment").Value
            If Not IsNothing(Master_Node.Attributes("Email")) Then NetActivityEmail = Crp.Decrypt(Master_Node.Attributes("Email").Value, False)


            ' A GUID of 0, which is what a missing attribute gives, is looked up like any other
            ' value.
            Dim NetActivityfinded = FindNetworkActivityMasterFromGUID(NetActivityGUID)

            ' No existing master has this GUID, so all values go to the constructor instead of
            ' being assigned one by one.
            If IsNothing(NetActivityfinded) Then
                NetActivityfinded = New Settings.NetActivityMasterInfo(NetActivityName, NetActivitySecondName, NetActivityThirdName, NetActivityTel, NetActivityComment, NetActivityGUID, NetActivityEmail, NetActivityLogin, NetActivityPassword, NetActivityEnable)


            Else
                ' Existing master: every field is overwritten, so attributes missing from the node
                ' clear values stored earlier.
                NetActivityfinded.Name = NetActivityName
                NetActivityfinded.SecondName = NetActivitySecondName
                NetActivityfinded.ThirdName = NetActivityThirdName
                NetActivityfinded.Login = NetActivityLogin
                NetActivityfinded.Password = NetActivityPassword
                NetActivityfinded.Enabled = NetActivityEnable


                NetActivityfinded.Tel = NetActivityTel
                NetActivityfinded.Comment = NetActivityComment
                NetActivityfinded.Email = NetActivityEmail
            End If


            Return NetActivityfinded

        Catch ex As Exception
            ' Errors are logged and swallowed; the caller receives Nothing instead of an
            ' exception.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same read-and-merge pattern as the network-activity variant, with three additions:
    ''' the linked-user and linked-cashier flags, an upgrade path for configs older than version 74,
    ''' and the ByRef NeedUpd flag, which reports whether the combined name FIO2 changed on an
    ''' existing master.
    ''' </summary>
    Friend Function GetMasterFromXML(Master_Node As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999, Optional ByRef NeedUpd As Boolean = False) As Settings.MasterInfo
        Try
            Dim MasterGUID As Long = 0 'Загружаем данные мастера
            Dim MasterName As String = ""
            Dim MasterSecondName As String = ""
            Dim MasterThirdName As String = ""
            Dim MasterLogin As String = ""
            Dim MasterPassword As String = ""
            Dim MasterEnable As Boolean = True
            Dim MasterCreateLinkedUser As Boolean = False
            Dim MasterCreateLinkedCashier As Boolean = False
            Dim MasterTel As String = ""
            Dim MasterComment As String = ""
            Dim MasterEmail As String = ""
            If Not IsNothing(Master_Node.Attributes("GUID")) Then MasterGUID = Master_Node.Attributes("GUID").Value
            If Not IsNothing(Master_Node.Attributes("Name")) Then MasterName = Crp.Decrypt(Master_Node.Attributes("Name").Value, False)
            If Not IsNothing(Master_Node.Attributes("SecondName")) Then MasterSecondName = Crp.Decrypt(Master_Node.Attributes("SecondName").Value, False)
            If Not IsNothing(Master_Node.Attributes("ThirdName")) Then MasterThirdName = Crp.Decrypt(Master_Node.Attributes("ThirdName").Value, False)
            If Not IsNothing(Master_Node.Attributes("Login")) Then MasterLogin = Crp.Decrypt(Master_Node.Attributes("Login").Value, False)
            If Not IsNothing(Master_Node.Attributes("Password")) Then MasterPassword = Crp.Decrypt(Master_Node.Attributes("Password").Value, False)
            If Not IsNothing(Master_Node.Attributes("Enabled")) Then MasterEnable = Master_Node.Attributes("Enabled").Value
            If Not IsNothing(Master_Node.Attributes("Tel")) Then MasterTel = Crp.Decrypt(Master_Node.Attributes("Tel").Value, False)
            If Not IsNothing(Master_Node.Attributes("Comment")) Then MasterComment = Master_Node.Attributes("Comment").Value
            ' Enabled and both linked flags are converted from text such as "True" or "False"; any
            ' other text throws and the master is not loaded.
            If Not IsNothing(Master_Node.Attributes("CreateLinkedUser")) Then MasterCreateLinkedUser = Master_Node.Attributes("CreateLinkedUser").Value
            If Not IsNothing(Master_Node.Attributes("CreateLinkedCashier")) Then MasterCreateLinkedCashier = Master_Node.Attributes("CreateLinkedCashier").Value
            If Not IsNothing(Master_Node.Attributes("Email")) Then MasterEmail = Crp.Decrypt(Master_Node.Attributes("Email").Value, False)

            ' Before version 74 the full name lived in one encrypted FIO attribute, and its parts
            ' replace the three name values read above even when those attributes were present.
            If CFG_VER < 74 Then 'после пересмотра организационной структуры
                Dim FIO As String = ""
                ' Double spaces are collapsed first, so "A  B C" still gives three parts; the
                ' single pass turns a run of three spaces into two, which leaves an empty part
                ' after splitting.
                If Not IsNothing(Master_Node.Attributes("FIO")) Then FIO = Crp.Decrypt(Master_Node.Attributes("FIO").Value, False).Replace("  ", " ")
                ' The first part becomes SecondName, the second Name and the third ThirdName, so
                ' "A B C" gives SecondName A, Name B and ThirdName C. Parts beyond the third are
                ' ignored. A missing FIO gives one empty part: SecondName becomes empty while Name
                ' and ThirdName keep their earlier values.
                Dim FIOs = FIO.Split(CChar(" "))
                MasterSecondName = FIOs(0)
                If FIOs.Length > 1 Then MasterName = FIOs(1)
                If FIOs.Length > 2 Then MasterThirdName = FIOs(2)
            End If

            Dim MasterFinded = FindMasterFromGUID(MasterGUID)
            If IsNothing(MasterFinded) Then
                MasterFinded = New Settings.MasterInfo(MasterName, MasterSecondName, MasterThirdName, MasterTel, MasterComment, MasterGUID, MasterEmail, MasterLogin, MasterPassword, MasterCreateLinkedUser, MasterCreateLinkedCashier, MasterEnable)

            Else
                ' FIO2 is captured before the name fields change, so the comparison at the end can
                ' detect a rename.
                Dim oldfio = MasterFinded.FIO2
                MasterFinded.Name = MasterName
                MasterFinded.SecondName = MasterSecondName
                MasterFinded.ThirdName = MasterThirdName
                MasterFinded.Login = MasterLogin
                MasterFinded.Password = MasterPassword


                MasterFinded.Tel = MasterTel
                MasterFinded.Comment = MasterComment

                MasterFinded.Email = MasterEmail
                MasterFinded.Enabled = MasterEnable
                MasterFinded.CreateLinkedUser = MasterCreateLinkedUser
                MasterFinded.CreateLinkedCashier = MasterCreateLinkedCashier
                ' NeedUpd becomes True only when FIO2 differs after the update; for a newly
                ' created master it is left untouched and keeps whatever the caller passed in.
                NeedUpd = Not (oldfio = MasterFinded.FIO2)
            End If


            Return MasterFinded

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds or refreshes a user status keyed by GUID, carrying only a name and a colour.
    ''' </summary>
    Friend Function GetStatusFromXML(Status_Node As XmlNode, Optional IsImport As Boolean = False) As Settings.UsersStatusesInfo
        Try
            Dim StatusGUID As Long = 0 'Загружаем статусы
            Dim StatusName As String = ""
            ' This local has no initializer, so a missing StatusColor attribute leaves colour 0.
            Dim StatusColor As Integer
            If Not IsNothing(Status_Node.Attributes("GUID")) Then StatusGUID = Status_Node.Attributes("GUID").Value
            If Not IsNothing(Status_Node.Attributes("StatusName")) Then StatusName = Status_Node.Attributes("StatusName").Value
            If Not IsNothing(Status_Node.Attributes("StatusColor")) Then StatusColor = Status_Node.Attributes("StatusColor").Value

            ' An existing status keeps its GUID; only name and colour are overwritten.
            Dim StatusFinded = FindStatus(StatusGUID)
            If IsNothing(StatusFinded) Then
                StatusFinded = New Settings.UsersStatusesInfo(StatusGUID, StatusName, StatusColor)
            Else
                StatusFinded.StatusName = StatusName
                StatusFinded.StatusColor = StatusColor
            End If

            Return StatusFinded

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a shortcut together with its optional HTTP request settings. The basic fields go
    ''' through the constructor or the in-place update. The HTTP settings and key binding are
    ''' assigned afterwards on both paths, since the constructor call does not pass them.
    ''' </summary>
    Friend Function GetShortcutFromXML(Shortcuts_Node As XmlNode, Optional IsImport As Boolean = False) As Settings.ShortcutInfo
        Try
            Dim ShortcutsGUID As Long = 0 'Загружаем ярлыки
            Dim ShortcutsName As String = ""
            Dim ShortcutsShortcutType As Integer = 0
            Dim ShortcutsCommand As String = ""
            Dim ShortcutsLinkedObject As Long = 0
            Dim ShortcutsFileName As String = ""
            Dim ShortcutsCRC As String = ""
            ' A value of -1 for ShortcutKeys and IconID is kept when the attribute is absent.
            Dim ShortcutsShortcutKeys As Int64 = -1
            Dim ShortcutsIconID As Int64 = -1
            Dim ShortcutsPOST_Query As String = ""
            Dim ShortcutsUseBasicAuth As Boolean = False
            Dim ShortcutsHTTP_Headers As New List(Of SMSCardsInfo.HTTP_Header_Info)
            Dim ShortcutsHTTP_Basic_Login As String = ""
            Dim ShortcutsHTTP_Basic_Password As String = ""
            ' This user agent and the URL-encoded content type apply when the node omits
            ' HTTP_UserAgent or HTTP_Content.
            Dim ShortcutsHTTP_UserAgent As String = "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36"
            Dim ShortcutsHTTP_Content As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.URLENCODE
            If Not IsNothing(Shortcuts_Node.Attributes("GUID")) Then ShortcutsGUID = Shortcuts_Node.Attributes("GUID").Value
            If Not IsNothing(Shortcuts_Node.Attributes("Name")) Then ShortcutsName = Shortcuts_Node.Attributes("Name").Value
            If Not IsNothing(Shortcuts_Node.Attributes("ShortcutType")) Then ShortcutsShortcutType = Shortcuts_Node.Attributes("ShortcutType").Value
            If Not IsNothing(Shortcuts_Node.Attributes("Command")) Then ShortcutsCommand = Shortcuts_Node.Attributes("Command").Value
            If Not IsNothing(Shortcuts_Node.Attributes("LinkedObject")) Then ShortcutsLinkedObject = Shortcuts_Node.Attributes("LinkedObject").Value
            If Not IsNothing(Shortcuts_Node.Attributes("FileName")) Then ShortcutsFileName = Shortcuts_Node.Attributes("FileName").Value
            If Not IsNothing(Shortcuts_Node.Attributes("CRC")) Then ShortcutsCRC = Shortcuts_Node.Attributes("CRC").Value
            If Not IsNothing(Shortcuts_Node.Attributes("ShortcutKeys")) Then ShortcutsShortcutKeys = Shortcuts_Node.Attributes("ShortcutKeys").Value
            If Not IsNothing(Shortcuts_Node.Attributes("IconID")) Then ShortcutsIconID = Shortcuts_Node.Attributes("IconID").Value
            If Not IsNothing(Shortcuts_Node.Attributes("POST_Query")) Then ShortcutsPOST_Query = Shortcuts_Node.Attributes("POST_Query").Value
            If Not IsNothing(Shortcuts_Node.Attributes("UseBasicAuth")) Then ShortcutsUseBasicAuth = Shortcuts_Node.Attributes("UseBasicAuth").Value
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Basic_Login")) Then ShortcutsHTTP_Basic_Login = Shortcuts_Node.Attributes("HTTP_Basic_Login").Value
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Basic_Password")) Then ShortcutsHTTP_Basic_Password = Shortcuts_Node.Attributes("HTTP_Basic_Password").Value
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_UserAgent")) Then ShortcutsHTTP_UserAgent = Shortcuts_Node.Attributes("HTTP_UserAgent").Value
            ' HTTP_Content is stored as the enum's integer value, and CInt turns the text into
            ' that number before it is assigned to the enum.
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Content")) Then ShortcutsHTTP_Content = CInt(Shortcuts_Node.Attributes("HTTP_Content").Value)
            ' Headers are packed into one attribute as name||value pairs joined by "/\", so
            ' "A||1/\B||2" gives two headers, A=1 and B=2.
            If Not IsNothing(Shortcuts_Node.Attributes("HTTP_Headers")) Then
                Dim HTTP_Headers = Split(Shortcuts_Node.Attributes("HTTP_Headers").Value, "/\")
                For Each HTTP_Header_STR As String In HTTP_Headers
                    Dim HTTP_Headers_Splitted = Split(HTTP_Header_STR, "||")
                    ' A piece without exactly one "||" separator, such as "A||1||2" or a piece
                    ' with no separator, is skipped instead of failing the load.
                    If HTTP_Headers_Splitted.Length = 2 Then
                        Dim HTTP_Header = New SMSCardsInfo.HTTP_Header_Info(HTTP_Headers_Splitted(0), HTTP_Headers_Splitted(1))
                        If Not IsNothing(HTTP_Header) Then ShortcutsHTTP_Headers.Add(HTTP_Header)
                    End If
                Next
            End If
            Dim ShortcutFinded = FindShortcuts(ShortcutsGUID)
            If IsNothing(ShortcutFinded) Then
                ShortcutFinded = New Settings.ShortcutInfo(ShortcutsGUID, ShortcutsName, ShortcutsShortcutType, ShortcutsCommand, ShortcutsLinkedObject, ShortcutsFileName, ShortcutsCRC, ShortcutsIconID)
            Else
                ShortcutFinded.Name = ShortcutsName
                ShortcutFinded.ShortcutType = ShortcutsShortcutType
                ShortcutFinded.Command = ShortcutsCommand
                ShortcutFinded.LinkedObject = ShortcutsLinkedObject
                ShortcutFinded.FileName = ShortcutsFileName
                ShortcutFinded.CRC = ShortcutsCRC
                ShortcutFinded.IconID = ShortcutsIconID
            End If

            ' These assignments run for new and existing shortcuts alike, so the header list is
            ' replaced wholesale by the freshly parsed one.
            ShortcutFinded.POST_Query = ShortcutsPOST_Query
            ShortcutFinded.UseBasicAuth = ShortcutsUseBasicAuth
            ShortcutFinded.HTTP_Basic_Login = ShortcutsHTTP_Basic_Login
            ShortcutFinded.HTTP_Basic_Password = ShortcutsHTTP_Basic_Password
            ShortcutFinded.UserAgent = ShortcutsHTTP_UserAgent
            ShortcutFinded.Content = ShortcutsHTTP_Content
            ShortcutFinded.HTTP_Headers = ShortcutsHTTP_Headers
            ShortcutFinded.ShortcutKeys = ShortcutsShortcutKeys


            Return ShortcutFinded

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' As in the other readers, a bad numeric or Boolean attribute ends here and the
            ' shortcut comes back as Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a custom field definition: name, numeric type and a list of parent identifiers.
    ''' </summary>
    Friend Function GetFieldsFromXML(Fields_Node As XmlNode, Optional IsImport As Boolean = False) As Settings.Fields
        Try
            Dim FieldsGUID As Long = 0 'Загружаем поля
            Dim FieldsParentArray As New List(Of String)
            Dim FieldsFieldName As String = ""
            Dim FieldsFieldType As Integer = 0

            If Not IsNothing(Fields_Node.Attributes("GUID")) Then FieldsGUID = Fields_Node.Attributes("GUID").Value
            ' ParentArray is a "||"-separated list. For "a||b||a||" the loop keeps "a" and "b" in
            ' first-seen order, dropping the duplicate and the empty trailing piece.
            If Not IsNothing(Fields_Node.Attributes("ParentArray")) Then
                Dim ParentArr = Split(Fields_Node.Attributes("ParentArray").Value, "||")
                For Each P In ParentArr
                    If FieldsParentArray.IndexOf(P) < 0 And P.Length > 0 Then
                        FieldsParentArray.Add(P)
                    End If
                Next
            End If
            If Not IsNothing(Fields_Node.Attributes("FieldName")) Then FieldsFieldName = Fields_Node.Attributes("FieldName").Value
            If Not IsNothing(Fields_Node.Attributes("FieldType")) Then FieldsFieldType = Fields_Node.Attributes("FieldType").Value
            Dim FieldFinded = FindFields(FieldsGUID)
            If IsNothing(FieldFinded) Then
                FieldFinded = New Settings.Fields(FieldsGUID, FieldsFieldName, FieldsFieldType, FieldsParentArray.ToArray)
            Else
                FieldFinded.FieldName = FieldsFieldName
                FieldFinded.FieldType = FieldsFieldType
                ' The parent list is replaced with the parsed one, not merged with parents stored
                ' earlier.
                FieldFinded.ParentArray = FieldsParentArray.ToArray
            End If

            Return FieldFinded

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a selling point's name, address and contacts and merges it with an existing one by
    ''' GUID.
    ''' </summary>
    Friend Function GetSellingPointFromXML(Selling_Node As XmlNode, Optional IsImport As Boolean = False) As Settings.SellingPointInfo
        Try
            Dim SPGUID As Long = 0 'Загружаем точки продаж
            Dim SPName As String = ""
            Dim SPAddress As String = ""
            Dim SPContacts As String = ""
            If Not IsNothing(Selling_Node.Attributes("GUID")) Then SPGUID = Selling_Node.Attributes("GUID").Value
            If Not IsNothing(Selling_Node.Attributes("Address")) Then SPAddress = Selling_Node.Attributes("Address").Value
            If Not IsNothing(Selling_Node.Attributes("Contacts")) Then SPContacts = Selling_Node.Attributes("Contacts").Value
            If Not IsNothing(Selling_Node.Attributes("Name")) Then SPName = Selling_Node.Attributes("Name").Value
            ' The helper's result is used as the selling-point object itself; it is compared with
            ' Nothing and then updated or replaced.
            Dim SPFinded = FindSellingPointIndexFromGUID2(SPGUID)
            If IsNothing(SPFinded) Then
                SPFinded = New Settings.SellingPointInfo(SPGUID, SPName, SPAddress, SPContacts)
            Else
                SPFinded.Name = SPName
                SPFinded.Address = SPAddress
                SPFinded.Contacts = SPContacts
            End If
            ' RefDBoj runs after either the update or the creation, just before the object is
            ' returned.
            RefDBoj()
            Return SPFinded

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads a trigger, normalises its traffic-limit text and rebuilds its linked-object list;
    ''' CFG_VER adds one fixed linked object for configs older than version 53.
    ''' </summary>
    Friend Function GetTriggerFromXML(Triggers_Node As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As Settings.TriggerInfo
        Try
            Dim TriggerEnabled As Boolean = True
            Dim TriggerType As Integer = 0
            Dim TriggerGUID As Long = 0
            Dim TriggerName As String = ""
            ' TelnetGUID falls back to 1440 when its attribute is missing, while every other
            ' numeric setting falls back to 0 and TrafLimit stays as text.
            Dim TelnetGUID As Long = 1440
            Dim TelnetCommands As String = ""
            Dim ScriptGUID As Long = 0
            Dim TrafLimit As String = ""
            Dim UseScript As Boolean = False
            Dim TrafType As Integer = 0
            Dim TrafCalculationType As Integer = 0
            Dim TicksWithoutPing As Integer = 0
            Dim RunsCount As Integer = 0
            Dim LinkedObjects As New List(Of Long)

            If Not IsNothing(Triggers_Node.Attributes("GUID")) Then TriggerGUID = Triggers_Node.Attributes("GUID").Value
            If Not IsNothing(Triggers_Node.Attributes("Enabled")) Then TriggerEnabled = Triggers_Node.Attributes("Enabled").Value

            If Not IsNothing(Triggers_Node.Attributes("Name")) Then TriggerName = Triggers_Node.Attributes("Name").Value
            If Not IsNothing(Triggers_Node.Attributes("TriggerType")) Then TriggerType = Triggers_Node.Attributes("TriggerType").Value
            If Not IsNothing(Triggers_Node.Attributes("TrafLimit")) Then TrafLimit = Triggers_Node.Attributes("TrafLimit").Value
            If Not IsNothing(Triggers_Node.Attributes("TrafType")) Then TrafType = Triggers_Node.Attributes("TrafType").Value
            If Not IsNothing(Triggers_Node.Attributes("TrafCalculationType")) Then TrafCalculationType = Triggers_Node.Attributes("TrafCalculationType").Value
            If Not IsNothing(Triggers_Node.Attributes("TelnetGUID")) Then TelnetGUID = Triggers_Node.Attributes("TelnetGUID").Value
            If Not IsNothing(Triggers_Node.Attributes("TelnetCommands")) Then TelnetCommands = Triggers_Node.Attributes("TelnetCommands").Value
            If Not IsNothing(Triggers_Node.Attributes("ScriptGUID")) Then ScriptGUID = Triggers_Node.Attributes("ScriptGUID").Value
            If Not IsNothing(Triggers_Node.Attributes("UseScript")) Then UseScript = Triggers_Node.Attributes("UseScript").Value
            If Not IsNothing(Triggers_Node.Attributes("TicksWithoutPing")) Then TicksWithoutPing = Triggers_Node.Attributes("TicksWithoutPing").Value
            If Not IsNothing(Triggers_Node.Attributes("RunsCount")) Then RunsCount = Triggers_Node.Attributes("RunsCount").Value


            ' LinkedObjects is a "|"-separated list of numbers; for "5|x|7" only 5 and 7 are
            ' added, and non-numeric pieces are dropped.
            If Not IsNothing(Triggers_Node.Attributes("LinkedObjects")) Then
                For Each LinkedObject In Triggers_Node.Attributes("LinkedObjects").Value.Split(CChar("|"))
                    If IsNumeric(LinkedObject) Then LinkedObjects.Add(LinkedObject)
                Next
            End If
            ' Only TriggerType 0 has its limit text rewritten with the good decimal separator;
            ' other types keep the text exactly as saved.
            If TriggerType = 0 Then
                TrafLimit = TrafLimit.Replace(BadDecimalSeparator, GoodDecimalSeparator) ','--->.
            End If
            ' The helper's result is the trigger object itself, and a found trigger is updated in
            ' place.
            Dim TriggerFinded = FindTriggerIndexFromGUID2(TriggerGUID)
            If IsNothing(TriggerFinded) Then
                TriggerFinded = New Settings.TriggerInfo(TriggerGUID, TriggerName, TriggerType, TriggerEnabled, TelnetGUID, TelnetCommands, ScriptGUID, TrafLimit, UseScript, TrafType, TrafCalculationType, TicksWithoutPing, RunsCount)
            Else
                TriggerFinded.Name = TriggerName
                TriggerFinded.TriggerType = TriggerType
                TriggerFinded.Enabled = TriggerEnabled
                TriggerFinded.TelnetGUID = TelnetGUID
                TriggerFinded.TelnetCommands = TelnetCommands
                TriggerFinded.ScriptGUID = ScriptGUID
                TriggerFinded.TrafLimit = TrafLimit
                TriggerFinded.UseScript = UseScript
                TriggerFinded.TrafType = TrafType
                TriggerFinded.TrafCalculationType = TrafCalculationType
                TriggerFinded.TicksWithoutPing = TicksWithoutPing
                TriggerFinded.RunsCount = RunsCount
            End If


            ' The existing List object is cleared and refilled instead of being replaced, so
            ' references to it see the new contents, which are exactly the parsed IDs.
            TriggerFinded.LinkedObjects.Clear()
            TriggerFinded.LinkedObjects.AddRange(LinkedObjects)

            ' Configs before version 53 get one extra fixed ID appended after the parsed ones;
            ' because the list was just cleared, it appears once per load.
            If CFG_VER < 53 Then TriggerFinded.LinkedObjects.Add(12211221122112L)
            Return TriggerFinded

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a DHCP pool and its address ranges. IP1, IP2 and GUID2 are parallel ";"-separated
    ''' lists, and entry i of each gives the start address, end address and GUID of range i. A node
    ''' with an empty or missing PoolName yields Nothing without any lookup.
    ''' </summary>
    Friend Function GetDHCPpoolFromXML(Pool As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As DHCPpool
        Try
            Dim ip1 As String = "" 'Подгружаем пулы
            Dim ip2 As String = "" 'Подгружаем пулы
            Dim Pool_name As String = "" 'Подгружаем пулы
            Dim GUID As Long = 0 'Подгружаем пулы
            Dim GUID2 As String = "" 'Подгружаем пулы
            Dim IsWhitePool As Boolean = False

            If Not IsNothing(Pool.Attributes("PoolName")) Then Pool_name = Pool.Attributes("PoolName").Value
            If Not IsNothing(Pool.Attributes("IP1")) Then ip1 = Pool.Attributes("IP1").Value
            If Not IsNothing(Pool.Attributes("IP2")) Then ip2 = Pool.Attributes("IP2").Value
            If Not IsNothing(Pool.Attributes("GUID")) Then GUID = Pool.Attributes("GUID").Value
            If Not IsNothing(Pool.Attributes("GUID2")) Then GUID2 = Pool.Attributes("GUID2").Value
            If Not IsNothing(Pool.Attributes("IsWhitePool")) Then IsWhitePool = Pool.Attributes("IsWhitePool").Value

            If Pool_name.Length > 0 Then
                ' When Ver is below 55, the stored pool GUID is discarded and 0 is used both for
                ' the lookup and for a newly built pool.
                If Ver < 55 Then GUID = 0
                Dim ip_1() = ip1.Split(";"c)
                Dim ip_2() = ip2.Split(";"c)
                Dim Guids() = GUID2.Split(";"c)
                Dim GuidsS() = GUID2.Split(";"c)
                Dim ranges As New List(Of IPRange)
                ' The loop runs over the IP1 entries, so IP2 needs at least as many; otherwise the
                ' index fails, the exception is logged and the whole pool returns Nothing.
                For i = 0 To ip_1.Length - 1
                    ' RangeGUID stays 0 when GUID2 has no entry at this index or the entry is not
                    ' numeric.
                    Dim RangeGUID = 0L

                    If ip_1(i).Length > 6 And ip_2(i).Length > 6 Then
                        If Guids.Length > i Then
                            If IsNumeric(Guids(i)) Then RangeGUID = CLng(Guids(i))
                        End If
                        Dim ss = ip_1(i).Split("."c)
                        For j = 0 To ss.Length - 1
                            If IsNumeric(ss(j)) Then
                                ss(j) = CInt(ss(j))
                            Else
                                ' A non-numeric octet in either address jumps past ranges.Add, so
                                ' that one range is dropped while the rest of the pool still
                                ' loads.
                                GoTo NextJ
                            End If
                        Next
                        ip_1(i) = Join(ss, ".")
                        ss = ip_2(i).Split("."c)
                        For j = 0 To ss.Length - 1
                            If IsNumeric(ss(j)) Then
                                ss(j) = CInt(ss(j))
                            Else
                                GoTo NextJ
                            End If
                        Next
                        ip_2(i) = Join(ss, ".")


                        ranges.Add(New IPRange(ip_1(i), ip_2(i), RangeGUID))
NextJ:

                    End If

                Next

                ' For an existing pool, name, ranges and white-pool flag are overwritten, and its
                ' GUID is kept.
                Dim PoolFinded = FindPoolIndexFromGUID(GUID)

                If IsNothing(PoolFinded) Then

                    PoolFinded = New DHCPpool(Pool_name, ranges, GUID, IsWhitePool)
                Else
                    PoolFinded.Name = Pool_name
                    ' The old range list is emptied before the new list is assigned, so any other
                    ' reference to the previous list sees it empty.
                    PoolFinded.Ranges.Clear()
                    PoolFinded.Ranges = ranges
                    PoolFinded.IsWhitePool = IsWhitePool
                End If
                ' RefDBoj is called only when a pool is actually returned, not on the empty-name
                ' path.
                RefDBoj()
                Return PoolFinded
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

#End Region
End Class
End Namespace
