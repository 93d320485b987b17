Imports System.IO
Imports System.Threading

' Payments from the web payment systems, the web cabinet's personalised files, the renamed web
' strings, the files the program writes out of itself (libraries, the agent with its branding).
Partial Module Core

#Region "Payments from the web payment systems"
    ''' <summary>
    ''' The payment systems whose name a pay text carries, in the order they are tested: a name
    ''' that holds another's (SBRF_OSM and OSMP, EASYAMPAY and EASYPAY) comes first. A name the
    ''' callers test with StartsWith is tested the same way here.
    ''' </summary>
    Private ReadOnly PaySystemNames As Object(,) = {
        {"VISA / MASTERCARD", PaymentTypeID.PaymentCard, False},
        {"LIQPAY", PaymentTypeID.LiqPay, False},
        {"PAYEER", PaymentTypeID.Payeer, False},
        {"COMEPAY", PaymentTypeID.Compay, False},
        {"ONPAY", PaymentTypeID.Onpay, False},
        {"SBRF_OSM", PaymentTypeID.OSMP_Sberbank, True},
        {"OSMP", PaymentTypeID.OSMP, False},
        {"QIWI", PaymentTypeID.QiwiBOX, False},
        {"PAYPLUG", PaymentTypeID.PayPlug, False},
        {"YAKASSA", PaymentTypeID.Yandex_Kassa, True},
        {"YANDEX", PaymentTypeID.YandexMoney, False},
        {"KRASPLAT", PaymentTypeID.Krasplat, False},
        {"24NONSTOP", PaymentTypeID.NonStop, False},
        {"CTPAYSU", PaymentTypeID.CitypaySU, False},
        {"CITYPAY", PaymentTypeID.Citypay, False},
        {"EASYAMPAY", PaymentTypeID.EasypayAM, False},
        {"EASYPAY", PaymentTypeID.Easypay, False},
        {"TELCELL", PaymentTypeID.TelCell, False},
        {"ROBOKASSA", PaymentTypeID.ROBOKASSA, False},
        {"PRIVAT24", PaymentTypeID.Privat24, False},
        {"TINKOFF", PaymentTypeID.Tinkoff, True},
        {"HAYPOST", PaymentTypeID.HayPost, True},
        {"KASPI", PaymentTypeID.Kaspi, True},
        {"KASSERVICE", PaymentTypeID.KASSservice, True},
        {"SBERBANK", PaymentTypeID.Sberbank, True},
        {"VIVAWALLET", PaymentTypeID.VivaWallet, False},
        {"CKASSA", PaymentTypeID.Ckassa, False},
        {"GOSBANK.SU", PaymentTypeID.GosbankSU, True},
        {"KASSA24", PaymentTypeID.Kassa24, False},
        {"PRODAMUS", PaymentTypeID.Prodamus, False},
        {"GLOBAL24", PaymentTypeID.GlobalMoney, False},
        {"LUGAPAY", PaymentTypeID.LugaPay, False},
        {"MOBIDRAM", PaymentTypeID.MobiDRAM, False},
        {"CLICKUZ", PaymentTypeID.Click, False},
        {"IPAYUA", PaymentTypeID.iPay, False},
        {"2CLICK", PaymentTypeID.Click2, False},
        {"PAYME", PaymentTypeID.PayMe, False},
        {"PAYHUB", PaymentTypeID.PayHUB, False},
        {"PAYBERRY", PaymentTypeID.PayBerry, True},
        {"GOROD74", PaymentTypeID.Gorod74, False},
        {"MODULBANK", PaymentTypeID.Modulbank, False},
        {"SISTEMA", PaymentTypeID.Sistema, False},
        {"RNKB", PaymentTypeID.RNKB, False},
        {"PSBANK", PaymentTypeID.PSB, False},
        {"ALFABANK", PaymentTypeID.Alphabank, False},
        {"IDRAM", PaymentTypeID.iDRAM, False},
        {"PAYANYWAY", PaymentTypeID.PayAnyWay, False},
        {"PAYKEEPER", PaymentTypeID.PayKeeper, False}}

    ''' <summary>
    ''' The "ID=" numbers of the web side from 100 on and the payment systems they stand for (the
    ''' numbers noted beside PaymentTypeID); a number below 100 is the PaymentTypeID itself.
    ''' </summary>
    Private ReadOnly PaySystemWebIDs As New Dictionary(Of Integer, PaymentTypeID) From {
        {100, PaymentTypeID.Modulbank}, {101, PaymentTypeID.KITonline}, {103, PaymentTypeID.RNKB},
        {104, PaymentTypeID.PSB}, {105, PaymentTypeID.Alphabank}}

    ''' <summary>
    ''' Reads the pay text a web payment system left in `addcash2`: PaymentComment gets the number
    ''' of the payment system (a PaymentTypeID, as the moneys record's actionsubid, the receipt
    ''' services and `unknown_payments`.`pay_type` take it; -1 when the text names none), and
    ''' Amount the sum to credit, rounded to 2 places. Only the first "||" field of the text is
    ''' read. InternalComment, the text of the moneys record, gets the pay text when the caller
    ''' left it empty. DayFeeBefore is added to the comment by the callers themselves.
    ''' </summary>
    Friend Sub GetPaymentIDandFinalAmount(ByVal PayText As String, ByRef Amount As Single, ByRef PaymentComment As String, ByRef InternalComment As String, ByVal DayFeeBefore As String)
        Try
            Dim Text As String = Split(If(PayText, ""), "||")(0).Trim
            Dim TextUpper As String = Text.ToUpper
            Dim PayID As PaymentTypeID = PaymentTypeID.Unknown
            If TextUpper.StartsWith("ID=") Then
                ' "ID=n", followed by anything that is not a digit.
                Dim Digits As String = ""
                For Each C As Char In TextUpper.Substring(3)
                    If Not Char.IsDigit(C) Then Exit For
                    Digits &= C
                Next
                If Digits.Length > 0 AndAlso Digits.Length < 6 Then
                    Dim N As Integer = CInt(Digits)
                    If PaySystemWebIDs.ContainsKey(N) Then
                        PayID = PaySystemWebIDs(N)
                    ElseIf [Enum].IsDefined(GetType(PaymentTypeID), N) Then
                        PayID = CType(N, PaymentTypeID)
                    End If
                End If
            Else
                For i = 0 To PaySystemNames.GetLength(0) - 1
                    Dim Name As String = PaySystemNames(i, 0)
                    If If(CBool(PaySystemNames(i, 2)), TextUpper.StartsWith(Name), TextUpper.Contains(Name)) Then
                        PayID = PaySystemNames(i, 1)
                        Exit For
                    End If
                Next
            End If
            PaymentComment = CStr(CInt(PayID))
            Amount = CSng(Math.Round(CDec(Amount), 2, MidpointRounding.AwayFromZero))
            If IsNothing(InternalComment) OrElse InternalComment.Length = 0 Then InternalComment = Text
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region

#Region "Web cabinet personalisation"
    ''' <summary>
    ''' Copies the web cabinet's personalised files (MyParams.WebPersonalize, set by
    ''' WebPersonalizeForm or the console's command) into the web folder through WEBPersonalizeCopy:
    ''' each file goes to the root of MyParams.WEBFolder under its own name, the contents of
    ''' OtherPath into the web folder itself. Nothing is copied while UseWebPersonalize is off or
    ''' no web folder is set. InNewThread: copy in a thread of its own (the window's call) or in
    ''' the caller's thread (the server's command handlers). WebFolderChanged: the web folder was
    ''' changed, so everything goes to the new one (every call copies every file).
    ''' </summary>
    Friend Sub StartPersonalization(Optional InNewThread As Boolean = True, Optional WebFolderChanged As Boolean = False)
        Try
            If Not MyParams.WebPersonalize.UseWebPersonalize Then Exit Sub
            If MyParams.WEBFolder.Length = 0 Then Exit Sub
            Dim Divider As String = If(MyParams.ConfigPathType = ConfigPathTypeInfo.Direct, PathDelemiter, "/")
            Dim Root As String = If(MyParams.WEBFolder.EndsWith(Divider), MyParams.WEBFolder, MyParams.WEBFolder & Divider)
            Dim List As New List(Of String())
            Dim WP = MyParams.WebPersonalize
            For Each Src As String In {WP.MainImg, WP.LogonImg, WP.Favicon, WP.StyleFile, WP.TemplateDef, WP.TemplateClear, WP.StaticPages}
                If String.IsNullOrEmpty(Src) Then Continue For
                If Not File.Exists(Src) Then Continue For
                List.Add({Src, Root & Path.GetFileName(Src)})
            Next
            If Not String.IsNullOrEmpty(WP.OtherPath) AndAlso Directory.Exists(WP.OtherPath) Then
                List.Add({WP.OtherPath.TrimEnd(PathDelemiter) & PathDelemiter, Root})
            End If
            If List.Count = 0 Then Exit Sub
            Dim Copy As New WEBPersonalizeCopy(List)
            If InNewThread Then
                Dim Trd As New Thread(AddressOf Copy.Go)
                Trd.IsBackground = True
                Trd.Start()
            Else
                Copy.Go()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region

