Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.UsersList = New System.Windows.Forms.ListView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddCashMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditClientMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddClientMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveClientMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PaymentsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Additionals0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectServices = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlanedPayments = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyClinetInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem73 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendMailMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendSMSmenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendAgentMessageMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChatAImenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.StartTurboMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem65 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartPromisedPaymentMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartReservingMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveToArciveMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem23 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectNnetxTariffMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PersonalCreditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PersonalPaymentMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПерсональныйДеньОплатыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PersonalGuarantedSpeedMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripSeparator()
        Me.Additionals1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗапуститьАбонентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОстановитьАбонентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.РазъединитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem28 = New System.Windows.Forms.ToolStripSeparator()
        Me.КорпоративныеSIMMegaFonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem81 = New System.Windows.Forms.ToolStripSeparator()
        Me.AutoPromisedPaymentMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОфертаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChangeCommentsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Комментарий1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Комментарий2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Комментарий3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Комментарий4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChangeInformationMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Информация1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Информация2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem40 = New System.Windows.Forms.ToolStripSeparator()
        Me.StatusesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem43 = New System.Windows.Forms.ToolStripSeparator()
        Me.РедактироватьToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВыполнитьСкриптДляАбонентовToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem66 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem75 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem76 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem24 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВозвратитьСБлокирующегоТарифаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem38 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИзменитьПредыдущийТарифToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаДеньToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВесьToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem31 = New System.Windows.Forms.ToolStripSeparator()
        Me.УстановитьЗначенияToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УстановитьБонусныйТрафикToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem37 = New System.Windows.Forms.ToolStripSeparator()
        Me.ДополнительнынПоляToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИнтерфейсБалансировкиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem27 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem74 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem59 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИзменитьДатуПоследнейАктивностиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem79 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИзменитьДатуСозданияКлиентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem60 = New System.Windows.Forms.ToolStripSeparator()
        Me.ResetPrePayment = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem86 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem85 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДругоеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КонвертироватьМастераВКлиентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СделатьКлиентаМастеромToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Other = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem30 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem26 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem32 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОбъеденитьКлиентовToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.РазъеденитьАккаунтыКлиентовToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoneyMove = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem33 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem34 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem67 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem47 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem63 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem71 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem87 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem72 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem77 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem53 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetTriniTyID = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetSweetID = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem57 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem56 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem80 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem58 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem62 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem68 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem64 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem82 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem84 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИзменитьИдентификаторMicroimpulsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem70 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДниАктивностиКлиентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПомесячныйОтчётОбАктивностиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтчётПоСреднейВыручкеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтправленныеОповещенияToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтчётОПодключенияхToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛогиДействийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИзменитьИдентификаторВUserSideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem36 = New System.Windows.Forms.ToolStripSeparator()
        Me.FastCommandMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem61 = New System.Windows.Forms.ToolStripSeparator()
        Me.НастроитьБыстрыеКомандыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupsCashAcc = New System.Windows.Forms.ToolStripMenuItem()
        Me.КартыОплатыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem35 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClientsOnMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintTemplateMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.НастройкиToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem89 = New System.Windows.Forms.ToolStripSeparator()
        Me.НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendedMesagesMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpeedGraph = New System.Windows.Forms.ToolStripMenuItem()
        Me.TicketsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.StockMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.NetActivity = New System.Windows.Forms.ToolStripMenuItem()
        Me.BigImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.RefTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MainMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ПоказатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LockMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.НастройкиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КассирыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДополнительноToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИнформерToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВыходToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TopInformer = New System.Windows.Forms.ToolStrip()
        Me.ToolsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.НастроитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripDropDownButton2_777 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.Logic_777 = New System.Windows.Forms.ToolStripSplitButton()
        Me.NotEq = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem55 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondOr = New System.Windows.Forms.ToolStripMenuItem()
        Me.CondAnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1_777 = New System.Windows.Forms.ToolStripSeparator()
        Me.Filter_777 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripDropDownButton1_777 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.СкрыватьОстановленныхToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СкрыватьНеавторизToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СкрыватьнеактивныхToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СкрыватьЗарезервированныхКлиентовToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СкрыватьАрхивныхКлиентовToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Inform = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВидСпискаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПодробныйToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КраткийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КраткийМелкийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КраткийМелкий2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSplitButton1_777 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ГруппыToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ГруппыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EckeubToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IPДиапазоныToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SMSкартыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СкриптыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.LjgjkybntkmyjToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалённыйКлиентыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛогВыданныхКлиентуIPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem69 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛогВыходаКлиентовОнлайнToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛогАвторизацииКлиентовИКассировToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛогоЗамеровСкоростиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.НеопознанныеПлатежиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛогОтправленныхСообщенийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ФункцииToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СервисныеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПеречитатьMikrotikToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДиагностикаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem41 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПерезагрузитьMikroTikToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem88 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem29 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem78 = New System.Windows.Forms.ToolStripSeparator()
        Me.СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИмпортЭкспортToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИмпортироватьОльзователейToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВыгрузкаВТекстовыйФайлToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem83 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ИмпортПлатежейToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Ref2_777 = New System.Windows.Forms.ToolStripSeparator()
        Me.Ref_777 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7_777 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator3_777 = New System.Windows.Forms.ToolStripSeparator()
        Me.StartBTN = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1_777 = New System.Windows.Forms.ToolStripButton()
        Me.StopBTN = New System.Windows.Forms.ToolStripButton()
        Me.MoneyBTN = New System.Windows.Forms.ToolStripButton()
        Me.DisconnectBTN = New System.Windows.Forms.ToolStripButton()
        Me.PaymentsMenuTop = New System.Windows.Forms.ToolStripSplitButton()
        Me.PlanedPaymentsTop = New System.Windows.Forms.ToolStripButton()
        Me.NetActivityTop = New System.Windows.Forms.ToolStripSplitButton()
        Me.SpeedGraphTop = New System.Windows.Forms.ToolStripSplitButton()
        Me.CardsTop = New System.Windows.Forms.ToolStripButton()
        Me.TicketsMenuTop = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.SendMailMenuTop = New System.Windows.Forms.ToolStripButton()
        Me.SendSMSmenuTop = New System.Windows.Forms.ToolStripSplitButton()
        Me.ПланировщикРассылкиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЭToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem39 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЛогПополненийЧерезSMSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛогПополненийЧерезEmailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem42 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОтправитьЫЬЫToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.NewsTop = New System.Windows.Forms.ToolStripButton()
        Me.SpeedGraph2Top = New System.Windows.Forms.ToolStripButton()
        Me.CopyClinetInfoTop = New System.Windows.Forms.ToolStripButton()
        Me.ClientsOnMapTop = New System.Windows.Forms.ToolStripButton()
        Me.ActivateProgramBTN_777 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ID_Menu1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ID_Menu0 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПроверитьАктивациюОнлайнToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LostPayments_777 = New System.Windows.Forms.ToolStripButton()
        Me.ChatAImenuTop = New System.Windows.Forms.ToolStripButton()
        Me.ClearFilter = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ConfigureFilter = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.BottomInformer = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.Label0 = New System.Windows.Forms.ToolStripLabel()
        Me.InEnabledColor = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.InDisabledColor = New System.Windows.Forms.ToolStripLabel()
        Me.InStopLabel = New System.Windows.Forms.ToolStripLabel()
        Me.InStopedColor = New System.Windows.Forms.ToolStripLabel()
        Me.InCreditLabel = New System.Windows.Forms.ToolStripLabel()
        Me.InCreditColor = New System.Windows.Forms.ToolStripLabel()
        Me.InTurboLabel = New System.Windows.Forms.ToolStripLabel()
        Me.InTurboColor = New System.Windows.Forms.ToolStripLabel()
        Me.Status1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S3 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ArchiveLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S4 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status0 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S0 = New System.Windows.Forms.ToolStripLabel()
        Me.S00 = New System.Windows.Forms.ToolStripLabel()
        Me.ErrorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ErrorWithNetFlow = New System.Windows.Forms.ToolStripButton()
        Me.ErrorWithSMS = New System.Windows.Forms.ToolStripButton()
        Me.ErrorWithDB = New System.Windows.Forms.ToolStripButton()
        Me.SelectetSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectedLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SelectedSum = New System.Windows.Forms.ToolStripLabel()
        Me.BG_Action_Info = New System.Windows.Forms.ToolStripButton()
        Me.DoubleMikroTikAlert = New System.Windows.Forms.ToolStripButton()
        Me.SaveCFG_Error_Label = New System.Windows.Forms.ToolStripButton()
        Me.SaveWEB_Error = New System.Windows.Forms.ToolStripButton()
        Me.ConnectStatus2 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ActionHUB = New System.Windows.Forms.ToolStripButton()
        Me.GoodHostError = New System.Windows.Forms.ToolStripButton()
        Me.BadHostError = New System.Windows.Forms.ToolStripButton()
        Me.storage_bad = New System.Windows.Forms.ToolStripButton()
        Me.WEB_ALLERT = New System.Windows.Forms.ToolStripLabel()
        Me.WEB_ALLERT2 = New System.Windows.Forms.ToolStripLabel()
        Me.SortTrafMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.СортироватьПоСуточномуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.СуточныйToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.МесячныйToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВесьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВходящийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтображатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem25 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЗаДеньToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВесьToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИсходящийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.RollContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.РазвернутьВсеЭлементыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СвернутьВсеЭлементыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WaitPanel = New System.Windows.Forms.Panel()
        Me.WaitClientsPanel = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.WaitLBL = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SortTrafMenu2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem44 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem45 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem46 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem48 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem49 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem50 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem51 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem52 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem54 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusesMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShortAddressContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TmpMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ActivationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SmallImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.MainMenu.SuspendLayout()
        Me.TopInformer.SuspendLayout()
        Me.ToolsContext.SuspendLayout()
        CType(Me.ClearFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConfigureFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomInformer.SuspendLayout()
        Me.SortTrafMenu.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RollContext.SuspendLayout()
        Me.WaitPanel.SuspendLayout()
        Me.WaitClientsPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SortTrafMenu2.SuspendLayout()
        Me.ShortAddressContext.SuspendLayout()
        Me.SuspendLayout()
        '
        'UsersList
        '
        Me.UsersList.AllowColumnReorder = True
        resources.ApplyResources(Me.UsersList, "UsersList")
        Me.UsersList.BackColor = System.Drawing.SystemColors.Window
        Me.UsersList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.UsersList.FullRowSelect = True
        Me.UsersList.GridLines = True
        Me.UsersList.HideSelection = False
        Me.UsersList.LargeImageList = Me.BigImageList
        Me.UsersList.Name = "UsersList"
        Me.UsersList.ShowGroups = False
        Me.UsersList.ShowItemToolTips = True
        Me.UsersList.SmallImageList = Me.SmallImageList
        Me.UsersList.UseCompatibleStateImageBehavior = False
        Me.UsersList.View = System.Windows.Forms.View.Details
        Me.UsersList.VirtualMode = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddCashMenu, Me.ToolStripMenuItem10, Me.EditClientMenu, Me.AddClientMenu, Me.RemoveClientMenu, Me.PaymentsMenu, Me.Additionals0, Me.SpeedGraph, Me.TicketsMenu, Me.StockMenu, Me.ToolStripMenuItem6, Me.NetActivity})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'AddCashMenu
        '
        resources.ApplyResources(Me.AddCashMenu, "AddCashMenu")
        Me.AddCashMenu.Image = Global.MellaRio.My.Resources.Resources.emblem_money
        Me.AddCashMenu.Name = "AddCashMenu"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        '
        'EditClientMenu
        '
        resources.ApplyResources(Me.EditClientMenu, "EditClientMenu")
        Me.EditClientMenu.Image = Global.MellaRio.My.Resources.Resources.edit9
        Me.EditClientMenu.Name = "EditClientMenu"
        '
        'AddClientMenu
        '
        Me.AddClientMenu.Image = Global.MellaRio.My.Resources.Resources.edit_add
        Me.AddClientMenu.Name = "AddClientMenu"
        resources.ApplyResources(Me.AddClientMenu, "AddClientMenu")
        '
        'RemoveClientMenu
        '
        Me.RemoveClientMenu.Image = Global.MellaRio.My.Resources.Resources.edit_remove
        Me.RemoveClientMenu.Name = "RemoveClientMenu"
        resources.ApplyResources(Me.RemoveClientMenu, "RemoveClientMenu")
        '
        'PaymentsMenu
        '
        Me.PaymentsMenu.Image = Global.MellaRio.My.Resources.Resources.currency_dollarred
        Me.PaymentsMenu.Name = "PaymentsMenu"
        resources.ApplyResources(Me.PaymentsMenu, "PaymentsMenu")
        '
        'Additionals0
        '
        Me.Additionals0.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectServices, Me.PlanedPayments, Me.CopyClinetInfo, Me.ToolStripMenuItem73, Me.SendMailMenu, Me.SendSMSmenu, Me.SendAgentMessageMenu, Me.ChatAImenu, Me.ToolStripMenuItem7, Me.StartTurboMenu, Me.ToolStripMenuItem65, Me.StartPromisedPaymentMenu, Me.StartReservingMenu, Me.MoveToArciveMenu, Me.ToolStripMenuItem23, Me.SelectNnetxTariffMenu, Me.PersonalCreditMenu, Me.PersonalPaymentMenu, Me.ПерсональныйДеньОплатыToolStripMenuItem, Me.PersonalGuarantedSpeedMenu, Me.ToolStripMenuItem21, Me.Additionals1, Me.ResetMenu, Me.Other, Me.TVToolStripMenuItem, Me.ToolStripMenuItem70, Me.ЛогиДействийToolStripMenuItem, Me.ИзменитьИдентификаторВUserSideToolStripMenuItem, Me.ToolStripMenuItem36, Me.FastCommandMenu, Me.GroupsCashAcc, Me.КартыОплатыToolStripMenuItem, Me.ToolStripMenuItem35, Me.ClientsOnMap, Me.NewsMenu, Me.ToolStripMenuItem8, Me.PrintTemplateMenu, Me.SendedMesagesMenu})
        Me.Additionals0.Image = Global.MellaRio.My.Resources.Resources.checkedbox
        resources.ApplyResources(Me.Additionals0, "Additionals0")
        Me.Additionals0.Name = "Additionals0"
        '
        'SelectServices
        '
        Me.SelectServices.Image = Global.MellaRio.My.Resources.Resources.services_1086
        Me.SelectServices.Name = "SelectServices"
        resources.ApplyResources(Me.SelectServices, "SelectServices")
        '
        'PlanedPayments
        '
        Me.PlanedPayments.Image = Global.MellaRio.My.Resources.Resources.clock4_money2
        Me.PlanedPayments.Name = "PlanedPayments"
        resources.ApplyResources(Me.PlanedPayments, "PlanedPayments")
        '
        'CopyClinetInfo
        '
        Me.CopyClinetInfo.Image = Global.MellaRio.My.Resources.Resources.editpaste
        Me.CopyClinetInfo.Name = "CopyClinetInfo"
        resources.ApplyResources(Me.CopyClinetInfo, "CopyClinetInfo")
        '
        'ToolStripMenuItem73
        '
        Me.ToolStripMenuItem73.Image = Global.MellaRio.My.Resources.Resources.editpaste_fio
        Me.ToolStripMenuItem73.Name = "ToolStripMenuItem73"
        resources.ApplyResources(Me.ToolStripMenuItem73, "ToolStripMenuItem73")
        '
        'SendMailMenu
        '
        Me.SendMailMenu.Image = Global.MellaRio.My.Resources.Resources.email_8859
        Me.SendMailMenu.Name = "SendMailMenu"
        resources.ApplyResources(Me.SendMailMenu, "SendMailMenu")
        '
        'SendSMSmenu
        '
        Me.SendSMSmenu.Image = Global.MellaRio.My.Resources.Resources.message_edit
        Me.SendSMSmenu.Name = "SendSMSmenu"
        resources.ApplyResources(Me.SendSMSmenu, "SendSMSmenu")
        '
        'SendAgentMessageMenu
        '
        Me.SendAgentMessageMenu.Image = Global.MellaRio.My.Resources.Resources.AgentMail
        Me.SendAgentMessageMenu.Name = "SendAgentMessageMenu"
        resources.ApplyResources(Me.SendAgentMessageMenu, "SendAgentMessageMenu")
        '
        'ChatAImenu
        '
        Me.ChatAImenu.Image = Global.MellaRio.My.Resources.Resources.chat
        Me.ChatAImenu.Name = "ChatAImenu"
        resources.ApplyResources(Me.ChatAImenu, "ChatAImenu")
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        '
        'StartTurboMenu
        '
        Me.StartTurboMenu.Image = Global.MellaRio.My.Resources.Resources.spdbut64
        Me.StartTurboMenu.Name = "StartTurboMenu"
        resources.ApplyResources(Me.StartTurboMenu, "StartTurboMenu")
        '
        'ToolStripMenuItem65
        '
        Me.ToolStripMenuItem65.Image = Global.MellaRio.My.Resources.Resources.time_add_1607
        Me.ToolStripMenuItem65.Name = "ToolStripMenuItem65"
        resources.ApplyResources(Me.ToolStripMenuItem65, "ToolStripMenuItem65")
        '
        'StartPromisedPaymentMenu
        '
        Me.StartPromisedPaymentMenu.Image = Global.MellaRio.My.Resources.Resources.promisepaybut64
        Me.StartPromisedPaymentMenu.Name = "StartPromisedPaymentMenu"
        resources.ApplyResources(Me.StartPromisedPaymentMenu, "StartPromisedPaymentMenu")
        '
        'StartReservingMenu
        '
        Me.StartReservingMenu.Image = Global.MellaRio.My.Resources.Resources.kalarm_8886
        Me.StartReservingMenu.Name = "StartReservingMenu"
        resources.ApplyResources(Me.StartReservingMenu, "StartReservingMenu")
        '
        'MoveToArciveMenu
        '
        Me.MoveToArciveMenu.Image = Global.MellaRio.My.Resources.Resources.archiver_f
        Me.MoveToArciveMenu.Name = "MoveToArciveMenu"
        resources.ApplyResources(Me.MoveToArciveMenu, "MoveToArciveMenu")
        '
        'ToolStripMenuItem23
        '
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        resources.ApplyResources(Me.ToolStripMenuItem23, "ToolStripMenuItem23")
        '
        'SelectNnetxTariffMenu
        '
        Me.SelectNnetxTariffMenu.Image = Global.MellaRio.My.Resources.Resources.gnome_settings_default_applications_3019
        Me.SelectNnetxTariffMenu.Name = "SelectNnetxTariffMenu"
        resources.ApplyResources(Me.SelectNnetxTariffMenu, "SelectNnetxTariffMenu")
        '
        'PersonalCreditMenu
        '
        Me.PersonalCreditMenu.Image = Global.MellaRio.My.Resources.Resources.money_3466
        Me.PersonalCreditMenu.Name = "PersonalCreditMenu"
        resources.ApplyResources(Me.PersonalCreditMenu, "PersonalCreditMenu")
        '
        'PersonalPaymentMenu
        '
        Me.PersonalPaymentMenu.Image = Global.MellaRio.My.Resources.Resources.money_minus_5076
        Me.PersonalPaymentMenu.Name = "PersonalPaymentMenu"
        resources.ApplyResources(Me.PersonalPaymentMenu, "PersonalPaymentMenu")
        '
        'ПерсональныйДеньОплатыToolStripMenuItem
        '
        Me.ПерсональныйДеньОплатыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.calendar_view_day_1447
        Me.ПерсональныйДеньОплатыToolStripMenuItem.Name = "ПерсональныйДеньОплатыToolStripMenuItem"
        resources.ApplyResources(Me.ПерсональныйДеньОплатыToolStripMenuItem, "ПерсональныйДеньОплатыToolStripMenuItem")
        '
        'PersonalGuarantedSpeedMenu
        '
        Me.PersonalGuarantedSpeedMenu.Image = Global.MellaRio.My.Resources.Resources.top_8130
        Me.PersonalGuarantedSpeedMenu.Name = "PersonalGuarantedSpeedMenu"
        resources.ApplyResources(Me.PersonalGuarantedSpeedMenu, "PersonalGuarantedSpeedMenu")
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        resources.ApplyResources(Me.ToolStripMenuItem21, "ToolStripMenuItem21")
        '
        'Additionals1
        '
        Me.Additionals1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗапуститьАбонентаToolStripMenuItem, Me.ОстановитьАбонентаToolStripMenuItem, Me.РазъединитьToolStripMenuItem, Me.ToolStripMenuItem28, Me.КорпоративныеSIMMegaFonToolStripMenuItem, Me.ToolStripMenuItem81, Me.AutoPromisedPaymentMenu, Me.ОфертаToolStripMenuItem, Me.ChangeCommentsMenu, Me.ChangeInformationMenu, Me.ToolStripMenuItem40, Me.StatusesMenuItem, Me.ВыполнитьСкриптДляАбонентовToolStripMenuItem})
        Me.Additionals1.Image = Global.MellaRio.My.Resources.Resources.flag_exclamation_2871
        Me.Additionals1.Name = "Additionals1"
        resources.ApplyResources(Me.Additionals1, "Additionals1")
        '
        'ЗапуститьАбонентаToolStripMenuItem
        '
        Me.ЗапуститьАбонентаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.play_ltr
        Me.ЗапуститьАбонентаToolStripMenuItem.Name = "ЗапуститьАбонентаToolStripMenuItem"
        resources.ApplyResources(Me.ЗапуститьАбонентаToolStripMenuItem, "ЗапуститьАбонентаToolStripMenuItem")
        '
        'ОстановитьАбонентаToolStripMenuItem
        '
        Me.ОстановитьАбонентаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.gtk_stop
        Me.ОстановитьАбонентаToolStripMenuItem.Name = "ОстановитьАбонентаToolStripMenuItem"
        resources.ApplyResources(Me.ОстановитьАбонентаToolStripMenuItem, "ОстановитьАбонентаToolStripMenuItem")
        '
        'РазъединитьToolStripMenuItem
        '
        Me.РазъединитьToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.stock_disconnect
        Me.РазъединитьToolStripMenuItem.Name = "РазъединитьToolStripMenuItem"
        resources.ApplyResources(Me.РазъединитьToolStripMenuItem, "РазъединитьToolStripMenuItem")
        '
        'ToolStripMenuItem28
        '
        Me.ToolStripMenuItem28.Name = "ToolStripMenuItem28"
        resources.ApplyResources(Me.ToolStripMenuItem28, "ToolStripMenuItem28")
        '
        'КорпоративныеSIMMegaFonToolStripMenuItem
        '
        Me.КорпоративныеSIMMegaFonToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.Megafon
        Me.КорпоративныеSIMMegaFonToolStripMenuItem.Name = "КорпоративныеSIMMegaFonToolStripMenuItem"
        resources.ApplyResources(Me.КорпоративныеSIMMegaFonToolStripMenuItem, "КорпоративныеSIMMegaFonToolStripMenuItem")
        '
        'ToolStripMenuItem81
        '
        Me.ToolStripMenuItem81.Name = "ToolStripMenuItem81"
        resources.ApplyResources(Me.ToolStripMenuItem81, "ToolStripMenuItem81")
        '
        'AutoPromisedPaymentMenu
        '
        Me.AutoPromisedPaymentMenu.Image = Global.MellaRio.My.Resources.Resources.emblem_money
        Me.AutoPromisedPaymentMenu.Name = "AutoPromisedPaymentMenu"
        resources.ApplyResources(Me.AutoPromisedPaymentMenu, "AutoPromisedPaymentMenu")
        '
        'ОфертаToolStripMenuItem
        '
        Me.ОфертаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.clipboard__pencil
        Me.ОфертаToolStripMenuItem.Name = "ОфертаToolStripMenuItem"
        resources.ApplyResources(Me.ОфертаToolStripMenuItem, "ОфертаToolStripMenuItem")
        '
        'ChangeCommentsMenu
        '
        Me.ChangeCommentsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Комментарий1ToolStripMenuItem, Me.Комментарий2ToolStripMenuItem, Me.Комментарий3ToolStripMenuItem, Me.Комментарий4ToolStripMenuItem})
        Me.ChangeCommentsMenu.Image = Global.MellaRio.My.Resources.Resources.te
        Me.ChangeCommentsMenu.Name = "ChangeCommentsMenu"
        resources.ApplyResources(Me.ChangeCommentsMenu, "ChangeCommentsMenu")
        '
        'Комментарий1ToolStripMenuItem
        '
        Me.Комментарий1ToolStripMenuItem.Name = "Комментарий1ToolStripMenuItem"
        resources.ApplyResources(Me.Комментарий1ToolStripMenuItem, "Комментарий1ToolStripMenuItem")
        '
        'Комментарий2ToolStripMenuItem
        '
        Me.Комментарий2ToolStripMenuItem.Name = "Комментарий2ToolStripMenuItem"
        resources.ApplyResources(Me.Комментарий2ToolStripMenuItem, "Комментарий2ToolStripMenuItem")
        '
        'Комментарий3ToolStripMenuItem
        '
        Me.Комментарий3ToolStripMenuItem.Name = "Комментарий3ToolStripMenuItem"
        resources.ApplyResources(Me.Комментарий3ToolStripMenuItem, "Комментарий3ToolStripMenuItem")
        '
        'Комментарий4ToolStripMenuItem
        '
        Me.Комментарий4ToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.te
        Me.Комментарий4ToolStripMenuItem.Name = "Комментарий4ToolStripMenuItem"
        resources.ApplyResources(Me.Комментарий4ToolStripMenuItem, "Комментарий4ToolStripMenuItem")
        '
        'ChangeInformationMenu
        '
        Me.ChangeInformationMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Информация1ToolStripMenuItem, Me.Информация2ToolStripMenuItem})
        Me.ChangeInformationMenu.Image = Global.MellaRio.My.Resources.Resources.information
        Me.ChangeInformationMenu.Name = "ChangeInformationMenu"
        resources.ApplyResources(Me.ChangeInformationMenu, "ChangeInformationMenu")
        '
        'Информация1ToolStripMenuItem
        '
        resources.ApplyResources(Me.Информация1ToolStripMenuItem, "Информация1ToolStripMenuItem")
        Me.Информация1ToolStripMenuItem.Name = "Информация1ToolStripMenuItem"
        '
        'Информация2ToolStripMenuItem
        '
        resources.ApplyResources(Me.Информация2ToolStripMenuItem, "Информация2ToolStripMenuItem")
        Me.Информация2ToolStripMenuItem.Name = "Информация2ToolStripMenuItem"
        '
        'ToolStripMenuItem40
        '
        Me.ToolStripMenuItem40.Name = "ToolStripMenuItem40"
        resources.ApplyResources(Me.ToolStripMenuItem40, "ToolStripMenuItem40")
        '
        'StatusesMenuItem
        '
        Me.StatusesMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem43, Me.РедактироватьToolStripMenuItem1})
        Me.StatusesMenuItem.Image = Global.MellaRio.My.Resources.Resources.color_wheel_1494
        Me.StatusesMenuItem.Name = "StatusesMenuItem"
        resources.ApplyResources(Me.StatusesMenuItem, "StatusesMenuItem")
        '
        'ToolStripMenuItem43
        '
        Me.ToolStripMenuItem43.Name = "ToolStripMenuItem43"
        resources.ApplyResources(Me.ToolStripMenuItem43, "ToolStripMenuItem43")
        '
        'РедактироватьToolStripMenuItem1
        '
        Me.РедактироватьToolStripMenuItem1.Image = Global.MellaRio.My.Resources.Resources.color_wheel_1494
        Me.РедактироватьToolStripMenuItem1.Name = "РедактироватьToolStripMenuItem1"
        resources.ApplyResources(Me.РедактироватьToolStripMenuItem1, "РедактироватьToolStripMenuItem1")
        '
        'ВыполнитьСкриптДляАбонентовToolStripMenuItem
        '
        Me.ВыполнитьСкриптДляАбонентовToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.script_code_red_4495
        Me.ВыполнитьСкриптДляАбонентовToolStripMenuItem.Name = "ВыполнитьСкриптДляАбонентовToolStripMenuItem"
        resources.ApplyResources(Me.ВыполнитьСкриптДляАбонентовToolStripMenuItem, "ВыполнитьСкриптДляАбонентовToolStripMenuItem")
        '
        'ResetMenu
        '
        Me.ResetMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem66, Me.ToolStripMenuItem20, Me.ToolStripMenuItem19, Me.ToolStripMenuItem24, Me.ВозвратитьСБлокирующегоТарифаToolStripMenuItem, Me.ToolStripMenuItem38, Me.ИзменитьПредыдущийТарифToolStripMenuItem, Me.ToolStripMenuItem22, Me.ToolStripMenuItem16, Me.ToolStripMenuItem17, Me.ИнтерфейсБалансировкиToolStripMenuItem, Me.ToolStripMenuItem27, Me.ToolStripMenuItem18, Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem, Me.ToolStripMenuItem74, Me.ToolStripMenuItem59, Me.ИзменитьДатуПоследнейАктивностиToolStripMenuItem, Me.ToolStripMenuItem79, Me.ИзменитьДатуСозданияКлиентаToolStripMenuItem, Me.ToolStripMenuItem60, Me.ResetPrePayment, Me.ToolStripMenuItem12, Me.ToolStripMenuItem86, Me.ToolStripMenuItem85, Me.ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem, Me.ДругоеToolStripMenuItem})
        Me.ResetMenu.Image = Global.MellaRio.My.Resources.Resources.clear_left
        Me.ResetMenu.Name = "ResetMenu"
        resources.ApplyResources(Me.ResetMenu, "ResetMenu")
        '
        'ToolStripMenuItem66
        '
        Me.ToolStripMenuItem66.Image = Global.MellaRio.My.Resources.Resources.time_add_1607
        Me.ToolStripMenuItem66.Name = "ToolStripMenuItem66"
        resources.ApplyResources(Me.ToolStripMenuItem66, "ToolStripMenuItem66")
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Image = Global.MellaRio.My.Resources.Resources.spdbut64
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        resources.ApplyResources(Me.ToolStripMenuItem20, "ToolStripMenuItem20")
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem75, Me.ToolStripMenuItem76})
        Me.ToolStripMenuItem19.Image = Global.MellaRio.My.Resources.Resources.promisepaybut64
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        resources.ApplyResources(Me.ToolStripMenuItem19, "ToolStripMenuItem19")
        '
        'ToolStripMenuItem75
        '
        Me.ToolStripMenuItem75.Image = Global.MellaRio.My.Resources.Resources.promisepaybut64
        Me.ToolStripMenuItem75.Name = "ToolStripMenuItem75"
        resources.ApplyResources(Me.ToolStripMenuItem75, "ToolStripMenuItem75")
        '
        'ToolStripMenuItem76
        '
        resources.ApplyResources(Me.ToolStripMenuItem76, "ToolStripMenuItem76")
        Me.ToolStripMenuItem76.Name = "ToolStripMenuItem76"
        '
        'ToolStripMenuItem24
        '
        Me.ToolStripMenuItem24.Image = Global.MellaRio.My.Resources.Resources.kalarm_disabled_7508
        Me.ToolStripMenuItem24.Name = "ToolStripMenuItem24"
        resources.ApplyResources(Me.ToolStripMenuItem24, "ToolStripMenuItem24")
        '
        'ВозвратитьСБлокирующегоТарифаToolStripMenuItem
        '
        Me.ВозвратитьСБлокирующегоТарифаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.thumb_up_5921
        Me.ВозвратитьСБлокирующегоТарифаToolStripMenuItem.Name = "ВозвратитьСБлокирующегоТарифаToolStripMenuItem"
        resources.ApplyResources(Me.ВозвратитьСБлокирующегоТарифаToolStripMenuItem, "ВозвратитьСБлокирующегоТарифаToolStripMenuItem")
        '
        'ToolStripMenuItem38
        '
        Me.ToolStripMenuItem38.Image = Global.MellaRio.My.Resources.Resources.archiver_back
        Me.ToolStripMenuItem38.Name = "ToolStripMenuItem38"
        resources.ApplyResources(Me.ToolStripMenuItem38, "ToolStripMenuItem38")
        '
        'ИзменитьПредыдущийТарифToolStripMenuItem
        '
        Me.ИзменитьПредыдущийТарифToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ManyPeoples
        Me.ИзменитьПредыдущийТарифToolStripMenuItem.Name = "ИзменитьПредыдущийТарифToolStripMenuItem"
        resources.ApplyResources(Me.ИзменитьПредыдущийТарифToolStripMenuItem, "ИзменитьПредыдущийТарифToolStripMenuItem")
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        resources.ApplyResources(Me.ToolStripMenuItem22, "ToolStripMenuItem22")
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаДеньToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ВесьToolStripMenuItem2, Me.ToolStripMenuItem31, Me.УстановитьЗначенияToolStripMenuItem, Me.УстановитьБонусныйТрафикToolStripMenuItem, Me.ToolStripMenuItem37, Me.ДополнительнынПоляToolStripMenuItem})
        Me.ToolStripMenuItem16.Image = Global.MellaRio.My.Resources.Resources.diagram_8395
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        resources.ApplyResources(Me.ToolStripMenuItem16, "ToolStripMenuItem16")
        '
        'ЗаДеньToolStripMenuItem
        '
        Me.ЗаДеньToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.diagram_8395
        Me.ЗаДеньToolStripMenuItem.Name = "ЗаДеньToolStripMenuItem"
        resources.ApplyResources(Me.ЗаДеньToolStripMenuItem, "ЗаДеньToolStripMenuItem")
        '
        'ЗаМесяцToolStripMenuItem
        '
        Me.ЗаМесяцToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.diagram_8395
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem, "ЗаМесяцToolStripMenuItem")
        '
        'ВесьToolStripMenuItem2
        '
        Me.ВесьToolStripMenuItem2.Image = Global.MellaRio.My.Resources.Resources.diagram_8395
        Me.ВесьToolStripMenuItem2.Name = "ВесьToolStripMenuItem2"
        resources.ApplyResources(Me.ВесьToolStripMenuItem2, "ВесьToolStripMenuItem2")
        '
        'ToolStripMenuItem31
        '
        Me.ToolStripMenuItem31.Name = "ToolStripMenuItem31"
        resources.ApplyResources(Me.ToolStripMenuItem31, "ToolStripMenuItem31")
        '
        'УстановитьЗначенияToolStripMenuItem
        '
        Me.УстановитьЗначенияToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.diagram_8395
        Me.УстановитьЗначенияToolStripMenuItem.Name = "УстановитьЗначенияToolStripMenuItem"
        resources.ApplyResources(Me.УстановитьЗначенияToolStripMenuItem, "УстановитьЗначенияToolStripMenuItem")
        '
        'УстановитьБонусныйТрафикToolStripMenuItem
        '
        Me.УстановитьБонусныйТрафикToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.diagram_8395
        Me.УстановитьБонусныйТрафикToolStripMenuItem.Name = "УстановитьБонусныйТрафикToolStripMenuItem"
        resources.ApplyResources(Me.УстановитьБонусныйТрафикToolStripMenuItem, "УстановитьБонусныйТрафикToolStripMenuItem")
        '
        'ToolStripMenuItem37
        '
        Me.ToolStripMenuItem37.Name = "ToolStripMenuItem37"
        resources.ApplyResources(Me.ToolStripMenuItem37, "ToolStripMenuItem37")
        '
        'ДополнительнынПоляToolStripMenuItem
        '
        Me.ДополнительнынПоляToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.diagram_8395
        Me.ДополнительнынПоляToolStripMenuItem.Name = "ДополнительнынПоляToolStripMenuItem"
        resources.ApplyResources(Me.ДополнительнынПоляToolStripMenuItem, "ДополнительнынПоляToolStripMenuItem")
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Image = Global.MellaRio.My.Resources.Resources.id
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        resources.ApplyResources(Me.ToolStripMenuItem17, "ToolStripMenuItem17")
        '
        'ИнтерфейсБалансировкиToolStripMenuItem
        '
        Me.ИнтерфейсБалансировкиToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.r1423752943_balance_unbalance
        Me.ИнтерфейсБалансировкиToolStripMenuItem.Name = "ИнтерфейсБалансировкиToolStripMenuItem"
        resources.ApplyResources(Me.ИнтерфейсБалансировкиToolStripMenuItem, "ИнтерфейсБалансировкиToolStripMenuItem")
        '
        'ToolStripMenuItem27
        '
        Me.ToolStripMenuItem27.Name = "ToolStripMenuItem27"
        resources.ApplyResources(Me.ToolStripMenuItem27, "ToolStripMenuItem27")
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Image = Global.MellaRio.My.Resources.Resources.clock4
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        resources.ApplyResources(Me.ToolStripMenuItem18, "ToolStripMenuItem18")
        '
        'ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem
        '
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.clock4
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Name = "ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem"
        resources.ApplyResources(Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem, "ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem")
        '
        'ToolStripMenuItem74
        '
        Me.ToolStripMenuItem74.Image = Global.MellaRio.My.Resources.Resources.clock4
        Me.ToolStripMenuItem74.Name = "ToolStripMenuItem74"
        resources.ApplyResources(Me.ToolStripMenuItem74, "ToolStripMenuItem74")
        '
        'ToolStripMenuItem59
        '
        Me.ToolStripMenuItem59.Image = Global.MellaRio.My.Resources.Resources.clock4
        Me.ToolStripMenuItem59.Name = "ToolStripMenuItem59"
        resources.ApplyResources(Me.ToolStripMenuItem59, "ToolStripMenuItem59")
        '
        'ИзменитьДатуПоследнейАктивностиToolStripMenuItem
        '
        Me.ИзменитьДатуПоследнейАктивностиToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.clock4
        Me.ИзменитьДатуПоследнейАктивностиToolStripMenuItem.Name = "ИзменитьДатуПоследнейАктивностиToolStripMenuItem"
        resources.ApplyResources(Me.ИзменитьДатуПоследнейАктивностиToolStripMenuItem, "ИзменитьДатуПоследнейАктивностиToolStripMenuItem")
        '
        'ToolStripMenuItem79
        '
        Me.ToolStripMenuItem79.Image = Global.MellaRio.My.Resources.Resources.clock4
        Me.ToolStripMenuItem79.Name = "ToolStripMenuItem79"
        resources.ApplyResources(Me.ToolStripMenuItem79, "ToolStripMenuItem79")
        '
        'ИзменитьДатуСозданияКлиентаToolStripMenuItem
        '
        Me.ИзменитьДатуСозданияКлиентаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.clock4
        Me.ИзменитьДатуСозданияКлиентаToolStripMenuItem.Name = "ИзменитьДатуСозданияКлиентаToolStripMenuItem"
        resources.ApplyResources(Me.ИзменитьДатуСозданияКлиентаToolStripMenuItem, "ИзменитьДатуСозданияКлиентаToolStripMenuItem")
        '
        'ToolStripMenuItem60
        '
        Me.ToolStripMenuItem60.Name = "ToolStripMenuItem60"
        resources.ApplyResources(Me.ToolStripMenuItem60, "ToolStripMenuItem60")
        '
        'ResetPrePayment
        '
        Me.ResetPrePayment.Image = Global.MellaRio.My.Resources.Resources.clear_left
        Me.ResetPrePayment.Name = "ResetPrePayment"
        resources.ApplyResources(Me.ResetPrePayment, "ResetPrePayment")
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        resources.ApplyResources(Me.ToolStripMenuItem12, "ToolStripMenuItem12")
        '
        'ToolStripMenuItem86
        '
        Me.ToolStripMenuItem86.Image = Global.MellaRio.My.Resources.Resources.modem1_2801
        Me.ToolStripMenuItem86.Name = "ToolStripMenuItem86"
        resources.ApplyResources(Me.ToolStripMenuItem86, "ToolStripMenuItem86")
        '
        'ToolStripMenuItem85
        '
        Me.ToolStripMenuItem85.Image = Global.MellaRio.My.Resources.Resources.modem1_2801
        Me.ToolStripMenuItem85.Name = "ToolStripMenuItem85"
        resources.ApplyResources(Me.ToolStripMenuItem85, "ToolStripMenuItem85")
        '
        'ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem
        '
        Me.ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.message_edit
        Me.ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem.Name = "ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem"
        resources.ApplyResources(Me.ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem, "ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem")
        '
        'ДругоеToolStripMenuItem
        '
        Me.ДругоеToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КонвертироватьМастераВКлиентаToolStripMenuItem, Me.СделатьКлиентаМастеромToolStripMenuItem})
        Me.ДругоеToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.personal
        Me.ДругоеToolStripMenuItem.Name = "ДругоеToolStripMenuItem"
        resources.ApplyResources(Me.ДругоеToolStripMenuItem, "ДругоеToolStripMenuItem")
        '
        'КонвертироватьМастераВКлиентаToolStripMenuItem
        '
        Me.КонвертироватьМастераВКлиентаToolStripMenuItem.Name = "КонвертироватьМастераВКлиентаToolStripMenuItem"
        resources.ApplyResources(Me.КонвертироватьМастераВКлиентаToolStripMenuItem, "КонвертироватьМастераВКлиентаToolStripMenuItem")
        '
        'СделатьКлиентаМастеромToolStripMenuItem
        '
        Me.СделатьКлиентаМастеромToolStripMenuItem.Name = "СделатьКлиентаМастеромToolStripMenuItem"
        resources.ApplyResources(Me.СделатьКлиентаМастеромToolStripMenuItem, "СделатьКлиентаМастеромToolStripMenuItem")
        '
        'Other
        '
        Me.Other.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem30, Me.ToolStripMenuItem26, Me.ToolStripMenuItem32, Me.ОбъеденитьКлиентовToolStripMenuItem, Me.РазъеденитьАккаунтыКлиентовToolStripMenuItem, Me.MoneyMove, Me.ToolStripMenuItem13, Me.ToolStripMenuItem33, Me.ToolStripMenuItem34, Me.ToolStripMenuItem67, Me.ToolStripMenuItem47, Me.ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem, Me.ToolStripMenuItem63, Me.ToolStripMenuItem71, Me.ToolStripMenuItem87, Me.ToolStripMenuItem72, Me.ToolStripMenuItem77})
        Me.Other.Image = Global.MellaRio.My.Resources.Resources.configure1
        Me.Other.Name = "Other"
        resources.ApplyResources(Me.Other, "Other")
        '
        'ToolStripMenuItem30
        '
        Me.ToolStripMenuItem30.Image = Global.MellaRio.My.Resources.Resources.server_connect_5852
        Me.ToolStripMenuItem30.Name = "ToolStripMenuItem30"
        resources.ApplyResources(Me.ToolStripMenuItem30, "ToolStripMenuItem30")
        '
        'ToolStripMenuItem26
        '
        Me.ToolStripMenuItem26.Image = Global.MellaRio.My.Resources.Resources.promisepaybut64
        Me.ToolStripMenuItem26.Name = "ToolStripMenuItem26"
        resources.ApplyResources(Me.ToolStripMenuItem26, "ToolStripMenuItem26")
        '
        'ToolStripMenuItem32
        '
        Me.ToolStripMenuItem32.Image = Global.MellaRio.My.Resources.Resources.warning_1725
        Me.ToolStripMenuItem32.Name = "ToolStripMenuItem32"
        resources.ApplyResources(Me.ToolStripMenuItem32, "ToolStripMenuItem32")
        '
        'ОбъеденитьКлиентовToolStripMenuItem
        '
        Me.ОбъеденитьКлиентовToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.Combine
        Me.ОбъеденитьКлиентовToolStripMenuItem.Name = "ОбъеденитьКлиентовToolStripMenuItem"
        resources.ApplyResources(Me.ОбъеденитьКлиентовToolStripMenuItem, "ОбъеденитьКлиентовToolStripMenuItem")
        '
        'РазъеденитьАккаунтыКлиентовToolStripMenuItem
        '
        Me.РазъеденитьАккаунтыКлиентовToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.Explode
        Me.РазъеденитьАккаунтыКлиентовToolStripMenuItem.Name = "РазъеденитьАккаунтыКлиентовToolStripMenuItem"
        resources.ApplyResources(Me.РазъеденитьАккаунтыКлиентовToolStripMenuItem, "РазъеденитьАккаунтыКлиентовToolStripMenuItem")
        '
        'MoneyMove
        '
        Me.MoneyMove.Image = Global.MellaRio.My.Resources.Resources.money__arrow_2928
        Me.MoneyMove.Name = "MoneyMove"
        resources.ApplyResources(Me.MoneyMove, "MoneyMove")
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        resources.ApplyResources(Me.ToolStripMenuItem13, "ToolStripMenuItem13")
        '
        'ToolStripMenuItem33
        '
        Me.ToolStripMenuItem33.Image = Global.MellaRio.My.Resources.Resources.password_2986
        Me.ToolStripMenuItem33.Name = "ToolStripMenuItem33"
        resources.ApplyResources(Me.ToolStripMenuItem33, "ToolStripMenuItem33")
        '
        'ToolStripMenuItem34
        '
        Me.ToolStripMenuItem34.Image = Global.MellaRio.My.Resources.Resources.network_workgroup_5391
        Me.ToolStripMenuItem34.Name = "ToolStripMenuItem34"
        resources.ApplyResources(Me.ToolStripMenuItem34, "ToolStripMenuItem34")
        '
        'ToolStripMenuItem67
        '
        Me.ToolStripMenuItem67.Image = Global.MellaRio.My.Resources.Resources.hardware_4252
        Me.ToolStripMenuItem67.Name = "ToolStripMenuItem67"
        resources.ApplyResources(Me.ToolStripMenuItem67, "ToolStripMenuItem67")
        '
        'ToolStripMenuItem47
        '
        Me.ToolStripMenuItem47.Name = "ToolStripMenuItem47"
        resources.ApplyResources(Me.ToolStripMenuItem47, "ToolStripMenuItem47")
        '
        'ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem
        '
        Me.ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.promisepaybut64
        Me.ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem.Name = "ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem"
        resources.ApplyResources(Me.ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem, "ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem")
        '
        'ToolStripMenuItem63
        '
        Me.ToolStripMenuItem63.Image = Global.MellaRio.My.Resources.Resources.cancel_9763
        Me.ToolStripMenuItem63.Name = "ToolStripMenuItem63"
        resources.ApplyResources(Me.ToolStripMenuItem63, "ToolStripMenuItem63")
        '
        'ToolStripMenuItem71
        '
        Me.ToolStripMenuItem71.Image = Global.MellaRio.My.Resources.Resources.cancel_9763_blue
        Me.ToolStripMenuItem71.Name = "ToolStripMenuItem71"
        resources.ApplyResources(Me.ToolStripMenuItem71, "ToolStripMenuItem71")
        '
        'ToolStripMenuItem87
        '
        Me.ToolStripMenuItem87.Image = Global.MellaRio.My.Resources.Resources.no_chat
        Me.ToolStripMenuItem87.Name = "ToolStripMenuItem87"
        resources.ApplyResources(Me.ToolStripMenuItem87, "ToolStripMenuItem87")
        '
        'ToolStripMenuItem72
        '
        Me.ToolStripMenuItem72.Image = Global.MellaRio.My.Resources.Resources.no_telegram
        Me.ToolStripMenuItem72.Name = "ToolStripMenuItem72"
        resources.ApplyResources(Me.ToolStripMenuItem72, "ToolStripMenuItem72")
        '
        'ToolStripMenuItem77
        '
        Me.ToolStripMenuItem77.Image = Global.MellaRio.My.Resources.Resources.no_tickets
        Me.ToolStripMenuItem77.Name = "ToolStripMenuItem77"
        resources.ApplyResources(Me.ToolStripMenuItem77, "ToolStripMenuItem77")
        '
        'TVToolStripMenuItem
        '
        Me.TVToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem53, Me.SetTriniTyID, Me.SetSweetID, Me.ToolStripMenuItem57, Me.ToolStripMenuItem56, Me.ToolStripMenuItem80, Me.ToolStripMenuItem58, Me.ToolStripMenuItem62, Me.ToolStripMenuItem68, Me.ToolStripMenuItem64, Me.ToolStripMenuItem82, Me.ToolStripMenuItem84, Me.ИзменитьИдентификаторMicroimpulsToolStripMenuItem})
        Me.TVToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.tv_16
        Me.TVToolStripMenuItem.Name = "TVToolStripMenuItem"
        resources.ApplyResources(Me.TVToolStripMenuItem, "TVToolStripMenuItem")
        '
        'ToolStripMenuItem53
        '
        resources.ApplyResources(Me.ToolStripMenuItem53, "ToolStripMenuItem53")
        Me.ToolStripMenuItem53.Name = "ToolStripMenuItem53"
        '
        'SetTriniTyID
        '
        Me.SetTriniTyID.Image = Global.MellaRio.My.Resources.Resources.trinity
        Me.SetTriniTyID.Name = "SetTriniTyID"
        resources.ApplyResources(Me.SetTriniTyID, "SetTriniTyID")
        '
        'SetSweetID
        '
        Me.SetSweetID.Image = Global.MellaRio.My.Resources.Resources.Sweet
        Me.SetSweetID.Name = "SetSweetID"
        resources.ApplyResources(Me.SetSweetID, "SetSweetID")
        '
        'ToolStripMenuItem57
        '
        Me.ToolStripMenuItem57.Image = Global.MellaRio.My.Resources.Resources.smotreshka_tv
        Me.ToolStripMenuItem57.Name = "ToolStripMenuItem57"
        resources.ApplyResources(Me.ToolStripMenuItem57, "ToolStripMenuItem57")
        '
        'ToolStripMenuItem56
        '
        Me.ToolStripMenuItem56.Image = Global.MellaRio.My.Resources.Resources.omegatv
        Me.ToolStripMenuItem56.Name = "ToolStripMenuItem56"
        resources.ApplyResources(Me.ToolStripMenuItem56, "ToolStripMenuItem56")
        '
        'ToolStripMenuItem80
        '
        resources.ApplyResources(Me.ToolStripMenuItem80, "ToolStripMenuItem80")
        Me.ToolStripMenuItem80.Name = "ToolStripMenuItem80"
        '
        'ToolStripMenuItem58
        '
        resources.ApplyResources(Me.ToolStripMenuItem58, "ToolStripMenuItem58")
        Me.ToolStripMenuItem58.Name = "ToolStripMenuItem58"
        '
        'ToolStripMenuItem62
        '
        Me.ToolStripMenuItem62.Image = Global.MellaRio.My.Resources.Resources.megogo
        Me.ToolStripMenuItem62.Name = "ToolStripMenuItem62"
        resources.ApplyResources(Me.ToolStripMenuItem62, "ToolStripMenuItem62")
        '
        'ToolStripMenuItem68
        '
        Me.ToolStripMenuItem68.Image = Global.MellaRio.My.Resources.Resources.IPTVPORTAL3
        Me.ToolStripMenuItem68.Name = "ToolStripMenuItem68"
        resources.ApplyResources(Me.ToolStripMenuItem68, "ToolStripMenuItem68")
        '
        'ToolStripMenuItem64
        '
        Me.ToolStripMenuItem64.Image = Global.MellaRio.My.Resources.Resources.wink
        Me.ToolStripMenuItem64.Name = "ToolStripMenuItem64"
        resources.ApplyResources(Me.ToolStripMenuItem64, "ToolStripMenuItem64")
        '
        'ToolStripMenuItem82
        '
        Me.ToolStripMenuItem82.Image = Global.MellaRio.My.Resources.Resources.tvime
        Me.ToolStripMenuItem82.Name = "ToolStripMenuItem82"
        resources.ApplyResources(Me.ToolStripMenuItem82, "ToolStripMenuItem82")
        '
        'ToolStripMenuItem84
        '
        Me.ToolStripMenuItem84.Image = Global.MellaRio.My.Resources.Resources.moovi
        Me.ToolStripMenuItem84.Name = "ToolStripMenuItem84"
        resources.ApplyResources(Me.ToolStripMenuItem84, "ToolStripMenuItem84")
        '
        'ИзменитьИдентификаторMicroimpulsToolStripMenuItem
        '
        Me.ИзменитьИдентификаторMicroimpulsToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.Microimpuls
        Me.ИзменитьИдентификаторMicroimpulsToolStripMenuItem.Name = "ИзменитьИдентификаторMicroimpulsToolStripMenuItem"
        resources.ApplyResources(Me.ИзменитьИдентификаторMicroimpulsToolStripMenuItem, "ИзменитьИдентификаторMicroimpulsToolStripMenuItem")
        '
        'ToolStripMenuItem70
        '
        Me.ToolStripMenuItem70.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem, Me.ДниАктивностиКлиентаToolStripMenuItem, Me.ПомесячныйОтчётОбАктивностиToolStripMenuItem, Me.ОтчётПоСреднейВыручкеToolStripMenuItem, Me.ОтправленныеОповещенияToolStripMenuItem, Me.ОтчётОПодключенияхToolStripMenuItem})
        Me.ToolStripMenuItem70.Image = Global.MellaRio.My.Resources.Resources.report_2155
        Me.ToolStripMenuItem70.Name = "ToolStripMenuItem70"
        resources.ApplyResources(Me.ToolStripMenuItem70, "ToolStripMenuItem70")
        '
        'ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem
        '
        Me.ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.report_magnify_6302
        Me.ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem.Name = "ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem"
        resources.ApplyResources(Me.ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem, "ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem")
        '
        'ДниАктивностиКлиентаToolStripMenuItem
        '
        Me.ДниАктивностиКлиентаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.calendar_8277
        Me.ДниАктивностиКлиентаToolStripMenuItem.Name = "ДниАктивностиКлиентаToolStripMenuItem"
        resources.ApplyResources(Me.ДниАктивностиКлиентаToolStripMenuItem, "ДниАктивностиКлиентаToolStripMenuItem")
        '
        'ПомесячныйОтчётОбАктивностиToolStripMenuItem
        '
        Me.ПомесячныйОтчётОбАктивностиToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.report_user_1167
        Me.ПомесячныйОтчётОбАктивностиToolStripMenuItem.Name = "ПомесячныйОтчётОбАктивностиToolStripMenuItem"
        resources.ApplyResources(Me.ПомесячныйОтчётОбАктивностиToolStripMenuItem, "ПомесячныйОтчётОбАктивностиToolStripMenuItem")
        '
        'ОтчётПоСреднейВыручкеToolStripMenuItem
        '
        Me.ОтчётПоСреднейВыручкеToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.money_3641
        Me.ОтчётПоСреднейВыручкеToolStripMenuItem.Name = "ОтчётПоСреднейВыручкеToolStripMenuItem"
        resources.ApplyResources(Me.ОтчётПоСреднейВыручкеToolStripMenuItem, "ОтчётПоСреднейВыручкеToolStripMenuItem")
        '
        'ОтправленныеОповещенияToolStripMenuItem
        '
        Me.ОтправленныеОповещенияToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.mail_forward
        Me.ОтправленныеОповещенияToolStripMenuItem.Name = "ОтправленныеОповещенияToolStripMenuItem"
        resources.ApplyResources(Me.ОтправленныеОповещенияToolStripMenuItem, "ОтправленныеОповещенияToolStripMenuItem")
        '
        'ОтчётОПодключенияхToolStripMenuItem
        '
        Me.ОтчётОПодключенияхToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.wrench_plus_7230
        Me.ОтчётОПодключенияхToolStripMenuItem.Name = "ОтчётОПодключенияхToolStripMenuItem"
        resources.ApplyResources(Me.ОтчётОПодключенияхToolStripMenuItem, "ОтчётОПодключенияхToolStripMenuItem")
        '
        'ЛогиДействийToolStripMenuItem
        '
        Me.ЛогиДействийToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.report_magnify_6302
        Me.ЛогиДействийToolStripMenuItem.Name = "ЛогиДействийToolStripMenuItem"
        resources.ApplyResources(Me.ЛогиДействийToolStripMenuItem, "ЛогиДействийToolStripMenuItem")
        '
        'ИзменитьИдентификаторВUserSideToolStripMenuItem
        '
        Me.ИзменитьИдентификаторВUserSideToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.userside_ico
        Me.ИзменитьИдентификаторВUserSideToolStripMenuItem.Name = "ИзменитьИдентификаторВUserSideToolStripMenuItem"
        resources.ApplyResources(Me.ИзменитьИдентификаторВUserSideToolStripMenuItem, "ИзменитьИдентификаторВUserSideToolStripMenuItem")
        '
        'ToolStripMenuItem36
        '
        Me.ToolStripMenuItem36.Name = "ToolStripMenuItem36"
        resources.ApplyResources(Me.ToolStripMenuItem36, "ToolStripMenuItem36")
        '
        'FastCommandMenu
        '
        Me.FastCommandMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem61, Me.НастроитьБыстрыеКомандыToolStripMenuItem})
        Me.FastCommandMenu.Image = Global.MellaRio.My.Resources.Resources.emblem_link
        Me.FastCommandMenu.Name = "FastCommandMenu"
        resources.ApplyResources(Me.FastCommandMenu, "FastCommandMenu")
        Me.FastCommandMenu.Tag = "FastCommandMenu2"
        '
        'ToolStripMenuItem61
        '
        Me.ToolStripMenuItem61.Name = "ToolStripMenuItem61"
        resources.ApplyResources(Me.ToolStripMenuItem61, "ToolStripMenuItem61")
        '
        'НастроитьБыстрыеКомандыToolStripMenuItem
        '
        Me.НастроитьБыстрыеКомандыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.configure1
        Me.НастроитьБыстрыеКомандыToolStripMenuItem.Name = "НастроитьБыстрыеКомандыToolStripMenuItem"
        resources.ApplyResources(Me.НастроитьБыстрыеКомандыToolStripMenuItem, "НастроитьБыстрыеКомандыToolStripMenuItem")
        '
        'GroupsCashAcc
        '
        Me.GroupsCashAcc.Image = Global.MellaRio.My.Resources.Resources.bank_7280
        Me.GroupsCashAcc.Name = "GroupsCashAcc"
        resources.ApplyResources(Me.GroupsCashAcc, "GroupsCashAcc")
        '
        'КартыОплатыToolStripMenuItem
        '
        Me.КартыОплатыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.card
        Me.КартыОплатыToolStripMenuItem.Name = "КартыОплатыToolStripMenuItem"
        resources.ApplyResources(Me.КартыОплатыToolStripMenuItem, "КартыОплатыToolStripMenuItem")
        '
        'ToolStripMenuItem35
        '
        Me.ToolStripMenuItem35.Image = Global.MellaRio.My.Resources.Resources.line_chart_4677
        Me.ToolStripMenuItem35.Name = "ToolStripMenuItem35"
        resources.ApplyResources(Me.ToolStripMenuItem35, "ToolStripMenuItem35")
        '
        'ClientsOnMap
        '
        Me.ClientsOnMap.Image = Global.MellaRio.My.Resources.Resources.house_9552
        Me.ClientsOnMap.Name = "ClientsOnMap"
        resources.ApplyResources(Me.ClientsOnMap, "ClientsOnMap")
        '
        'NewsMenu
        '
        Me.NewsMenu.Image = Global.MellaRio.My.Resources.Resources.megaphone_9308
        Me.NewsMenu.Name = "NewsMenu"
        resources.ApplyResources(Me.NewsMenu, "NewsMenu")
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        '
        'PrintTemplateMenu
        '
        Me.PrintTemplateMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem11, Me.НастройкиToolStripMenuItem1, Me.ToolStripMenuItem89, Me.НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem})
        Me.PrintTemplateMenu.Image = Global.MellaRio.My.Resources.Resources.printer_4179
        Me.PrintTemplateMenu.Name = "PrintTemplateMenu"
        resources.ApplyResources(Me.PrintTemplateMenu, "PrintTemplateMenu")
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        '
        'НастройкиToolStripMenuItem1
        '
        resources.ApplyResources(Me.НастройкиToolStripMenuItem1, "НастройкиToolStripMenuItem1")
        Me.НастройкиToolStripMenuItem1.Image = Global.MellaRio.My.Resources.Resources.configure1
        Me.НастройкиToolStripMenuItem1.Name = "НастройкиToolStripMenuItem1"
        '
        'ToolStripMenuItem89
        '
        Me.ToolStripMenuItem89.Name = "ToolStripMenuItem89"
        resources.ApplyResources(Me.ToolStripMenuItem89, "ToolStripMenuItem89")
        '
        'НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem
        '
        Me.НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        resources.ApplyResources(Me.НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem, "НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem")
        Me.НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem.Name = "НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem"
        '
        'SendedMesagesMenu
        '
        Me.SendedMesagesMenu.Image = Global.MellaRio.My.Resources.Resources.magnify_2891
        Me.SendedMesagesMenu.Name = "SendedMesagesMenu"
        resources.ApplyResources(Me.SendedMesagesMenu, "SendedMesagesMenu")
        '
        'SpeedGraph
        '
        Me.SpeedGraph.Image = Global.MellaRio.My.Resources.Resources.r083
        Me.SpeedGraph.Name = "SpeedGraph"
        resources.ApplyResources(Me.SpeedGraph, "SpeedGraph")
        '
        'TicketsMenu
        '
        Me.TicketsMenu.Image = Global.MellaRio.My.Resources.Resources.r1423319895_ticket
        Me.TicketsMenu.Name = "TicketsMenu"
        resources.ApplyResources(Me.TicketsMenu, "TicketsMenu")
        '
        'StockMenu
        '
        Me.StockMenu.Image = Global.MellaRio.My.Resources.Resources.box_1659
        Me.StockMenu.Name = "StockMenu"
        resources.ApplyResources(Me.StockMenu, "StockMenu")
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        '
        'NetActivity
        '
        Me.NetActivity.Image = Global.MellaRio.My.Resources.Resources.network_local
        Me.NetActivity.Name = "NetActivity"
        resources.ApplyResources(Me.NetActivity, "NetActivity")
        '
        'BigImageList
        '
        Me.BigImageList.ImageStream = CType(resources.GetObject("BigImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.BigImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.BigImageList.Images.SetKeyName(0, "BigUser.png")
        Me.BigImageList.Images.SetKeyName(1, "BigUserBW.png")
        Me.BigImageList.Images.SetKeyName(2, "BigUserStoped.png")
        Me.BigImageList.Images.SetKeyName(3, "BigUserAgent.png")
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, "OnlineUserNOip.png")
        Me.SmallImageList.Images.SetKeyName(1, "OfflineUserNOip.png")
        Me.SmallImageList.Images.SetKeyName(2, "StopedUserNOip.png")
        Me.SmallImageList.Images.SetKeyName(3, "AgentOnlineUserNOip.png")
        Me.SmallImageList.Images.SetKeyName(4, "OnlineUserClosedThree.png")
        Me.SmallImageList.Images.SetKeyName(5, "OfflineUserClosedThree.png")
        Me.SmallImageList.Images.SetKeyName(6, "StopedUserClosedThree.png")
        Me.SmallImageList.Images.SetKeyName(7, "AgentUserClosedThree.png")
        Me.SmallImageList.Images.SetKeyName(8, "OnlineUserOpenedThree.png")
        Me.SmallImageList.Images.SetKeyName(9, "OfflineUsersOpenedThree.png")
        Me.SmallImageList.Images.SetKeyName(10, "StopedUserOpenedThree.png")
        Me.SmallImageList.Images.SetKeyName(11, "AgentUserOpenedThree.png")
        Me.SmallImageList.Images.SetKeyName(12, "Dot.png")
        '
        'RefTimer
        '
        Me.RefTimer.Enabled = True
        Me.RefTimer.Interval = 35
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.MainMenu
        resources.ApplyResources(Me.NotifyIcon1, "NotifyIcon1")
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПоказатьToolStripMenuItem, Me.LockMenu, Me.ToolStripMenuItem1, Me.НастройкиToolStripMenuItem, Me.КассирыToolStripMenuItem, Me.ДополнительноToolStripMenuItem2, Me.ИнформерToolStripMenuItem, Me.ToolStripMenuItem4, Me.ВыходToolStripMenuItem})
        Me.MainMenu.Name = "MainMenu"
        resources.ApplyResources(Me.MainMenu, "MainMenu")
        '
        'ПоказатьToolStripMenuItem
        '
        resources.ApplyResources(Me.ПоказатьToolStripMenuItem, "ПоказатьToolStripMenuItem")
        Me.ПоказатьToolStripMenuItem.Name = "ПоказатьToolStripMenuItem"
        '
        'LockMenu
        '
        resources.ApplyResources(Me.LockMenu, "LockMenu")
        Me.LockMenu.Name = "LockMenu"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'НастройкиToolStripMenuItem
        '
        resources.ApplyResources(Me.НастройкиToolStripMenuItem, "НастройкиToolStripMenuItem")
        Me.НастройкиToolStripMenuItem.Name = "НастройкиToolStripMenuItem"
        '
        'КассирыToolStripMenuItem
        '
        Me.КассирыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.people_6109_small
        Me.КассирыToolStripMenuItem.Name = "КассирыToolStripMenuItem"
        resources.ApplyResources(Me.КассирыToolStripMenuItem, "КассирыToolStripMenuItem")
        '
        'ДополнительноToolStripMenuItem2
        '
        Me.ДополнительноToolStripMenuItem2.Image = Global.MellaRio.My.Resources.Resources.configure1
        Me.ДополнительноToolStripMenuItem2.Name = "ДополнительноToolStripMenuItem2"
        resources.ApplyResources(Me.ДополнительноToolStripMenuItem2, "ДополнительноToolStripMenuItem2")
        '
        'ИнформерToolStripMenuItem
        '
        resources.ApplyResources(Me.ИнформерToolStripMenuItem, "ИнформерToolStripMenuItem")
        Me.ИнформерToolStripMenuItem.Name = "ИнформерToolStripMenuItem"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'ВыходToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыходToolStripMenuItem, "ВыходToolStripMenuItem")
        Me.ВыходToolStripMenuItem.Name = "ВыходToolStripMenuItem"
        '
        'TopInformer
        '
        Me.TopInformer.ContextMenuStrip = Me.ToolsContext
        Me.TopInformer.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TopInformer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton2_777, Me.Logic_777, Me.ToolStripSeparator1_777, Me.Filter_777, Me.ToolStripDropDownButton1_777, Me.ToolStripSplitButton1_777, Me.Ref2_777, Me.Ref_777, Me.ToolStripSeparator7_777, Me.ToolStripSeparator3_777, Me.StartBTN, Me.ToolStripButton1_777, Me.StopBTN, Me.MoneyBTN, Me.DisconnectBTN, Me.PaymentsMenuTop, Me.PlanedPaymentsTop, Me.NetActivityTop, Me.SpeedGraphTop, Me.CardsTop, Me.TicketsMenuTop, Me.ToolStripSeparator10, Me.ToolStripSeparator8, Me.SendMailMenuTop, Me.SendSMSmenuTop, Me.ToolStripSeparator9, Me.NewsTop, Me.SpeedGraph2Top, Me.CopyClinetInfoTop, Me.ClientsOnMapTop, Me.ActivateProgramBTN_777, Me.LostPayments_777, Me.ChatAImenuTop})
        resources.ApplyResources(Me.TopInformer, "TopInformer")
        Me.TopInformer.Name = "TopInformer"
        Me.TopInformer.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        '
        'ToolsContext
        '
        Me.ToolsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.НастроитьToolStripMenuItem})
        Me.ToolsContext.Name = "ToolsContext"
        resources.ApplyResources(Me.ToolsContext, "ToolsContext")
        '
        'НастроитьToolStripMenuItem
        '
        Me.НастроитьToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.configure_5049
        Me.НастроитьToolStripMenuItem.Name = "НастроитьToolStripMenuItem"
        resources.ApplyResources(Me.НастроитьToolStripMenuItem, "НастроитьToolStripMenuItem")
        '
        'ToolStripDropDownButton2_777
        '
        resources.ApplyResources(Me.ToolStripDropDownButton2_777, "ToolStripDropDownButton2_777")
        Me.ToolStripDropDownButton2_777.Image = Global.MellaRio.My.Resources.Resources.Filter_disabled
        Me.ToolStripDropDownButton2_777.Name = "ToolStripDropDownButton2_777"
        '
        'Logic_777
        '
        Me.Logic_777.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Logic_777.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NotEq, Me.ToolStripMenuItem55, Me.CondOr, Me.CondAnd})
        resources.ApplyResources(Me.Logic_777, "Logic_777")
        Me.Logic_777.Name = "Logic_777"
        '
        'NotEq
        '
        Me.NotEq.BackColor = System.Drawing.SystemColors.Control
        Me.NotEq.Image = Global.MellaRio.My.Resources.Resources.notequal
        Me.NotEq.Name = "NotEq"
        resources.ApplyResources(Me.NotEq, "NotEq")
        '
        'ToolStripMenuItem55
        '
        Me.ToolStripMenuItem55.Name = "ToolStripMenuItem55"
        resources.ApplyResources(Me.ToolStripMenuItem55, "ToolStripMenuItem55")
        '
        'CondOr
        '
        Me.CondOr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CondOr.Checked = True
        Me.CondOr.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.CondOr, "CondOr")
        Me.CondOr.Name = "CondOr"
        '
        'CondAnd
        '
        Me.CondAnd.Image = Global.MellaRio.My.Resources.Resources.combination
        resources.ApplyResources(Me.CondAnd, "CondAnd")
        Me.CondAnd.Name = "CondAnd"
        '
        'ToolStripSeparator1_777
        '
        Me.ToolStripSeparator1_777.Name = "ToolStripSeparator1_777"
        resources.ApplyResources(Me.ToolStripSeparator1_777, "ToolStripSeparator1_777")
        '
        'Filter_777
        '
        Me.Filter_777.AcceptsReturn = True
        resources.ApplyResources(Me.Filter_777, "Filter_777")
        Me.Filter_777.CausesValidation = False
        Me.Filter_777.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Filter_777.HideSelection = False
        Me.Filter_777.Name = "Filter_777"
        '
        'ToolStripDropDownButton1_777
        '
        Me.ToolStripDropDownButton1_777.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripDropDownButton1_777.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1_777.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СкрыватьОстановленныхToolStripMenuItem, Me.СкрыватьНеавторизToolStripMenuItem, Me.СкрыватьнеактивныхToolStripMenuItem, Me.СкрыватьЗарезервированныхКлиентовToolStripMenuItem, Me.СкрыватьАрхивныхКлиентовToolStripMenuItem, Me.ToolStripMenuItem5, Me.ToolStripMenuItem9, Me.ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem, Me.Inform, Me.ВидСпискаToolStripMenuItem})
        resources.ApplyResources(Me.ToolStripDropDownButton1_777, "ToolStripDropDownButton1_777")
        Me.ToolStripDropDownButton1_777.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.ToolStripDropDownButton1_777.Name = "ToolStripDropDownButton1_777"
        '
        'СкрыватьОстановленныхToolStripMenuItem
        '
        Me.СкрыватьОстановленныхToolStripMenuItem.Name = "СкрыватьОстановленныхToolStripMenuItem"
        resources.ApplyResources(Me.СкрыватьОстановленныхToolStripMenuItem, "СкрыватьОстановленныхToolStripMenuItem")
        '
        'СкрыватьНеавторизToolStripMenuItem
        '
        Me.СкрыватьНеавторизToolStripMenuItem.Name = "СкрыватьНеавторизToolStripMenuItem"
        resources.ApplyResources(Me.СкрыватьНеавторизToolStripMenuItem, "СкрыватьНеавторизToolStripMenuItem")
        '
        'СкрыватьнеактивныхToolStripMenuItem
        '
        Me.СкрыватьнеактивныхToolStripMenuItem.Name = "СкрыватьнеактивныхToolStripMenuItem"
        resources.ApplyResources(Me.СкрыватьнеактивныхToolStripMenuItem, "СкрыватьнеактивныхToolStripMenuItem")
        '
        'СкрыватьЗарезервированныхКлиентовToolStripMenuItem
        '
        Me.СкрыватьЗарезервированныхКлиентовToolStripMenuItem.Name = "СкрыватьЗарезервированныхКлиентовToolStripMenuItem"
        resources.ApplyResources(Me.СкрыватьЗарезервированныхКлиентовToolStripMenuItem, "СкрыватьЗарезервированныхКлиентовToolStripMenuItem")
        '
        'СкрыватьАрхивныхКлиентовToolStripMenuItem
        '
        Me.СкрыватьАрхивныхКлиентовToolStripMenuItem.Name = "СкрыватьАрхивныхКлиентовToolStripMenuItem"
        resources.ApplyResources(Me.СкрыватьАрхивныхКлиентовToolStripMenuItem, "СкрыватьАрхивныхКлиентовToolStripMenuItem")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        '
        'ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem
        '
        Me.ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem.Name = "ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem"
        resources.ApplyResources(Me.ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem, "ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem")
        '
        'Inform
        '
        Me.Inform.Name = "Inform"
        resources.ApplyResources(Me.Inform, "Inform")
        '
        'ВидСпискаToolStripMenuItem
        '
        Me.ВидСпискаToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПодробныйToolStripMenuItem, Me.КраткийToolStripMenuItem, Me.КраткийМелкийToolStripMenuItem, Me.КраткийМелкий2ToolStripMenuItem})
        resources.ApplyResources(Me.ВидСпискаToolStripMenuItem, "ВидСпискаToolStripMenuItem")
        Me.ВидСпискаToolStripMenuItem.Name = "ВидСпискаToolStripMenuItem"
        '
        'ПодробныйToolStripMenuItem
        '
        Me.ПодробныйToolStripMenuItem.Name = "ПодробныйToolStripMenuItem"
        resources.ApplyResources(Me.ПодробныйToolStripMenuItem, "ПодробныйToolStripMenuItem")
        '
        'КраткийToolStripMenuItem
        '
        Me.КраткийToolStripMenuItem.Name = "КраткийToolStripMenuItem"
        resources.ApplyResources(Me.КраткийToolStripMenuItem, "КраткийToolStripMenuItem")
        '
        'КраткийМелкийToolStripMenuItem
        '
        Me.КраткийМелкийToolStripMenuItem.Name = "КраткийМелкийToolStripMenuItem"
        resources.ApplyResources(Me.КраткийМелкийToolStripMenuItem, "КраткийМелкийToolStripMenuItem")
        '
        'КраткийМелкий2ToolStripMenuItem
        '
        Me.КраткийМелкий2ToolStripMenuItem.Name = "КраткийМелкий2ToolStripMenuItem"
        resources.ApplyResources(Me.КраткийМелкий2ToolStripMenuItem, "КраткийМелкий2ToolStripMenuItem")
        '
        'ToolStripSplitButton1_777
        '
        Me.ToolStripSplitButton1_777.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSplitButton1_777.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSplitButton1_777.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ГруппыToolStripMenuItem1, Me.ГруппыToolStripMenuItem, Me.EckeubToolStripMenuItem, Me.IPДиапазоныToolStripMenuItem, Me.SMSкартыToolStripMenuItem, Me.СкриптыToolStripMenuItem, Me.ToolStripMenuItem2, Me.LjgjkybntkmyjToolStripMenuItem, Me.ФункцииToolStripMenuItem})
        Me.ToolStripSplitButton1_777.Image = Global.MellaRio.My.Resources.Resources.configure1
        resources.ApplyResources(Me.ToolStripSplitButton1_777, "ToolStripSplitButton1_777")
        Me.ToolStripSplitButton1_777.Name = "ToolStripSplitButton1_777"
        '
        'ГруппыToolStripMenuItem1
        '
        Me.ГруппыToolStripMenuItem1.Image = Global.MellaRio.My.Resources.Resources.stock_group_cells_9150
        Me.ГруппыToolStripMenuItem1.Name = "ГруппыToolStripMenuItem1"
        resources.ApplyResources(Me.ГруппыToolStripMenuItem1, "ГруппыToolStripMenuItem1")
        '
        'ГруппыToolStripMenuItem
        '
        Me.ГруппыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ManyPeoples
        Me.ГруппыToolStripMenuItem.Name = "ГруппыToolStripMenuItem"
        resources.ApplyResources(Me.ГруппыToolStripMenuItem, "ГруппыToolStripMenuItem")
        '
        'EckeubToolStripMenuItem
        '
        Me.EckeubToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.services_1086
        Me.EckeubToolStripMenuItem.Name = "EckeubToolStripMenuItem"
        resources.ApplyResources(Me.EckeubToolStripMenuItem, "EckeubToolStripMenuItem")
        '
        'IPДиапазоныToolStripMenuItem
        '
        Me.IPДиапазоныToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.text_list_numbers
        Me.IPДиапазоныToolStripMenuItem.Name = "IPДиапазоныToolStripMenuItem"
        resources.ApplyResources(Me.IPДиапазоныToolStripMenuItem, "IPДиапазоныToolStripMenuItem")
        '
        'SMSкартыToolStripMenuItem
        '
        Me.SMSкартыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.message
        Me.SMSкартыToolStripMenuItem.Name = "SMSкартыToolStripMenuItem"
        resources.ApplyResources(Me.SMSкартыToolStripMenuItem, "SMSкартыToolStripMenuItem")
        '
        'СкриптыToolStripMenuItem
        '
        Me.СкриптыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.MyIco_2
        Me.СкриптыToolStripMenuItem.Name = "СкриптыToolStripMenuItem"
        resources.ApplyResources(Me.СкриптыToolStripMenuItem, "СкриптыToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'LjgjkybntkmyjToolStripMenuItem
        '
        Me.LjgjkybntkmyjToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.УдалённыйКлиентыToolStripMenuItem, Me.ЛогВыданныхКлиентуIPToolStripMenuItem, Me.ToolStripMenuItem69, Me.ЛогВыходаКлиентовОнлайнToolStripMenuItem, Me.ЛогАвторизацииКлиентовИКассировToolStripMenuItem, Me.ЛогоЗамеровСкоростиToolStripMenuItem, Me.НеопознанныеПлатежиToolStripMenuItem, Me.ЛогОтправленныхСообщенийToolStripMenuItem})
        Me.LjgjkybntkmyjToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.faq_
        resources.ApplyResources(Me.LjgjkybntkmyjToolStripMenuItem, "LjgjkybntkmyjToolStripMenuItem")
        Me.LjgjkybntkmyjToolStripMenuItem.Name = "LjgjkybntkmyjToolStripMenuItem"
        '
        'УдалённыйКлиентыToolStripMenuItem
        '
        Me.УдалённыйКлиентыToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.RemovedClient2
        Me.УдалённыйКлиентыToolStripMenuItem.Name = "УдалённыйКлиентыToolStripMenuItem"
        resources.ApplyResources(Me.УдалённыйКлиентыToolStripMenuItem, "УдалённыйКлиентыToolStripMenuItem")
        '
        'ЛогВыданныхКлиентуIPToolStripMenuItem
        '
        Me.ЛогВыданныхКлиентуIPToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.icon_ipinfo
        Me.ЛогВыданныхКлиентуIPToolStripMenuItem.Name = "ЛогВыданныхКлиентуIPToolStripMenuItem"
        resources.ApplyResources(Me.ЛогВыданныхКлиентуIPToolStripMenuItem, "ЛогВыданныхКлиентуIPToolStripMenuItem")
        '
        'ToolStripMenuItem69
        '
        Me.ToolStripMenuItem69.Image = Global.MellaRio.My.Resources.Resources.stock_navigator_insert_as_link_3582
        Me.ToolStripMenuItem69.Name = "ToolStripMenuItem69"
        resources.ApplyResources(Me.ToolStripMenuItem69, "ToolStripMenuItem69")
        '
        'ЛогВыходаКлиентовОнлайнToolStripMenuItem
        '
        Me.ЛогВыходаКлиентовОнлайнToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.network_wired_6046
        Me.ЛогВыходаКлиентовОнлайнToolStripMenuItem.Name = "ЛогВыходаКлиентовОнлайнToolStripMenuItem"
        resources.ApplyResources(Me.ЛогВыходаКлиентовОнлайнToolStripMenuItem, "ЛогВыходаКлиентовОнлайнToolStripMenuItem")
        '
        'ЛогАвторизацииКлиентовИКассировToolStripMenuItem
        '
        Me.ЛогАвторизацииКлиентовИКассировToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.password_2986
        Me.ЛогАвторизацииКлиентовИКассировToolStripMenuItem.Name = "ЛогАвторизацииКлиентовИКассировToolStripMenuItem"
        resources.ApplyResources(Me.ЛогАвторизацииКлиентовИКассировToolStripMenuItem, "ЛогАвторизацииКлиентовИКассировToolStripMenuItem")
        '
        'ЛогоЗамеровСкоростиToolStripMenuItem
        '
        Me.ЛогоЗамеровСкоростиToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.spd3
        Me.ЛогоЗамеровСкоростиToolStripMenuItem.Name = "ЛогоЗамеровСкоростиToolStripMenuItem"
        resources.ApplyResources(Me.ЛогоЗамеровСкоростиToolStripMenuItem, "ЛогоЗамеровСкоростиToolStripMenuItem")
        '
        'НеопознанныеПлатежиToolStripMenuItem
        '
        Me.НеопознанныеПлатежиToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.system_help_2101
        Me.НеопознанныеПлатежиToolStripMenuItem.Name = "НеопознанныеПлатежиToolStripMenuItem"
        resources.ApplyResources(Me.НеопознанныеПлатежиToolStripMenuItem, "НеопознанныеПлатежиToolStripMenuItem")
        '
        'ЛогОтправленныхСообщенийToolStripMenuItem
        '
        Me.ЛогОтправленныхСообщенийToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.mail_forward
        Me.ЛогОтправленныхСообщенийToolStripMenuItem.Name = "ЛогОтправленныхСообщенийToolStripMenuItem"
        resources.ApplyResources(Me.ЛогОтправленныхСообщенийToolStripMenuItem, "ЛогОтправленныхСообщенийToolStripMenuItem")
        '
        'ФункцииToolStripMenuItem
        '
        Me.ФункцииToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СервисныеToolStripMenuItem, Me.ИмпортЭкспортToolStripMenuItem})
        Me.ФункцииToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.wrench
        Me.ФункцииToolStripMenuItem.Name = "ФункцииToolStripMenuItem"
        resources.ApplyResources(Me.ФункцииToolStripMenuItem, "ФункцииToolStripMenuItem")
        '
        'СервисныеToolStripMenuItem
        '
        Me.СервисныеToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПеречитатьMikrotikToolStripMenuItem, Me.ДиагностикаToolStripMenuItem, Me.ToolStripMenuItem41, Me.ПерезагрузитьMikroTikToolStripMenuItem, Me.ToolStripMenuItem88, Me.ToolStripMenuItem29, Me.ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem, Me.ToolStripMenuItem78, Me.СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem})
        Me.СервисныеToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.configure_toolbars_9722
        Me.СервисныеToolStripMenuItem.Name = "СервисныеToolStripMenuItem"
        resources.ApplyResources(Me.СервисныеToolStripMenuItem, "СервисныеToolStripMenuItem")
        '
        'ПеречитатьMikrotikToolStripMenuItem
        '
        Me.ПеречитатьMikrotikToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.refresh_16
        Me.ПеречитатьMikrotikToolStripMenuItem.Name = "ПеречитатьMikrotikToolStripMenuItem"
        resources.ApplyResources(Me.ПеречитатьMikrotikToolStripMenuItem, "ПеречитатьMikrotikToolStripMenuItem")
        '
        'ДиагностикаToolStripMenuItem
        '
        Me.ДиагностикаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.wrench
        Me.ДиагностикаToolStripMenuItem.Name = "ДиагностикаToolStripMenuItem"
        resources.ApplyResources(Me.ДиагностикаToolStripMenuItem, "ДиагностикаToolStripMenuItem")
        '
        'ToolStripMenuItem41
        '
        Me.ToolStripMenuItem41.Name = "ToolStripMenuItem41"
        resources.ApplyResources(Me.ToolStripMenuItem41, "ToolStripMenuItem41")
        '
        'ПерезагрузитьMikroTikToolStripMenuItem
        '
        resources.ApplyResources(Me.ПерезагрузитьMikroTikToolStripMenuItem, "ПерезагрузитьMikroTikToolStripMenuItem")
        Me.ПерезагрузитьMikroTikToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.gnome_session_reboot_1372
        Me.ПерезагрузитьMikroTikToolStripMenuItem.Name = "ПерезагрузитьMikroTikToolStripMenuItem"
        '
        'ToolStripMenuItem88
        '
        resources.ApplyResources(Me.ToolStripMenuItem88, "ToolStripMenuItem88")
        Me.ToolStripMenuItem88.Image = Global.MellaRio.My.Resources.Resources.gnome_session_reboot_1372
        Me.ToolStripMenuItem88.Name = "ToolStripMenuItem88"
        '
        'ToolStripMenuItem29
        '
        Me.ToolStripMenuItem29.Name = "ToolStripMenuItem29"
        resources.ApplyResources(Me.ToolStripMenuItem29, "ToolStripMenuItem29")
        '
        'ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem
        '
        Me.ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.db_update_5058
        Me.ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem.Name = "ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem"
        resources.ApplyResources(Me.ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem, "ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem")
        '
        'ToolStripMenuItem78
        '
        Me.ToolStripMenuItem78.Name = "ToolStripMenuItem78"
        resources.ApplyResources(Me.ToolStripMenuItem78, "ToolStripMenuItem78")
        '
        'СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem
        '
        resources.ApplyResources(Me.СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem, "СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem")
        Me.СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem.Name = "СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem"
        '
        'ИмпортЭкспортToolStripMenuItem
        '
        Me.ИмпортЭкспортToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ИмпортироватьОльзователейToolStripMenuItem, Me.ToolStripSeparator12, Me.ВыгрузкаВТекстовыйФайлToolStripMenuItem, Me.ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem, Me.ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem, Me.ToolStripMenuItem83, Me.ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem, Me.ToolStripMenuItem3, Me.ИмпортПлатежейToolStripMenuItem})
        Me.ИмпортЭкспортToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.in_out
        Me.ИмпортЭкспортToolStripMenuItem.Name = "ИмпортЭкспортToolStripMenuItem"
        resources.ApplyResources(Me.ИмпортЭкспортToolStripMenuItem, "ИмпортЭкспортToolStripMenuItem")
        '
        'ИмпортироватьОльзователейToolStripMenuItem
        '
        Me.ИмпортироватьОльзователейToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.down2
        Me.ИмпортироватьОльзователейToolStripMenuItem.Name = "ИмпортироватьОльзователейToolStripMenuItem"
        resources.ApplyResources(Me.ИмпортироватьОльзователейToolStripMenuItem, "ИмпортироватьОльзователейToolStripMenuItem")
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        resources.ApplyResources(Me.ToolStripSeparator12, "ToolStripSeparator12")
        '
        'ВыгрузкаВТекстовыйФайлToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыгрузкаВТекстовыйФайлToolStripMenuItem, "ВыгрузкаВТекстовыйФайлToolStripMenuItem")
        Me.ВыгрузкаВТекстовыйФайлToolStripMenuItem.Name = "ВыгрузкаВТекстовыйФайлToolStripMenuItem"
        '
        'ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem
        '
        Me.ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.txt_ext2
        Me.ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem.Name = "ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem"
        resources.ApplyResources(Me.ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem, "ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem")
        '
        'ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem
        '
        Me.ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.favicon
        Me.ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem.Name = "ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem"
        resources.ApplyResources(Me.ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem, "ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem")
        '
        'ToolStripMenuItem83
        '
        Me.ToolStripMenuItem83.Image = Global.MellaRio.My.Resources.Resources.favicon
        Me.ToolStripMenuItem83.Name = "ToolStripMenuItem83"
        resources.ApplyResources(Me.ToolStripMenuItem83, "ToolStripMenuItem83")
        '
        'ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem
        '
        Me.ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.favicon
        Me.ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem.Name = "ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem"
        resources.ApplyResources(Me.ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem, "ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ИмпортПлатежейToolStripMenuItem
        '
        Me.ИмпортПлатежейToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.LiqPay
        Me.ИмпортПлатежейToolStripMenuItem.Name = "ИмпортПлатежейToolStripMenuItem"
        resources.ApplyResources(Me.ИмпортПлатежейToolStripMenuItem, "ИмпортПлатежейToolStripMenuItem")
        '
        'Ref2_777
        '
        Me.Ref2_777.Name = "Ref2_777"
        resources.ApplyResources(Me.Ref2_777, "Ref2_777")
        '
        'Ref_777
        '
        Me.Ref_777.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Ref_777.Image = Global.MellaRio.My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Ref_777, "Ref_777")
        Me.Ref_777.Name = "Ref_777"
        '
        'ToolStripSeparator7_777
        '
        Me.ToolStripSeparator7_777.Name = "ToolStripSeparator7_777"
        resources.ApplyResources(Me.ToolStripSeparator7_777, "ToolStripSeparator7_777")
        '
        'ToolStripSeparator3_777
        '
        Me.ToolStripSeparator3_777.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator3_777.Name = "ToolStripSeparator3_777"
        resources.ApplyResources(Me.ToolStripSeparator3_777, "ToolStripSeparator3_777")
        '
        'StartBTN
        '
        Me.StartBTN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.StartBTN, "StartBTN")
        Me.StartBTN.Image = Global.MellaRio.My.Resources.Resources.play_ltr
        Me.StartBTN.Name = "StartBTN"
        '
        'ToolStripButton1_777
        '
        Me.ToolStripButton1_777.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton1_777.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1_777.Image = Global.MellaRio.My.Resources.Resources.kbackgammon_engine
        resources.ApplyResources(Me.ToolStripButton1_777, "ToolStripButton1_777")
        Me.ToolStripButton1_777.Name = "ToolStripButton1_777"
        '
        'StopBTN
        '
        Me.StopBTN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.StopBTN, "StopBTN")
        Me.StopBTN.Image = Global.MellaRio.My.Resources.Resources.gtk_stop
        Me.StopBTN.Name = "StopBTN"
        '
        'MoneyBTN
        '
        Me.MoneyBTN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.MoneyBTN, "MoneyBTN")
        Me.MoneyBTN.Image = Global.MellaRio.My.Resources.Resources.emblem_money
        Me.MoneyBTN.Name = "MoneyBTN"
        '
        'DisconnectBTN
        '
        Me.DisconnectBTN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.DisconnectBTN, "DisconnectBTN")
        Me.DisconnectBTN.Image = Global.MellaRio.My.Resources.Resources.stock_disconnect
        Me.DisconnectBTN.Name = "DisconnectBTN"
        '
        'PaymentsMenuTop
        '
        Me.PaymentsMenuTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PaymentsMenuTop.Image = Global.MellaRio.My.Resources.Resources.currency_dollarred
        resources.ApplyResources(Me.PaymentsMenuTop, "PaymentsMenuTop")
        Me.PaymentsMenuTop.Name = "PaymentsMenuTop"
        '
        'PlanedPaymentsTop
        '
        Me.PlanedPaymentsTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PlanedPaymentsTop.Image = Global.MellaRio.My.Resources.Resources.clock4_money2
        resources.ApplyResources(Me.PlanedPaymentsTop, "PlanedPaymentsTop")
        Me.PlanedPaymentsTop.Name = "PlanedPaymentsTop"
        '
        'NetActivityTop
        '
        Me.NetActivityTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NetActivityTop.Image = Global.MellaRio.My.Resources.Resources.network_local
        resources.ApplyResources(Me.NetActivityTop, "NetActivityTop")
        Me.NetActivityTop.Name = "NetActivityTop"
        '
        'SpeedGraphTop
        '
        Me.SpeedGraphTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SpeedGraphTop.Image = Global.MellaRio.My.Resources.Resources.r083
        resources.ApplyResources(Me.SpeedGraphTop, "SpeedGraphTop")
        Me.SpeedGraphTop.Name = "SpeedGraphTop"
        '
        'CardsTop
        '
        Me.CardsTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CardsTop.Image = Global.MellaRio.My.Resources.Resources.card
        resources.ApplyResources(Me.CardsTop, "CardsTop")
        Me.CardsTop.Name = "CardsTop"
        '
        'TicketsMenuTop
        '
        Me.TicketsMenuTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TicketsMenuTop.Image = Global.MellaRio.My.Resources.Resources.r1423319895_ticket
        resources.ApplyResources(Me.TicketsMenuTop, "TicketsMenuTop")
        Me.TicketsMenuTop.Name = "TicketsMenuTop"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        resources.ApplyResources(Me.ToolStripSeparator10, "ToolStripSeparator10")
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        '
        'SendMailMenuTop
        '
        Me.SendMailMenuTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SendMailMenuTop.Image = Global.MellaRio.My.Resources.Resources.email_8859
        resources.ApplyResources(Me.SendMailMenuTop, "SendMailMenuTop")
        Me.SendMailMenuTop.Name = "SendMailMenuTop"
        '
        'SendSMSmenuTop
        '
        Me.SendSMSmenuTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SendSMSmenuTop.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПланировщикРассылкиToolStripMenuItem, Me.ЭToolStripMenuItem, Me.ToolStripMenuItem39, Me.ЛогПополненийЧерезSMSToolStripMenuItem, Me.ЛогПополненийЧерезEmailToolStripMenuItem, Me.ToolStripMenuItem42, Me.ОтправитьЫЬЫToolStripMenuItem})
        Me.SendSMSmenuTop.Image = Global.MellaRio.My.Resources.Resources.message_edit
        resources.ApplyResources(Me.SendSMSmenuTop, "SendSMSmenuTop")
        Me.SendSMSmenuTop.Name = "SendSMSmenuTop"
        '
        'ПланировщикРассылкиToolStripMenuItem
        '
        Me.ПланировщикРассылкиToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.file_temporary_8348
        Me.ПланировщикРассылкиToolStripMenuItem.Name = "ПланировщикРассылкиToolStripMenuItem"
        resources.ApplyResources(Me.ПланировщикРассылкиToolStripMenuItem, "ПланировщикРассылкиToolStripMenuItem")
        '
        'ЭToolStripMenuItem
        '
        Me.ЭToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.mail_forward
        Me.ЭToolStripMenuItem.Name = "ЭToolStripMenuItem"
        resources.ApplyResources(Me.ЭToolStripMenuItem, "ЭToolStripMenuItem")
        '
        'ToolStripMenuItem39
        '
        Me.ToolStripMenuItem39.Name = "ToolStripMenuItem39"
        resources.ApplyResources(Me.ToolStripMenuItem39, "ToolStripMenuItem39")
        '
        'ЛогПополненийЧерезSMSToolStripMenuItem
        '
        Me.ЛогПополненийЧерезSMSToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.log_8363
        Me.ЛогПополненийЧерезSMSToolStripMenuItem.Name = "ЛогПополненийЧерезSMSToolStripMenuItem"
        resources.ApplyResources(Me.ЛогПополненийЧерезSMSToolStripMenuItem, "ЛогПополненийЧерезSMSToolStripMenuItem")
        '
        'ЛогПополненийЧерезEmailToolStripMenuItem
        '
        Me.ЛогПополненийЧерезEmailToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.log_8363
        Me.ЛогПополненийЧерезEmailToolStripMenuItem.Name = "ЛогПополненийЧерезEmailToolStripMenuItem"
        resources.ApplyResources(Me.ЛогПополненийЧерезEmailToolStripMenuItem, "ЛогПополненийЧерезEmailToolStripMenuItem")
        '
        'ToolStripMenuItem42
        '
        Me.ToolStripMenuItem42.Name = "ToolStripMenuItem42"
        resources.ApplyResources(Me.ToolStripMenuItem42, "ToolStripMenuItem42")
        '
        'ОтправитьЫЬЫToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтправитьЫЬЫToolStripMenuItem, "ОтправитьЫЬЫToolStripMenuItem")
        Me.ОтправитьЫЬЫToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.message_edit
        Me.ОтправитьЫЬЫToolStripMenuItem.Name = "ОтправитьЫЬЫToolStripMenuItem"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        resources.ApplyResources(Me.ToolStripSeparator9, "ToolStripSeparator9")
        '
        'NewsTop
        '
        Me.NewsTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NewsTop.Image = Global.MellaRio.My.Resources.Resources.megaphone_9308
        resources.ApplyResources(Me.NewsTop, "NewsTop")
        Me.NewsTop.Name = "NewsTop"
        '
        'SpeedGraph2Top
        '
        Me.SpeedGraph2Top.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SpeedGraph2Top.Image = Global.MellaRio.My.Resources.Resources.line_chart_4677
        resources.ApplyResources(Me.SpeedGraph2Top, "SpeedGraph2Top")
        Me.SpeedGraph2Top.Name = "SpeedGraph2Top"
        '
        'CopyClinetInfoTop
        '
        Me.CopyClinetInfoTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopyClinetInfoTop.Image = Global.MellaRio.My.Resources.Resources.editpaste
        resources.ApplyResources(Me.CopyClinetInfoTop, "CopyClinetInfoTop")
        Me.CopyClinetInfoTop.Name = "CopyClinetInfoTop"
        '
        'ClientsOnMapTop
        '
        Me.ClientsOnMapTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ClientsOnMapTop.Image = Global.MellaRio.My.Resources.Resources.house_9552
        resources.ApplyResources(Me.ClientsOnMapTop, "ClientsOnMapTop")
        Me.ClientsOnMapTop.Name = "ClientsOnMapTop"
        '
        'ActivateProgramBTN_777
        '
        Me.ActivateProgramBTN_777.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ActivateProgramBTN_777.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ActivateProgramBTN_777.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ID_Menu1, Me.ID_Menu0, Me.ПроверитьАктивациюОнлайнToolStripMenuItem})
        resources.ApplyResources(Me.ActivateProgramBTN_777, "ActivateProgramBTN_777")
        Me.ActivateProgramBTN_777.Name = "ActivateProgramBTN_777"
        '
        'ID_Menu1
        '
        Me.ID_Menu1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        resources.ApplyResources(Me.ID_Menu1, "ID_Menu1")
        Me.ID_Menu1.Name = "ID_Menu1"
        '
        'ID_Menu0
        '
        Me.ID_Menu0.Name = "ID_Menu0"
        resources.ApplyResources(Me.ID_Menu0, "ID_Menu0")
        '
        'ПроверитьАктивациюОнлайнToolStripMenuItem
        '
        Me.ПроверитьАктивациюОнлайнToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.refresh_16
        Me.ПроверитьАктивациюОнлайнToolStripMenuItem.Name = "ПроверитьАктивациюОнлайнToolStripMenuItem"
        resources.ApplyResources(Me.ПроверитьАктивациюОнлайнToolStripMenuItem, "ПроверитьАктивациюОнлайнToolStripMenuItem")
        '
        'LostPayments_777
        '
        Me.LostPayments_777.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.LostPayments_777.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LostPayments_777.Image = Global.MellaRio.My.Resources.Resources.wallet
        resources.ApplyResources(Me.LostPayments_777, "LostPayments_777")
        Me.LostPayments_777.Name = "LostPayments_777"
        '
        'ChatAImenuTop
        '
        Me.ChatAImenuTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChatAImenuTop.Image = Global.MellaRio.My.Resources.Resources.chat
        resources.ApplyResources(Me.ChatAImenuTop, "ChatAImenuTop")
        Me.ChatAImenuTop.Name = "ChatAImenuTop"
        '
        'ClearFilter
        '
        Me.ClearFilter.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ClearFilter, "ClearFilter")
        Me.ClearFilter.Name = "ClearFilter"
        Me.ClearFilter.TabStop = False
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'ConfigureFilter
        '
        Me.ConfigureFilter.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ConfigureFilter, "ConfigureFilter")
        Me.ConfigureFilter.Name = "ConfigureFilter"
        Me.ConfigureFilter.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ConfigureFilter, resources.GetString("ConfigureFilter.ToolTip"))
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'BottomInformer
        '
        resources.ApplyResources(Me.BottomInformer, "BottomInformer")
        Me.BottomInformer.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.BottomInformer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton5, Me.Label0, Me.InEnabledColor, Me.ToolStripLabel4, Me.InDisabledColor, Me.InStopLabel, Me.InStopedColor, Me.InCreditLabel, Me.InCreditColor, Me.InTurboLabel, Me.InTurboColor, Me.Status1, Me.S1, Me.ToolStripSeparator5, Me.Status2, Me.S2, Me.ToolStripSeparator6, Me.Status3, Me.S3, Me.ToolStripSeparator4, Me.ArchiveLabel, Me.S4, Me.ToolStripSeparator11, Me.Status0, Me.S0, Me.S00, Me.ErrorSeparator, Me.ErrorWithNetFlow, Me.ErrorWithSMS, Me.ErrorWithDB, Me.SelectetSeparator, Me.SelectedLabel, Me.SelectedSum, Me.BG_Action_Info, Me.DoubleMikroTikAlert, Me.SaveCFG_Error_Label, Me.SaveWEB_Error, Me.ConnectStatus2, Me.ActionHUB, Me.GoodHostError, Me.BadHostError, Me.storage_bad, Me.WEB_ALLERT, Me.WEB_ALLERT2})
        Me.BottomInformer.Name = "BottomInformer"
        Me.BottomInformer.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.Image = Global.MellaRio.My.Resources.Resources.stock_chart_toggle_legend_1943
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'Label0
        '
        Me.Label0.Name = "Label0"
        resources.ApplyResources(Me.Label0, "Label0")
        '
        'InEnabledColor
        '
        resources.ApplyResources(Me.InEnabledColor, "InEnabledColor")
        Me.InEnabledColor.Name = "InEnabledColor"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Margin = New System.Windows.Forms.Padding(3, 1, 0, 2)
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        resources.ApplyResources(Me.ToolStripLabel4, "ToolStripLabel4")
        '
        'InDisabledColor
        '
        resources.ApplyResources(Me.InDisabledColor, "InDisabledColor")
        Me.InDisabledColor.Name = "InDisabledColor"
        '
        'InStopLabel
        '
        Me.InStopLabel.Margin = New System.Windows.Forms.Padding(3, 1, 0, 2)
        Me.InStopLabel.Name = "InStopLabel"
        resources.ApplyResources(Me.InStopLabel, "InStopLabel")
        '
        'InStopedColor
        '
        resources.ApplyResources(Me.InStopedColor, "InStopedColor")
        Me.InStopedColor.Name = "InStopedColor"
        '
        'InCreditLabel
        '
        Me.InCreditLabel.Margin = New System.Windows.Forms.Padding(3, 1, 0, 2)
        Me.InCreditLabel.Name = "InCreditLabel"
        resources.ApplyResources(Me.InCreditLabel, "InCreditLabel")
        '
        'InCreditColor
        '
        resources.ApplyResources(Me.InCreditColor, "InCreditColor")
        Me.InCreditColor.Name = "InCreditColor"
        '
        'InTurboLabel
        '
        Me.InTurboLabel.Margin = New System.Windows.Forms.Padding(3, 1, 0, 2)
        Me.InTurboLabel.Name = "InTurboLabel"
        resources.ApplyResources(Me.InTurboLabel, "InTurboLabel")
        '
        'InTurboColor
        '
        resources.ApplyResources(Me.InTurboColor, "InTurboColor")
        Me.InTurboColor.Name = "InTurboColor"
        '
        'Status1
        '
        Me.Status1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Status1.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status1, "Status1")
        Me.Status1.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status1.Name = "Status1"
        Me.Status1.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S1
        '
        resources.ApplyResources(Me.S1, "S1")
        Me.S1.ForeColor = System.Drawing.Color.Maroon
        Me.S1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S1.Name = "S1"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'Status2
        '
        Me.Status2.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.Status2.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status2, "Status2")
        Me.Status2.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status2.Name = "Status2"
        Me.Status2.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S2
        '
        resources.ApplyResources(Me.S2, "S2")
        Me.S2.ForeColor = System.Drawing.Color.Maroon
        Me.S2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S2.Name = "S2"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'Status3
        '
        Me.Status3.BackColor = System.Drawing.Color.LightGray
        Me.Status3.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status3, "Status3")
        Me.Status3.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status3.Name = "Status3"
        Me.Status3.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S3
        '
        resources.ApplyResources(Me.S3, "S3")
        Me.S3.ForeColor = System.Drawing.Color.Maroon
        Me.S3.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S3.Name = "S3"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'ArchiveLabel
        '
        Me.ArchiveLabel.BackColor = System.Drawing.Color.SkyBlue
        Me.ArchiveLabel.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.ArchiveLabel, "ArchiveLabel")
        Me.ArchiveLabel.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.ArchiveLabel.Name = "ArchiveLabel"
        Me.ArchiveLabel.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S4
        '
        resources.ApplyResources(Me.S4, "S4")
        Me.S4.ForeColor = System.Drawing.Color.Maroon
        Me.S4.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S4.Name = "S4"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        resources.ApplyResources(Me.ToolStripSeparator11, "ToolStripSeparator11")
        '
        'Status0
        '
        Me.Status0.BackColor = System.Drawing.Color.SkyBlue
        Me.Status0.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status0, "Status0")
        Me.Status0.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status0.Name = "Status0"
        Me.Status0.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S0
        '
        resources.ApplyResources(Me.S0, "S0")
        Me.S0.ForeColor = System.Drawing.Color.Maroon
        Me.S0.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S0.Name = "S0"
        '
        'S00
        '
        resources.ApplyResources(Me.S00, "S00")
        Me.S00.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.S00.Margin = New System.Windows.Forms.Padding(-1, 2, 0, 2)
        Me.S00.Name = "S00"
        '
        'ErrorSeparator
        '
        Me.ErrorSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ErrorSeparator.Name = "ErrorSeparator"
        resources.ApplyResources(Me.ErrorSeparator, "ErrorSeparator")
        '
        'ErrorWithNetFlow
        '
        Me.ErrorWithNetFlow.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ErrorWithNetFlow.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ErrorWithNetFlow, "ErrorWithNetFlow")
        Me.ErrorWithNetFlow.Name = "ErrorWithNetFlow"
        '
        'ErrorWithSMS
        '
        Me.ErrorWithSMS.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ErrorWithSMS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ErrorWithSMS.Image = Global.MellaRio.My.Resources.Resources.email_error_9853
        resources.ApplyResources(Me.ErrorWithSMS, "ErrorWithSMS")
        Me.ErrorWithSMS.Name = "ErrorWithSMS"
        '
        'ErrorWithDB
        '
        Me.ErrorWithDB.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ErrorWithDB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ErrorWithDB.Image = Global.MellaRio.My.Resources.Resources.database_error_1798
        resources.ApplyResources(Me.ErrorWithDB, "ErrorWithDB")
        Me.ErrorWithDB.Name = "ErrorWithDB"
        '
        'SelectetSeparator
        '
        Me.SelectetSeparator.Name = "SelectetSeparator"
        resources.ApplyResources(Me.SelectetSeparator, "SelectetSeparator")
        '
        'SelectedLabel
        '
        Me.SelectedLabel.BackColor = System.Drawing.Color.SkyBlue
        Me.SelectedLabel.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.SelectedLabel, "SelectedLabel")
        Me.SelectedLabel.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.SelectedLabel.Name = "SelectedLabel"
        Me.SelectedLabel.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'SelectedSum
        '
        resources.ApplyResources(Me.SelectedSum, "SelectedSum")
        Me.SelectedSum.ForeColor = System.Drawing.Color.Maroon
        Me.SelectedSum.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.SelectedSum.Name = "SelectedSum"
        '
        'BG_Action_Info
        '
        Me.BG_Action_Info.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.BG_Action_Info.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BG_Action_Info.Image = Global.MellaRio.My.Resources.Resources.hourglass_3764
        resources.ApplyResources(Me.BG_Action_Info, "BG_Action_Info")
        Me.BG_Action_Info.Name = "BG_Action_Info"
        '
        'DoubleMikroTikAlert
        '
        Me.DoubleMikroTikAlert.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.DoubleMikroTikAlert.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DoubleMikroTikAlert.Image = Global.MellaRio.My.Resources.Resources.modem_6164_alert
        resources.ApplyResources(Me.DoubleMikroTikAlert, "DoubleMikroTikAlert")
        Me.DoubleMikroTikAlert.Name = "DoubleMikroTikAlert"
        '
        'SaveCFG_Error_Label
        '
        Me.SaveCFG_Error_Label.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SaveCFG_Error_Label.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveCFG_Error_Label.Image = Global.MellaRio.My.Resources.Resources.database_error_1798
        resources.ApplyResources(Me.SaveCFG_Error_Label, "SaveCFG_Error_Label")
        Me.SaveCFG_Error_Label.Name = "SaveCFG_Error_Label"
        '
        'SaveWEB_Error
        '
        Me.SaveWEB_Error.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SaveWEB_Error.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveWEB_Error.Image = Global.MellaRio.My.Resources.Resources.save_labled_error
        resources.ApplyResources(Me.SaveWEB_Error, "SaveWEB_Error")
        Me.SaveWEB_Error.Name = "SaveWEB_Error"
        '
        'ConnectStatus2
        '
        Me.ConnectStatus2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ConnectStatus2.AutoToolTip = False
        Me.ConnectStatus2.Image = Global.MellaRio.My.Resources.Resources.navigatorBW
        resources.ApplyResources(Me.ConnectStatus2, "ConnectStatus2")
        Me.ConnectStatus2.Name = "ConnectStatus2"
        '
        'ActionHUB
        '
        Me.ActionHUB.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ActionHUB.AutoToolTip = False
        Me.ActionHUB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        resources.ApplyResources(Me.ActionHUB, "ActionHUB")
        Me.ActionHUB.Image = Global.MellaRio.My.Resources.Resources.r_interface
        Me.ActionHUB.Name = "ActionHUB"
        Me.ActionHUB.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'GoodHostError
        '
        Me.GoodHostError.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.GoodHostError.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.GoodHostError.Image = Global.MellaRio.My.Resources.Resources.emoticon_smile_9874_bad
        resources.ApplyResources(Me.GoodHostError, "GoodHostError")
        Me.GoodHostError.Name = "GoodHostError"
        '
        'BadHostError
        '
        Me.BadHostError.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.BadHostError.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BadHostError.Image = Global.MellaRio.My.Resources.Resources.smiley_mad_3670_bad
        resources.ApplyResources(Me.BadHostError, "BadHostError")
        Me.BadHostError.Name = "BadHostError"
        '
        'storage_bad
        '
        Me.storage_bad.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.storage_bad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.storage_bad.Image = Global.MellaRio.My.Resources.Resources.storage_bad
        resources.ApplyResources(Me.storage_bad, "storage_bad")
        Me.storage_bad.Name = "storage_bad"
        '
        'WEB_ALLERT
        '
        Me.WEB_ALLERT.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.WEB_ALLERT.ForeColor = System.Drawing.Color.Red
        Me.WEB_ALLERT.Name = "WEB_ALLERT"
        resources.ApplyResources(Me.WEB_ALLERT, "WEB_ALLERT")
        '
        'WEB_ALLERT2
        '
        Me.WEB_ALLERT2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.WEB_ALLERT2.ForeColor = System.Drawing.Color.Red
        Me.WEB_ALLERT2.Name = "WEB_ALLERT2"
        resources.ApplyResources(Me.WEB_ALLERT2, "WEB_ALLERT2")
        '
        'SortTrafMenu
        '
        Me.SortTrafMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СортироватьПоСуточномуToolStripMenuItem, Me.ToolStripMenuItem15, Me.СуточныйToolStripMenuItem, Me.МесячныйToolStripMenuItem, Me.ВесьToolStripMenuItem, Me.ВходящийToolStripMenuItem, Me.ToolStripMenuItem14, Me.ОтображатьToolStripMenuItem, Me.ToolStripMenuItem25, Me.ЗаДеньToolStripMenuItem1, Me.ЗаМесяцToolStripMenuItem1, Me.ВесьToolStripMenuItem1, Me.ИсходящийToolStripMenuItem})
        Me.SortTrafMenu.Name = "SortTrafMenu"
        resources.ApplyResources(Me.SortTrafMenu, "SortTrafMenu")
        '
        'СортироватьПоСуточномуToolStripMenuItem
        '
        resources.ApplyResources(Me.СортироватьПоСуточномуToolStripMenuItem, "СортироватьПоСуточномуToolStripMenuItem")
        Me.СортироватьПоСуточномуToolStripMenuItem.Name = "СортироватьПоСуточномуToolStripMenuItem"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        resources.ApplyResources(Me.ToolStripMenuItem15, "ToolStripMenuItem15")
        '
        'СуточныйToolStripMenuItem
        '
        Me.СуточныйToolStripMenuItem.Name = "СуточныйToolStripMenuItem"
        resources.ApplyResources(Me.СуточныйToolStripMenuItem, "СуточныйToolStripMenuItem")
        '
        'МесячныйToolStripMenuItem
        '
        Me.МесячныйToolStripMenuItem.Name = "МесячныйToolStripMenuItem"
        resources.ApplyResources(Me.МесячныйToolStripMenuItem, "МесячныйToolStripMenuItem")
        '
        'ВесьToolStripMenuItem
        '
        Me.ВесьToolStripMenuItem.Name = "ВесьToolStripMenuItem"
        resources.ApplyResources(Me.ВесьToolStripMenuItem, "ВесьToolStripMenuItem")
        '
        'ВходящийToolStripMenuItem
        '
        Me.ВходящийToolStripMenuItem.Name = "ВходящийToolStripMenuItem"
        resources.ApplyResources(Me.ВходящийToolStripMenuItem, "ВходящийToolStripMenuItem")
        '
        'ToolStripMenuItem14
        '
        resources.ApplyResources(Me.ToolStripMenuItem14, "ToolStripMenuItem14")
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        '
        'ОтображатьToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтображатьToolStripMenuItem, "ОтображатьToolStripMenuItem")
        Me.ОтображатьToolStripMenuItem.Name = "ОтображатьToolStripMenuItem"
        '
        'ToolStripMenuItem25
        '
        Me.ToolStripMenuItem25.Name = "ToolStripMenuItem25"
        resources.ApplyResources(Me.ToolStripMenuItem25, "ToolStripMenuItem25")
        '
        'ЗаДеньToolStripMenuItem1
        '
        Me.ЗаДеньToolStripMenuItem1.Name = "ЗаДеньToolStripMenuItem1"
        resources.ApplyResources(Me.ЗаДеньToolStripMenuItem1, "ЗаДеньToolStripMenuItem1")
        '
        'ЗаМесяцToolStripMenuItem1
        '
        Me.ЗаМесяцToolStripMenuItem1.Name = "ЗаМесяцToolStripMenuItem1"
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem1, "ЗаМесяцToolStripMenuItem1")
        '
        'ВесьToolStripMenuItem1
        '
        Me.ВесьToolStripMenuItem1.Name = "ВесьToolStripMenuItem1"
        resources.ApplyResources(Me.ВесьToolStripMenuItem1, "ВесьToolStripMenuItem1")
        '
        'ИсходящийToolStripMenuItem
        '
        Me.ИсходящийToolStripMenuItem.Name = "ИсходящийToolStripMenuItem"
        resources.ApplyResources(Me.ИсходящийToolStripMenuItem, "ИсходящийToolStripMenuItem")
        '
        'ClearFilter2
        '
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = Global.MellaRio.My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        '
        'RollContext
        '
        Me.RollContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.РазвернутьВсеЭлементыToolStripMenuItem, Me.СвернутьВсеЭлементыToolStripMenuItem})
        Me.RollContext.Name = "RollContext"
        resources.ApplyResources(Me.RollContext, "RollContext")
        '
        'РазвернутьВсеЭлементыToolStripMenuItem
        '
        resources.ApplyResources(Me.РазвернутьВсеЭлементыToolStripMenuItem, "РазвернутьВсеЭлементыToolStripMenuItem")
        Me.РазвернутьВсеЭлементыToolStripMenuItem.Name = "РазвернутьВсеЭлементыToolStripMenuItem"
        '
        'СвернутьВсеЭлементыToolStripMenuItem
        '
        resources.ApplyResources(Me.СвернутьВсеЭлементыToolStripMenuItem, "СвернутьВсеЭлементыToolStripMenuItem")
        Me.СвернутьВсеЭлементыToolStripMenuItem.Name = "СвернутьВсеЭлементыToolStripMenuItem"
        '
        'WaitPanel
        '
        Me.WaitPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.WaitPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WaitPanel.Controls.Add(Me.WaitClientsPanel)
        Me.WaitPanel.Controls.Add(Me.PictureBox1)
        Me.WaitPanel.Controls.Add(Me.WaitLBL)
        Me.WaitPanel.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.WaitPanel, "WaitPanel")
        Me.WaitPanel.Name = "WaitPanel"
        '
        'WaitClientsPanel
        '
        Me.WaitClientsPanel.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.WaitClientsPanel, "WaitClientsPanel")
        Me.WaitClientsPanel.Name = "WaitClientsPanel"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'WaitLBL
        '
        resources.ApplyResources(Me.WaitLBL, "WaitLBL")
        Me.WaitLBL.Name = "WaitLBL"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'SortTrafMenu2
        '
        Me.SortTrafMenu2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem44, Me.ToolStripSeparator2, Me.ToolStripMenuItem45, Me.ToolStripMenuItem46, Me.ToolStripMenuItem48, Me.ToolStripMenuItem49, Me.ToolStripMenuItem50, Me.ToolStripSeparator13, Me.ToolStripMenuItem51, Me.ToolStripMenuItem52, Me.ToolStripMenuItem54})
        Me.SortTrafMenu2.Name = "SortTrafMenu"
        resources.ApplyResources(Me.SortTrafMenu2, "SortTrafMenu2")
        '
        'ToolStripMenuItem44
        '
        resources.ApplyResources(Me.ToolStripMenuItem44, "ToolStripMenuItem44")
        Me.ToolStripMenuItem44.Name = "ToolStripMenuItem44"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'ToolStripMenuItem45
        '
        Me.ToolStripMenuItem45.Name = "ToolStripMenuItem45"
        resources.ApplyResources(Me.ToolStripMenuItem45, "ToolStripMenuItem45")
        '
        'ToolStripMenuItem46
        '
        Me.ToolStripMenuItem46.Name = "ToolStripMenuItem46"
        resources.ApplyResources(Me.ToolStripMenuItem46, "ToolStripMenuItem46")
        '
        'ToolStripMenuItem48
        '
        Me.ToolStripMenuItem48.Name = "ToolStripMenuItem48"
        resources.ApplyResources(Me.ToolStripMenuItem48, "ToolStripMenuItem48")
        '
        'ToolStripMenuItem49
        '
        resources.ApplyResources(Me.ToolStripMenuItem49, "ToolStripMenuItem49")
        Me.ToolStripMenuItem49.Name = "ToolStripMenuItem49"
        '
        'ToolStripMenuItem50
        '
        resources.ApplyResources(Me.ToolStripMenuItem50, "ToolStripMenuItem50")
        Me.ToolStripMenuItem50.Name = "ToolStripMenuItem50"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        resources.ApplyResources(Me.ToolStripSeparator13, "ToolStripSeparator13")
        '
        'ToolStripMenuItem51
        '
        Me.ToolStripMenuItem51.Name = "ToolStripMenuItem51"
        resources.ApplyResources(Me.ToolStripMenuItem51, "ToolStripMenuItem51")
        '
        'ToolStripMenuItem52
        '
        Me.ToolStripMenuItem52.Name = "ToolStripMenuItem52"
        resources.ApplyResources(Me.ToolStripMenuItem52, "ToolStripMenuItem52")
        '
        'ToolStripMenuItem54
        '
        Me.ToolStripMenuItem54.Name = "ToolStripMenuItem54"
        resources.ApplyResources(Me.ToolStripMenuItem54, "ToolStripMenuItem54")
        '
        'StatusesMenu
        '
        Me.StatusesMenu.Name = "StatusesMenu"
        resources.ApplyResources(Me.StatusesMenu, "StatusesMenu")
        '
        'ShortAddressContext
        '
        Me.ShortAddressContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem})
        Me.ShortAddressContext.Name = "ShortAddressContext"
        resources.ApplyResources(Me.ShortAddressContext, "ShortAddressContext")
        '
        'СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem
        '
        Me.СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem.Name = "СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem"
        resources.ApplyResources(Me.СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem, "СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem")
        '
        'TmpMenu
        '
        Me.TmpMenu.Name = "StatusesMenu"
        resources.ApplyResources(Me.TmpMenu, "TmpMenu")
        '
        'ActivationTimer
        '
        Me.ActivationTimer.Enabled = True
        Me.ActivationTimer.Interval = 999
        '
        'SmallImageList2
        '
        Me.SmallImageList2.ImageStream = CType(resources.GetObject("SmallImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList2.Images.SetKeyName(0, "OnlineUserSmall.png")
        Me.SmallImageList2.Images.SetKeyName(1, "OfflineUserSmall.png")
        Me.SmallImageList2.Images.SetKeyName(2, "StopedUserSmall.png")
        Me.SmallImageList2.Images.SetKeyName(3, "AgentOnlineSmall.png")
        '
        'MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.WaitPanel)
        Me.Controls.Add(Me.ClearFilter2)
        Me.Controls.Add(Me.ConfigureFilter)
        Me.Controls.Add(Me.ClearFilter)
        Me.Controls.Add(Me.BottomInformer)
        Me.Controls.Add(Me.TopInformer)
        Me.Controls.Add(Me.UsersList)
        Me.DoubleBuffered = True
        Me.Name = "MainForm"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.MainMenu.ResumeLayout(False)
        Me.TopInformer.ResumeLayout(False)
        Me.TopInformer.PerformLayout()
        Me.ToolsContext.ResumeLayout(False)
        CType(Me.ClearFilter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConfigureFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomInformer.ResumeLayout(False)
        Me.BottomInformer.PerformLayout()
        Me.SortTrafMenu.ResumeLayout(False)
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RollContext.ResumeLayout(False)
        Me.WaitPanel.ResumeLayout(False)
        Me.WaitPanel.PerformLayout()
        Me.WaitClientsPanel.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SortTrafMenu2.ResumeLayout(False)
        Me.ShortAddressContext.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
