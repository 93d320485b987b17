Imports Xunit
Imports ZentaLia

''' <summary>
''' Payments the web payment systems leave in `addcash2`, and the branded agent the server builds.
''' </summary>
<Collection("Core state")>
Public Class PaymentsTests

    ''' <summary>
    ''' The pay text names the payment system; the moneys record and the receipt services take its
    ''' number. A name inside another (SBRF_OSM holds OSMP) and the web side's "ID=" numbers from 100
    ''' on map to their own system; a cashier's text names none (-1).
    ''' </summary>
    <Theory>
    <InlineData("QIWI 79001234567||0||0", CInt(Settings.PaymentTypeID.QiwiBOX))>
    <InlineData("SBRF_OSMP 1234", CInt(Settings.PaymentTypeID.OSMP_Sberbank))>
    <InlineData("EASYAMPAY 55", CInt(Settings.PaymentTypeID.EasypayAM))>
    <InlineData("ID=100 abc", CInt(Settings.PaymentTypeID.Modulbank))>
    <InlineData("ID=20", CInt(Settings.PaymentTypeID.Tinkoff))>
    <InlineData("chaiser=admin", CInt(Settings.PaymentTypeID.Unknown))>
    Public Sub PayTextGivesPaymentSystemNumber(Text As String, Expected As Integer)
        Dim Amount As Single = 10.005
        Dim PayComment As String = ""
        Dim Internal As String = ""
        Core.GetPaymentIDandFinalAmount(Text, Amount, PayComment, Internal, "")
        Assert.Equal(CStr(Expected), PayComment)
        Assert.Equal(10.01F, Amount)
        Assert.Equal(Split(Text, "||")(0), Internal)
    End Sub

    ''' <summary>
    ''' The agent beside the program is copied into the program's web folder with the trailer the
    ''' agent reads from its own file: images, then the server address and the no-change flag; a
    ''' trailer already there is replaced.
    ''' </summary>
    <Fact>
    Public Sub AgentGetsBrandingTrailer()
        Dim Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "agentk" & Guid.NewGuid.ToString("N")) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(Dir)
        Dim OldPath As String = Core.ExecutablePath
        Try
            Core.CreateParams(False)
            IO.File.WriteAllBytes(Dir & "MikroAgent.exe", Text.Encoding.ASCII.GetBytes("MZbody[ImgRegion]old"))
            IO.File.WriteAllBytes(Dir & "bg.png", New Byte() {1, 2, 200})
            Core.ExecutablePath = Dir
            Core.MyParams.AgentResources = New String() {Dir & "bg.png", "", "", "", "", "", ""}
            Core.MyParams.AgentGoodIP = "127.0.0.1"
            Core.MyParams.AgentClientDisableChangeIP = True
            Core.SetAgentParams(True)
            Dim Data As Byte() = IO.File.ReadAllBytes(Dir & "web" & IO.Path.DirectorySeparatorChar & "MikroAgent.exe")
            Dim Txt As String = Text.Encoding.GetEncoding(28591).GetString(Data)
            Assert.StartsWith("MZbody[ImgRegion]", Txt)
            Dim SPL = Split(Mid(Txt, InStr(Txt, "[ImgRegion]") + 11), "[NextIMGRegion]")
            Assert.Equal(8, SPL.Length)
            Assert.Equal(Text.Encoding.GetEncoding(28591).GetString(New Byte() {1, 2, 200}), SPL(0))
            Assert.Equal("127.0.0.1", SPL(6))
            Assert.True(CBool(SPL(7)))
        Finally
            Core.ExecutablePath = OldPath
            Try
                IO.Directory.Delete(Dir, True)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' A FISCALIZE of a payment through InitPRO (kind 1) goes to the receipt when InitPRO is on, whatever its
    ''' log flag, and not when it is off. With no InitPRO server here the receipt is not taken and waits among
    ''' the lost receipts.
    ''' </summary>
    <Fact>
    Public Sub FiscalizeFollowsTheProviderNotItsLogFlag()
        Core.CreateParams(False)
        Core.AddAdminCashier()
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
        Dim U As New User
        U.Billing.Tarif = Core.NullTarif
        U.Billing.Group = Core.NullGroup
        Core.UsersArray.Add(U)
        Core.MyParams.Payments.Add(New Settings.PaymentTypeInfo(74400001, "kassa", Settings.PaymentTypeID.InitPRO, New Dictionary(Of String, Object) From {{"InitPROpaymentSystems", "7*9"}}))
        Dim Fiscalize = Sub() Call New ServiceBG().ProcessCommand2({"FISCALIZE", "1", CStr(U.Autorize.ShortGUID), "100", "9"}, T)
        Core.MyParams.UseInitPRO = False
        Core.MyParams.InitPROLogs = True
        Fiscalize()
        Assert.Empty(Core.MyParams.LostReceipts)
        Core.MyParams.UseInitPRO = True
        Core.MyParams.InitPROLogs = False
        Fiscalize()
        Assert.Equal(U, Core.MyParams.LostReceipts.Single.Usr)
    End Sub

End Class