#Region "Renamed web strings"
    ''' <summary>
    ''' The id under which a renamed string is kept in `renamed_strings`: the field number the
    ''' console's label name stands for (as the console maps it), else a stable number made from
    ''' the name itself (above the field numbers, below 2^31).
    ''' </summary>
    Friend Function GetWebKassaStringID(Key As String) As Long
        Select Case Key
            Case "Label25" : Return 16
            Case "Label23" : Return 103
            Case "Label28" : Return 17
            Case "Label37" : Return 23
            Case "Label27" : Return 24
            Case "Label26" : Return 25
            Case "Label46" : Return 47
            Case "Label24" : Return 48
            Case "Label48" : Return 51
            Case "Label31" : Return 59
            Case "Label32" : Return 61
            Case "Label55" : Return 75
            Case "Label42" : Return 78
            Case "Label40" : Return 77
            Case "Label47" : Return 50
            Case "Label22" : Return 60
            Case "Label45" : Return 73
            Case "ContactPerson" : Return 97
            Case "Label49" : Return 74
            Case "Label56" : Return 98
            Case "Label57" : Return 99
            Case "Label38" : Return 76
            Case "Label54" : Return 94
            Case "Label41" : Return 95
            Case "Label44" : Return 79
            Case "Label43" : Return 96
            Case "Label34" : Return 80
            Case "Label50" : Return 81
            Case "Label51" : Return 82
            Case "Label52" : Return 83
            Case "Label53" : Return 84
            Case "Label30" : Return 85
            Case "Label33" : Return 86
        End Select
        Dim Hash As Long = 0
        For Each C As Char In If(Key, "")
            Hash = (Hash * 31 + AscW(C)) Mod 2147483000L
        Next
        Return 1000 + Hash
    End Function
#End Region

#Region "Files written out of the program"
    ''' <summary>
    ''' Writes the libraries the program carries in its resources beside the program
    ''' (ExecutablePath), where the remote console and the script server started from there load
    ''' them: with WithScriptServer also the script server, with WithUpdater also the updater. An
    ''' empty resource is skipped; an existing file is kept unless Overwrite is set.
    ''' </summary>
    Friend Sub DumpMikroRemote(Overwrite As Boolean, WithScriptServer As Boolean, WithUpdater As Boolean)
        Dim Files As New List(Of KeyValuePair(Of String, Func(Of Byte())))
        Files.Add(New KeyValuePair(Of String, Func(Of Byte()))("MySql.Data.dll", Function() My.Resources.MySql_Data))
        Files.Add(New KeyValuePair(Of String, Func(Of Byte()))("Newtonsoft.Json.dll", Function() My.Resources.Newtonsoft_Json))
        Files.Add(New KeyValuePair(Of String, Func(Of Byte()))("Ionic.Zip.Reduced.dll", Function() My.Resources.DotNetZip))
        Files.Add(New KeyValuePair(Of String, Func(Of Byte()))("Renci.SshNet.dll", Function() My.Resources.Renci_SshNet))
        Files.Add(New KeyValuePair(Of String, Func(Of Byte()))("OpenPop.dll", Function() My.Resources.OpenPop))
        If WithScriptServer Then Files.Add(New KeyValuePair(Of String, Func(Of Byte()))("EldaTor_ScriptServer.exe", Function() My.Resources.EldaTor_ScriptServer))
        If WithUpdater Then Files.Add(New KeyValuePair(Of String, Func(Of Byte()))("Update.exe", Function() My.Resources.Update))
        For Each F In Files
            Try
                Dim Data As Byte() = F.Value.Invoke()
                If IsNothing(Data) OrElse Data.Length = 0 Then Continue For
                Dim Target As String = PreparePath(ExecutablePath & F.Key)
                If File.Exists(Target) And Not Overwrite Then Continue For
                File.WriteAllBytes(Target, Data)
            Catch ex As Exception
                ErrorToLog(ex, F.Key)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds the branded agent: the agent program beside this one (MikroAgent.exe) is copied into
    ''' the program's web folder, with the trailer the agent reads from its own file: "[ImgRegion]"
    ''' then, separated by "[NextIMGRegion]", the background, tray icon, play, stop, settings and
    ''' close images (MyParams.AgentResources 0–5, the file bytes as they are), the server address
    ''' and whether the agent may change it. A trailer already in the file is replaced. The tray
    ''' icon also becomes the program's icon (UpdateIconInMikroAgent). Quiet: errors only go to
    ''' the log.
    ''' </summary>
    Friend Sub SetAgentParams(Quiet As Boolean)
        Try
            Dim Source As String = PreparePath(ExecutablePath & "MikroAgent.exe")
            If Not File.Exists(Source) Then
                ErrorToLog(New FileNotFoundException(Source), "", Quiet, Not Quiet)
                Exit Sub
            End If
            Dim Latin As Text.Encoding = Text.Encoding.GetEncoding(28591)
            Dim Body As Byte() = File.ReadAllBytes(Source)
            Dim Marker As Byte() = Latin.GetBytes("[ImgRegion]")
            Dim Cut As Integer = IndexOfBytes(Body, Marker)
            Dim Out As New MemoryStream
            Out.Write(Body, 0, If(Cut >= 0, Cut, Body.Length))
            Out.Write(Marker, 0, Marker.Length)
            Dim Nxt As Byte() = Latin.GetBytes("[NextIMGRegion]")
            Dim Res As String() = If(MyParams.AgentResources, New String() {})
            For i = 0 To 5
                Dim F As String = If(Res.Length > i, Res(i), "")
                If Not String.IsNullOrEmpty(F) AndAlso File.Exists(F) Then
                    Dim B As Byte() = File.ReadAllBytes(F)
                    Out.Write(B, 0, B.Length)
                End If
                Out.Write(Nxt, 0, Nxt.Length)
            Next
            Dim Tail As Byte() = Latin.GetBytes(If(MyParams.AgentGoodIP, "") & "[NextIMGRegion]" & CStr(MyParams.AgentClientDisableChangeIP))
            Out.Write(Tail, 0, Tail.Length)
            Dim WebDir As String = PreparePath(ExecutablePath & "web" & PathDelemiter)
            If Not Directory.Exists(WebDir) Then Directory.CreateDirectory(WebDir)
            Dim Target As String = WebDir & "MikroAgent.exe"
            File.WriteAllBytes(Target, Out.ToArray)
            If Res.Length > 1 AndAlso Not String.IsNullOrEmpty(Res(1)) Then
                If IsWin() Then
                    Core_Win.UpdateIconInMikroAgent(Res(1), Target)
                Else
                    Core_Unix.UpdateIconInMikroAgent(Res(1), Target)
                End If
            End If
            NeedAutoAgentUpdate = False
        Catch ex As Exception
            ErrorToLog(ex, "", Quiet, Not Quiet)
        End Try
    End Sub

    ''' <summary>
    ''' The first place of Pattern in Data, or -1.
    ''' </summary>
    Private Function IndexOfBytes(Data As Byte(), Pattern As Byte()) As Integer
        For i = 0 To Data.Length - Pattern.Length
            Dim Found As Boolean = True
            For j = 0 To Pattern.Length - 1
                If Data(i + j) <> Pattern(j) Then
                    Found = False
                    Exit For
                End If
            Next
            If Found Then Return i
        Next
        Return -1
    End Function
#End Region

End Module
