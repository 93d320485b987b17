' Builds the list of payment sources the cashier UI offers, orders the visible table columns,
' relaunches the program elevated, joins name parts, and decides whether a user belongs to the
' current cashier. GetPayPlugins reads on/off flags from the shared MyParams settings and adds one
' Plugin entry per built-in provider. It then appends pay-type entries from PluginsList and
' finally trims the result by an ID list. GetColumns and IsMyUser both read the shared MyCashier
' object: its HideObjects list hides columns, and its LinkedObjects list ties users to the
' cashier. Each of the four routines catches its own exceptions and reports them through
' ErrorToLog instead of throwing.
Imports System.IO
Imports Ionic
Imports System.Text.RegularExpressions
Imports System.Math
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Net.Mail
Imports System.Windows.Forms.Integration
Imports ZedGraph
Imports System.Drawing.Drawing2D

Partial Module Core
    ''' <summary>
    ''' RestartMeAsAdmin sets this to True together with CancelMain just before the elevated copy is
    ''' launched; the shown code never sets it back to False.
    ''' </summary>
    Friend Property CancelMain2 As Boolean
    ''' <summary>
    ''' Each built-in provider is included when its MyParams flag is set, when AllowID equals that
    ''' provider's fixed numeric ID, or when OnlyEnabled is False. AllowID can therefore force one
    ''' disabled provider into the list: AllowID = 6 adds the Ю.Money entry even with UseYa off.
    ''' ShowTV gates the TV group, and a non-empty AllowedIDs then trims the list.
    ''' </summary>
    Friend Function GetPayPlugins(OnlyEnabled As Boolean, ShowTV As Boolean, MenuObj As MenuForm, Optional AllowID As Integer = -1, Optional AllowedIDs As List(Of Integer) = Nothing) As List(Of Plugin)
        Dim MyPayPlugs As New List(Of Plugin)
        Try
            With MyParams
                ' IDs are fixed per provider and not sequential, for example 99 here and 0 for
                ' LiqPay, so the order of the Add calls sets the list order. Each icon index must
                ' exist in MenuObj.ImageList1. An index out of range throws, ends the building at
                ' that entry and returns only the entries added before it.
                If .EnablePayCards Or AllowID = 99 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(498), 99, MenuObj.ImageList1.Images(3), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .EnablePayCreditCards Or AllowID = 0 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("LiqPay", 0, MenuObj.ImageList1.Images(4), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .EnablePayWithPayeer Or AllowID = 1 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Payeer", 1, MenuObj.ImageList1.Images(5), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseComepay Or AllowID = 2 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Comepay", 2, MenuObj.ImageList1.Images(6), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseOnpay Or AllowID = 3 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Onpay", 3, MenuObj.ImageList1.Images(7), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseRNKB Or AllowID = 59 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("РНКБ", 59, MenuObj.ImageList1.Images(99), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePSB Or AllowID = 60 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Промсвязьбанк", 60, MenuObj.ImageList1.Images(100), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseAlphabank Or AllowID = 61 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Альфабанк", 61, MenuObj.ImageList1.Images(101), "", "", Plugin.PluginTypes.PayPlugin, True))
                ' Reads MyParams directly instead of through the With shorthand; both refer to the
                ' same settings object.
                If MyParams.UseOzon Or AllowID = 79 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Ozon", 79, MenuObj.ImageList1.Images(125), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePayAnyway Or AllowID = 63 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("PayAnyWay", 63, MenuObj.ImageList1.Images(104), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePayKeeper Or AllowID = 64 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("PayKeeper", 64, MenuObj.ImageList1.Images(106), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePayplug Or AllowID = 5 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Payplug", 5, MenuObj.ImageList1.Images(23), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseQiwiBox Or AllowID = 4 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("QiwiBOX", 4, MenuObj.ImageList1.Images(22), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseQiwi Or AllowID = 19 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(1262), 19, MenuObj.ImageList1.Images(55), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseOSMP Or AllowID = 22 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(1421), 22, MenuObj.ImageList1.Images(45), "", "", Plugin.PluginTypes.PayPlugin, True))
                ' This entry takes its icon from My.Resources instead of from the menu's image
                ' list.
                If .UseYa Or AllowID = 6 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Ю.Money (Yandex.Money)", 6, My.Resources.youmoney, "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseYaKassa Or AllowID = 28 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Ю.Касса (Yandex.Касса)", 28, MenuObj.ImageList1.Images(61), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseSberbank Or AllowID = 29 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(1472), 29, MenuObj.ImageList1.Images(62), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseOSMP_SBRF Or AllowID = 36 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(1472) + " " + Strings(1421), 36, MenuObj.ImageList1.Images(71), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseTinkoff Or AllowID = 20 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(1270), 20, MenuObj.ImageList1.Images(46), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .Use_ROBOKASSA Or AllowID = 16 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("ROBOKASSA", 16, MenuObj.ImageList1.Images(40), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseProdamus Or AllowID = 38 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Prodamus.ru", 38, MenuObj.ImageList1.Images(73), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseKrasplat Or AllowID = 7 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Oplata 24 (Krasplat)", 7, MenuObj.ImageList1.Images(27), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseNonStop Or AllowID = 8 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("NonStop", 8, MenuObj.ImageList1.Images(28), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseCitypay Or AllowID = 9 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("pbkiosk.ru", 9, MenuObj.ImageList1.Images(30), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseCitypaySU Or AllowID = 10 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("citypay.su", 10, MenuObj.ImageList1.Images(31), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseEasypaySU Or AllowID = 11 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("easypay.ua", 11, MenuObj.ImageList1.Images(33), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseEasypayAM Or AllowID = 23 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("easypay.am", 23, MenuObj.ImageList1.Images(56), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseiDRAM Or AllowID = 62 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("iDRAM", 62, MenuObj.ImageList1.Images(103), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseMobiDRAM Or AllowID = 45 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("MobiDram", 45, MenuObj.ImageList1.Images(83), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseClick Or AllowID = 46 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Click.uz", 46, MenuObj.ImageList1.Images(84), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePayMe Or AllowID = 51 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Paycom.uz", 51, MenuObj.ImageList1.Images(89), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseUZpaynet Or AllowID = 67 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Paynet.uz", 67, MenuObj.ImageList1.Images(109), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseHazna Or AllowID = 81 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Hazna Bank", 81, MenuObj.ImageList1.Images(127), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseHazna Or AllowID = 82 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Uzum Bank", 82, MenuObj.ImageList1.Images(128), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseiPay Or AllowID = 47 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("iPay.ua", 47, MenuObj.ImageList1.Images(85), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseSistema Or AllowID = 49 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Sistema", 49, MenuObj.ImageList1.Images(87), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseModulbank Or AllowID = 57 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("МодульБанк", 57, MenuObj.ImageList1.Images(97), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseModulKassa Or AllowID = 80 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("МодульКасса", 80, MenuObj.ImageList1.Images(126), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseCity24 Or AllowID = 12 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("city-pay.com.ua", 12, MenuObj.ImageList1.Images(34), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseLugaPay Or AllowID = 43 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("LugaPay", 43, MenuObj.ImageList1.Images(81), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePayHUB Or AllowID = 54 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Payhub.com.ua", 54, MenuObj.ImageList1.Images(92), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePrivat24 Or AllowID = 14 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Privat24", 14, MenuObj.ImageList1.Images(35), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseClick2 Or AllowID = 48 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("2click.money", 48, MenuObj.ImageList1.Images(86), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseGlobalMoney Or AllowID = 39 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("GlobalMoney", 39, MenuObj.ImageList1.Images(74), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseTelCell Or AllowID = 13 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("TelCell", 13, MenuObj.ImageList1.Images(36), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseKASPI Or AllowID = 30 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("kaspi.kz", 30, MenuObj.ImageList1.Images(36), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseGorod74 Or AllowID = 56 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Gorod 74", 56, MenuObj.ImageList1.Images(95), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseKassa24 Or AllowID = 37 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("kassa24.kz", 37, MenuObj.ImageList1.Images(72), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseVivaWallet Or AllowID = 31 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("VivaWallet", 31, MenuObj.ImageList1.Images(64), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseCkassa Or AllowID = 32 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("ckassa.ru", 32, MenuObj.ImageList1.Images(65), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseHayPost Or AllowID = 21 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("HayPost", 21, MenuObj.ImageList1.Images(54), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseKASService Or AllowID = 24 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(1459), 24, MenuObj.ImageList1.Images(57), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseGosBankSU Or AllowID = 33 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("gosbank.su", 33, MenuObj.ImageList1.Images(67), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePayBerry Or AllowID = 55 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("payberry.ru", 55, MenuObj.ImageList1.Images(94), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseDonateStream Or AllowID = 66 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Donate.Stream", 66, MenuObj.ImageList1.Images(108), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseBusinessRU Or AllowID = 40 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("business.su", 40, MenuObj.ImageList1.Images(76), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseInitPRO Or AllowID = 50 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("initpro.ru", 50, MenuObj.ImageList1.Images(88), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseEmailPayment Or AllowID = 15 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Email", 15, MenuObj.ImageList1.Images(39), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseSMSPayment Or AllowID = 17 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("SMS", 17, MenuObj.ImageList1.Images(42), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseDCbank Or AllowID = 71 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Dushanbe City bank", 71, MenuObj.ImageList1.Images(114), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseSelfWork Or AllowID = 72 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("SelfWork.ru", 72, MenuObj.ImageList1.Images(115), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseAlifBank Or AllowID = 73 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Alif Bank", 73, MenuObj.ImageList1.Images(116), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UsePayvandBank Or AllowID = 74 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Payvand Bank", 74, MenuObj.ImageList1.Images(117), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseEskhataBank Or AllowID = 75 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Eskhata Bank", 75, MenuObj.ImageList1.Images(118), "", "", Plugin.PluginTypes.PayPlugin, True))
                If .UseCryptoCloud Or AllowID = 77 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("CryptoCloud", 77, MenuObj.ImageList1.Images(121), "", "", Plugin.PluginTypes.PayPlugin, True))
                ' TV providers are considered only when ShowTV is True. With ShowTV False, neither
                ' AllowID nor OnlyEnabled = False can add them, so the AllowedIDs filter below
                ' never sees them.
                If ShowTV Then
                    If .UseSmotreshka Or AllowID = 18 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin(Strings(1243) + ".TV", 18, MenuObj.ImageList1.Images(44), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseOmegaTV Or AllowID = 25 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Omega.TV", 25, MenuObj.ImageList1.Images(58), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .Use24hTV Or AllowID = 26 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("24h.TV", 26, MenuObj.ImageList1.Images(59), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseTrinityTV Or AllowID = 27 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("TrinitY.TV", 27, MenuObj.ImageList1.Images(60), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseSweetTV Or AllowID = 44 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Sweet.TV", 44, MenuObj.ImageList1.Images(82), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseProstoTV Or AllowID = 34 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Prosto.TV", 34, MenuObj.ImageList1.Images(69), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseMegogoTV Or AllowID = 35 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Megogo", 35, MenuObj.ImageList1.Images(70), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseIPTVPORTAL Or AllowID = 42 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("IPTVPORTAL", 42, MenuObj.ImageList1.Images(110), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseTvime Or AllowID = 69 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Tvime", 69, MenuObj.ImageList1.Images(113), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseZajzev Or AllowID = 52 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Zajzev", 52, MenuObj.ImageList1.Images(90), "", "", Plugin.PluginTypes.PayPlugin, True))
                    If .UseMicroimpuls Or AllowID = 78 Or Not OnlyEnabled Then MyPayPlugs.Add(New Plugin("Microimpuls", 78, MenuObj.ImageList1.Images(122), "", "", Plugin.PluginTypes.PayPlugin, True))
                End If
            End With
            ' External entries are appended after all built-in ones and only when their type is
            ' PayPlugin. Their Enabled flag matters only when OnlyEnabled is True, and AllowID
            ' plays no part for them.
            For Each Plug As Plugin In PluginsList
                If Plug.PluginType = Plugin.PluginTypes.PayPlugin And (Plug.Enabled Or Not OnlyEnabled) Then MyPayPlugs.Add(Plug)
            Next
            ' A Nothing or empty AllowedIDs leaves the list unfiltered; only a list with at least
            ' one ID restricts it.
            If Not IsNothing(AllowedIDs) Then
                If AllowedIDs.Count > 0 Then
                    ' Walks backwards so that RemoveAt does not shift the indexes still to be
                    ' visited. With three entries, removing index 2 leaves indexes 1 and 0 valid
                    ' for the next checks.
                    For i As Integer = MyPayPlugs.Count - 1 To 0 Step -1
                        ' ID is converted with CInt before the lookup in the Integer list, and any
                        ' entry whose ID is absent is dropped. If ID holds a value outside Integer
                        ' range, CInt throws and the Catch returns the list as filtered so far.
                        If AllowedIDs.IndexOf(CInt(MyPayPlugs(i).ID)) < 0 Then MyPayPlugs.RemoveAt(i)
                    Next
                End If
            End If
        Catch ex As Exception
            ' The error is logged and swallowed, so the caller receives whatever entries were
            ' added before the failure.
            ErrorToLog(ex, "", True, False)
        End Try
        ' Always returns a list object, possibly empty, never Nothing.
        Return MyPayPlugs
    End Function

    ''' <summary>
    ''' Relaunches the current executable through the "runas" shell verb so that Windows asks for
    ''' elevation. It passes the server address, login and password, encrypted and hex-encoded,
    ''' after /CONNECT, plus an /ASADMIN marker, and then ends this process. It does nothing when
    ''' the command line already has /ASADMIN or when IsIadmin returns True.
    ''' </summary>
    Friend Sub RestartMeAsAdmin()
        Try
            ' The command line is upper-cased first, so the marker check ignores case. The check
            ' stops an elevated copy from relaunching itself again, even if IsIadmin returns False
            ' there.
            If Command().ToString.ToUpper.Contains("/ASADMIN") Then Return
            If Not IsIadmin() Then
                Dim sd As New Crypto()
                ' Both cancel flags are raised before the new process is started, so they are
                ' already True whether or not the launch succeeds.
                CancelMain2 = True
                CancelMain = True
                ' The three values are joined with "||" into one string, encrypted with
                ' EncryptBinary4 and turned into hex, so the payload travels as a single
                ' command-line token without spaces.
                Dim ttt As String = " /CONNECT " + GetHEXstringFromByteArray(sd.EncryptBinary4(CurrServiceSrvIP + "||" + Service_Login + "||" + Service_Password)) + " /ASADMIN"
                Dim ooo As New Process
                ooo.StartInfo.FileName = Application.ExecutablePath
                ' Verb = "runas" takes effect only through the shell, so UseShellExecute has to be
                ' True here.
                ooo.StartInfo.UseShellExecute = True
                ooo.StartInfo.Arguments = ttt
                ooo.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                ooo.StartInfo.Verb = "runas"
                ' If the user declines the elevation prompt, Start throws and the End below is
                ' skipped. The error is logged and this instance keeps running with both cancel
                ' flags already True.
                ooo.Start()
                End
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the columns from MyParams.Columns that the cashier has not hidden, reordered for
    ''' display. A column is hidden when the hash of its name plus "_ColumnMain" is in
    ''' MyCashier.HideObjects. If anything throws, the unfiltered and unsorted MyParams.Columns list
    ''' itself is returned.
    ''' </summary>
    Friend Function GetColumns(OnlyAllowed As Boolean) As List(Of ColumnInfo)
        Try
            Dim MyColumnsTmp As New List(Of ColumnInfo)
            Dim MyColumns As New List(Of ColumnInfo)
            For i As Integer = 0 To MyParams.Columns.Count - 1
                Dim jjj As ColumnInfo = MyParams.Columns(i)
                ' HideObjects must hold hashes built the same way, with GetInt64HashCode over the
                ' name with the "_ColumnMain" suffix, or the column stays visible.
                If MyCashier.HideObjects.IndexOf(GetInt64HashCode(jjj.ColumnName + "_ColumnMain")) < 0 Then MyColumnsTmp.Add(jjj)
            Next
            ' Only keys and original positions are sorted, and the column objects are picked back
            ' by id afterwards. With no kept columns the upper bound is -1, so the array is empty
            ' and an empty list comes back.
            Dim toSort(MyColumnsTmp.Count - 1) As SortArr
            For i As Integer = 0 To MyColumnsTmp.Count - 1
                Dim mmm As ColumnInfo = MyColumnsTmp(i)
                toSort(i) = New SortArr
                toSort(i).id = i
                ' Columns with ColumnID below 999 sort by DisplayIndex. The others get 999 + i,
                ' which keeps their order among themselves and places them after columns with
                ' lower display indexes. For example, a column at i = 2 with ColumnID 1000 gets
                ' 1001.
                If mmm.ColumnID < 999 Then
                    toSort(i).val_int = mmm.DisplayIndex
                Else
                    toSort(i).val_int = 999 + i
                End If
            Next
            ' Array.Sort is not stable, so columns with equal DisplayIndex values may come out in
            ' either order.
            Array.Sort(toSort, Function(x As SortArr, y As SortArr) CompareDecimal(CDbl(x.val_int), CDbl(y.val_int)))
            ' toSort(i).id is the original position of the column that belongs at display slot i.
            ' For example, DisplayIndex 5 at i = 0, DisplayIndex 1 at i = 1 and a ColumnID 1000
            ' column at i = 2 get keys 5, 1 and 1001, so the output order is 1, 0, 2.
            For i As Integer = 0 To MyColumnsTmp.Count - 1
                MyColumns.Add(MyColumnsTmp(CInt(toSort(i).id)))
            Next
            Return MyColumns
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        ' Reached only after an exception; the caller then receives the settings' own column list,
        ' not a copy.
        Return MyParams.Columns
    End Function

    ''' <summary>
    ''' Appends CurComponent to NameString, which is passed ByRef, with a single space between
    ''' parts, and skips empty components. Starting from "", calls with "Ivanov", "" and "Ivan" give
    ''' "Ivanov Ivan". If either argument is Nothing, .Length throws, the error is logged and
    ''' NameString is left unchanged.
    ''' </summary>
    Friend Sub GetFIOcomponent(ByRef NameString As String, CurComponent As String)
        Try
            If CurComponent.Length > 0 Then
                If NameString.Length > 0 Then NameString += " "
                NameString += CurComponent
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for a master billing account. It also returns True when MyCashier.LinkedObjects
    ''' contains the GUID of the user's tariff or group, or contains the fixed value tested on the
    ''' next line; that value admits every user that is not Nothing. A Nothing user or any exception
    ''' gives False.
    ''' </summary>
    Friend Function IsMyUser(Usr As User) As Boolean
        Try
            If Not IsNothing(Usr) Then
                If Usr.Billing.IsMaster Then Return True
                ' Or, unlike OrElse, evaluates all three lookups. A Nothing Tarif or Group
                ' therefore throws here even when another condition would match, and the Catch
                ' turns that into False.
                If MyCashier.LinkedObjects.IndexOf(Usr.Billing.Tarif.GUID) > -1 Or MyCashier.LinkedObjects.IndexOf(Usr.Billing.Group.GUID) > -1 Or MyCashier.LinkedObjects.IndexOf(12211221122112) > -1 Then Return True
            End If
        Catch ex As Exception
            ' A failure is logged and the function falls through to return False, so an error
            ' never grants access to a user.
            ErrorToLog(ex, "", False, False)
        End Try
        Return False
    End Function

End Module
