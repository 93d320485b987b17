Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

''' <summary>
''' The console windows' event handlers: the prepaid cards list and the tariff window (its
''' address ranges, turbo and credit choices, number boxes and closing). Each window is built
''' and driven on its own thread, bounded in time, as the console would.
''' </summary>
<Collection("Core state")>
Public Class FormEventsTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from, with the settings
    ''' loader the windows read their language through.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    ''' <summary>
    ''' Runs Body on a new STA thread and waits at most a minute for it; a window that waits
    ''' for a click (a message box) fails the test instead of hanging it.
    ''' </summary>
    Friend Shared Sub OnWindowThread(Body As Action)
        Dim Failure As Exception = Nothing
        Dim T As New Thread(Sub()
                                Try
                                    Body()
                                Catch ex As Exception
                                    Failure = ex
                                End Try
                            End Sub)
        T.SetApartmentState(ApartmentState.STA)
        T.IsBackground = True
        T.Start()
        If Not T.Join(60000) Then Assert.True(False, "the window did not finish within a minute; open: " & String.Join("; ", Application.OpenForms.Cast(Of Form).Select(Function(F) F.GetType.Name & " """ & F.Text & """")))
        If Not IsNothing(Failure) Then Throw New Exception(Failure.Message, Failure)
    End Sub

    ''' <summary>
    ''' Raises the window's Activated event, as the desktop does when the window comes to the
    ''' front (Xvfb has no window manager to do it).
    ''' </summary>
    Friend Shared Sub Activate(F As Form)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub CardsListShowsTheFilteredCardsAsRows()
        OnWindowThread(
            Sub()
                Dim F As New CardsFRM
                Try
                    ' Rows in the order of the window's SELECT: number, login, password, value,
                    ' value 2, money type, created, activated, activator, tariff, enabled,
                    ' selling point, series, group.
                    F.Cards = New List(Of Object()) From {
                        New Object() {2, "login2", "pass2", 150, 0, 0, "01.12.2026 10:00:00", "01.01.0001 0:00:00", "", 0, 1, 0, 7, 0},
                        New Object() {1, "login1", "pass1", 30, 0, 0, "01.12.2026 10:00:00", "02.12.2026 10:00:00", "client1", 0, 0, 0, 7, 0}}
                    F.MakeFilter()

                    Assert.Equal(2, F.CardsList.VirtualListSize)
                    Dim First As ListViewItem = F.CardsList.Items(0)
                    Assert.Equal("1", First.Text)
                    Assert.Equal("login1", First.SubItems(1).Text)
                    Assert.Equal("client1", First.SubItems(8).Text)
                    Assert.Equal("7", First.SubItems(12).Text)
                    Assert.Equal(Color.Gray, First.ForeColor)
                    Dim Second As ListViewItem = F.CardsList.Items(1)
                    Assert.Equal("login2", Second.SubItems(1).Text)
                    Assert.Equal("150", Second.SubItems(4).Tag)
                    Assert.Equal(Color.Black, Second.ForeColor)
                Finally
                    F.Dispose()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub TariffWindowShowsItsAddressRangesWhenActivated()
        OnWindowThread(
            Sub()
                Dim F As New ADD_Tarif
                Try
                    F.MyIPRanges.Add(New IPRange("10.0.0.1", "10.0.0.50", 0))
                    F.MyIPRanges.Add(New IPRange("10.0.1.1", "10.0.1.9", 0))
                    F.Tag = 0
                    F.Show()
                    Activate(F)

                    Assert.Equal(2, F.IPsList.VirtualListSize)
                    Dim Row As ListViewItem = F.IPsList.Items(1)
                    Assert.Equal("10.0.1.1", Row.Text)
                    Assert.Equal("10.0.1.9", Row.SubItems(1).Text)
                    Assert.Equal(F.MyIPRanges(1).GUID, CLng(Row.Tag))
                Finally
                    F.Dispose()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAStoredTurboOrCreditFillsItsFields()
        Dim Turbo As New Settings.TurboInfo(12345678901234, "Turbo", 90, 200, 15, 720, 1, True, Settings.PayTimeInfo.PostFee, 150)
        Dim Credit As New Settings.DelayedFeeInfo(23456789012345, "Credit", 300, 3, 5, 20, True, True, -100, False, True, 1000, False, False)
        Core.MyParams.Turbos.Add(Turbo)
        Core.MyParams.DelayedPays.Add(Credit)
        OnWindowThread(
            Sub()
                Dim F As New ADD_Tarif
                Try
                    F.FillTurbosAndCredit(-1)

                    F.TurbosBOX.SelectedIndex = 0
                    Assert.Equal(Turbo.GUID, CLng(F.TurbosBOX.Tag))
                    Assert.Equal("90", F.TurboLen.Text)
                    Assert.Equal("15", F.TurboCost.Text)
                    Assert.Equal("720", F.TurboPause.Text)
                    Assert.Equal("150", F.TurboProzTx.Text)
                    Assert.True(F.PayWithSubscriptionFee.Checked)

                    F.CreditsBOX.SelectedIndex = 0
                    Assert.Equal(Credit.GUID, CLng(F.CreditsBOX.Tag))
                    Assert.Equal("300", F.DelayedFeeAddMoney.Text)
                    Assert.Equal("20", F.DelayedFeeCost.Text)
                    Assert.True(F.DelayedFeeOnlyOnInMonth.Checked)
                Finally
                    F.Dispose()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub TariffNumberBoxesMarkValuesOutOfTheirRange()
        OnWindowThread(
            Sub()
                Dim F As New ADD_Tarif
                Try
                    ' Free traffic: not below 0. Fee day: 1 to 31.
                    F.FreeTraf.Text = "-5"
                    Assert.Equal(Core.Bad_Data_Color, F.FreeTraf.ForeColor)
                    F.FreeTraf.Text = "5"
                    Assert.Equal(Core.Good_Data_Color, F.FreeTraf.ForeColor)
                    F.TarifFeeDate.Text = "32"
                    Assert.Equal(Core.Bad_Data_Color, F.TarifFeeDate.ForeColor)
                    F.TarifFeeDate.Text = "31"
                    Assert.Equal(Core.Good_Data_Color, F.TarifFeeDate.ForeColor)
                    Assert.NotEqual(Core.Good_Data_Color, Core.Bad_Data_Color)
                Finally
                    F.Dispose()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub ClosingTheTariffWindowReleasesItsLimitDialogs()
        OnWindowThread(
            Sub()
                Dim F As New ADD_Tarif
                Try
                    F.Show()
                    F.Close()
                    Assert.True(F.DL.IsDisposed)
                    Assert.True(F.ML.IsDisposed)
                Finally
                    F.Dispose()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub ActivityWindowOpensWithAnyProtocolAndFiltersByTheChosenOne()
        OnWindowThread(
            Sub()
                Dim F As New Activity
                Try
                    F.Show()
                    Assert.Equal("-", F.ProtocolText.Text)
                    F.ProtocolText.SelectedItem = "UDP"
                    Dim T = GetType(Activity)
                    T.GetMethod("SetFilter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, Nothing)
                    Dim Filter As Core.ActivityFilterInfo = T.GetField("Filter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F)
                    Assert.True(Filter.UseProtocolFilter)
                    Assert.Equal(17, Filter.Protocol)
                Finally
                    F.Dispose()
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' The time range window's hour grid: a click ticks an hour, and a second click on it, with
    ''' no move of the mouse between, takes it back.
    ''' </summary>
    <Fact>
    Public Sub SecondClickOnAnHourTakesItBack()
        OnWindowThread(
            Sub()
                Dim F As New TimeAndSpeed With {.TimeArray = New Boolean(1, 23) {}}
                Try
                    F.Show()
                    Dim Down = GetType(TimeAndSpeed).GetMethod("TimeGrid_MouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    Down.Invoke(F, {F.TimeGrid, New MouseEventArgs(MouseButtons.Left, 1, 5 * 24 + 5, 5, 0)})
                    Assert.True(F.TimeArray(0, 5))
                    Down.Invoke(F, {F.TimeGrid, New MouseEventArgs(MouseButtons.Left, 1, 5 * 24 + 5, 5, 0)})
                    Assert.False(F.TimeArray(0, 5))
                Finally
                    F.Dispose()
                End Try
            End Sub)
    End Sub

End Class
