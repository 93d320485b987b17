' Fills Word or Excel templates with per-user data through late-bound Office automation and saves
' one output document per user. Go checks that the template exists and picks the document kind
' from the file extension. It then starts the matching Office application and hands off to
' ProcessExcel or ProcessWord. Both loop over the user list and call ReplaceParameters, which
' works out the billing figures and passes each placeholder to ReplaceParameter. The Doc field set
' in Go decides whether ReplaceParameter edits an in-memory cell array or runs Word's
' find-and-replace on the open document, so Go must run before the other methods.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports Microsoft.VisualBasic.Logging
Imports System.Runtime.InteropServices
Imports ZentaLia

Namespace ZentaLia
Class TemplatesPrinter
    Private _Template As String = ""
    ''' <summary>
    ''' Declared without a type, so it is Object and every Excel call on it is late-bound; it holds
    ''' the running Excel instance only between Go and the end of ProcessExcel.
    ''' </summary>
    Private ExcelPrinter = Nothing
    Private WordPrinter = Nothing
    Private Usrs As List(Of User)
    ''' <summary>
    ''' Stays Unknown for any extension other than DOC, DOCX, XLS or XLSX; in that case Go starts no
    ''' Office application and processes nothing.
    ''' </summary>
    Private Doc As DocType = DocType.Unknown
    Enum DocType
        Unknown = -1
        Excel = 0
        Word = 1
    End Enum
    Public Sub New(Template As String, UsrsArray As List(Of User))
        _Template = Template
        Usrs = UsrsArray
    End Sub
    Friend Sub Go()
        Try
            ' A missing template is logged together with its path, and nothing else runs.
            If IO.File.Exists(_Template) = False Then
                WriteToLog(Strings(743) & " " & _Template, False)
                Exit Sub
            End If
            ' The comparison is on the upper-cased path, so "Report.Docx" and "REPORT.DOCX" are
            ' both treated as Word.
            If _Template.ToUpper.EndsWith(".DOC") Or _Template.ToUpper.EndsWith(".DOCX") Then
                Doc = DocType.Word
            ElseIf _Template.ToUpper.EndsWith(".XLS") Or _Template.ToUpper.EndsWith(".XLSX") Then
                Doc = DocType.Excel
            End If
            Try
                Select Case Doc
                    Case DocType.Excel
                        ExcelPrinter = CreateObject("Excel.Application")

                        ProcessExcel(_Template)
                    Case DocType.Word
                        WordPrinter = CreateObject("Word.Application")

                        ProcessWord(_Template)
                End Select
                ' Runs after either branch so that the COM objects released by the process methods
                ' are actually collected.
                CleanExcelUp()
            Catch ex As Exception
                ' Failing to create or drive the Office application is reported with a localized
                ' message naming the application, instead of a full exception log.
                WriteToLog(String.Format(Strings(348), If(Doc = DocType.Excel, "Excel", "Word")), False)
                Exit Sub
            End Try

        Catch ex As Exception
            ErrorToLog(ex, "", False, True, False)
        End Try
    End Sub
    Public Sub CleanExcelUp()
        Try
            ' Принудительно вызываем сборщик мусора, чтобы очистить неиспользуемые объекты
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    Private Sub ProcessWord(Templ As String)
        Try
            WordPrinter.DisplayAlerts = False
            ' The template document is opened once, and the same document is edited for every user
            ' in the loop below.
            Dim WordWB = WordPrinter.Documents.Open(Templ)
            WordWB.Activate()
            For i = 0 To Usrs.Count - 1
                Dim Usr = Usrs(i)
                ' Word replacements act on the open document through WordPrinter, so no data array
                ' is passed here.
                ReplaceParameters(Usr)
                WordWB.SaveAs2("t:\Hey7.docx", 12)
            Next
            ' Close and quit sit in their own Try with an empty Catch so that a failure while
            ' shutting Word still lets the reference be cleared below.
            Try
                WordWB.Close()
                WordPrinter.quit()

            Catch ex As Exception

            End Try
            WordPrinter = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Private Sub ProcessExcel(Templ As String)
        Dim xCulture As CultureInfo = Nothing
        Try
            Dim Res As String, ExcelData(,)
            Try
                ' Switches the thread culture to the language that Excel reports, so numbers and
                ' dates converted to text later follow Excel's locale; the old culture is saved
                ' for the error path.
                Dim CultureID As Integer = ExcelPrinter.LanguageSettings.LanguageID(2)
                xCulture = Thread.CurrentThread.CurrentCulture
                Dim NewCulture As New CultureInfo(CultureID)
                Thread.CurrentThread.CurrentCulture = NewCulture
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ExcelPrinter.Visible = False
            ExcelPrinter.DisplayAlerts = False
            ExcelPrinter.Workbooks.Open(Templ)
            ' The single cell address returned here becomes the bottom-right corner of every "A1:"
            ' range below, so the whole used block of the first sheet is read and written at once.
            Res = ExcelPrinter.Worksheets(1).Cells.SpecialCells(11).Address
            Application.DoEvents()
            ExcelPrinter.Visible = True
            ' Snapshot of the untouched template cells, used after each user to put the
            ' placeholders back.
            ExcelData = ExcelPrinter.Worksheets(1).Range("A1:" & Res).value
            For i = 0 To Usrs.Count - 1
                Dim Usr = Usrs(i)
                ' Range values from Excel arrive as a two-dimensional array indexed from 1, which
                ' is why ReplaceParameter loops from 1 to GetLength.
                Dim data As Object(,) = ExcelPrinter.Worksheets(1).Range("A1:" & Res).value
                Dim DataClone(data.GetLength(0) - 1, data.GetLength(1) - 1) As Object
                Array.Copy(data, DataClone, data.Length)
                ReplaceParameters(Usr, data)
                ' The whole block is written back in one assignment rather than cell by cell.
                ExcelPrinter.Worksheets(1).Range("A1:" & Res).value =
                    data
                ExcelPrinter.ActiveWorkbook.SaveAs("T:\testname7.xls", 56, , , , False)

                Array.Copy(DataClone, data, data.Length)
                ' Restoring the sheet from ExcelData means the next user's read at the top of the
                ' loop sees the original placeholders again; for example the second user's
                ' "#NAME#" is still present to replace.
                ExcelPrinter.Worksheets(1).Range("A1:" & Res).value =
                    ExcelData
            Next


            ExcelPrinter.Workbooks(1).Close()
            ExcelPrinter.quit()
            ExcelPrinter = Nothing
        Catch ex As Exception
            Try
                ' Puts back the culture saved before the switch, if the switch had got as far as
                ' saving it.
                If IsNothing(xCulture) = False Then Thread.CurrentThread.CurrentCulture = xCulture
            Catch ex2 As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Try
                ' Shutdown errors are ignored here, because the original exception is the one
                ' logged below.
                ExcelPrinter.Workbooks(1).Close()
                ExcelPrinter.quit()
            Catch ex2 As Exception

            End Try
            ExcelPrinter = Nothing
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Sub ReplaceParameters(Usr As User, Optional ExcelData(,) As Object = Nothing)
        Try
            ' Daily charge for the user, which is the basis for the monthly figure.
            Dim PayDay = GetDayCost(Usr, False, False, False)
            Dim PayMonth As Single = 0
            ' Everyday tariffs multiply the daily cost by the days in the current month; for
            ' example a daily cost of 10.5 in a 31-day month gives 325.5.
            If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Then
                Dim Days = Date.DaysInMonth(Today.Year, Today.Month)
                PayMonth = Math.Round(PayDay * Days, 2, MidpointRounding.AwayFromZero)
            ElseIf Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                If Usr.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff Then
                    ' For tariffs split across the month with the tariff's own fee, the monthly
                    ' amount is the tariff's DayCost plus PortPay, rounded to two places.
                    PayMonth = Math.Round(Usr.Billing.Tarif.DayCost + Usr.Billing.Tarif.PortPay, 2, MidpointRounding.AwayFromZero)
                Else
                    Dim Days = Date.DaysInMonth(Today.Year, Today.Month)
                    PayMonth = Math.Round(PayDay * Days, 2, MidpointRounding.AwayFromZero)
                End If
            Else
                ' Any other payment type uses the daily cost unchanged as the monthly figure.
                PayMonth = PayDay
            End If
            Dim PrevDelayedSumm As Single = 0
            Try
                ' Only a user with an active promised payment gets a "#CASH-#" value; it starts
                ' from the previous delayed size and adds the delayed fee when FastReturn_NoFee is
                ' set. Errors here are logged and leave the sum at whatever it had reached.
                If IsPromisedPay(Usr, 0, False, False) Then
                    Dim DelayedInfo = FindIndexCore.FindDelayedPayFromGUID(Usr.Billing.DelayedFeeGUID)
                    If IsNothing(DelayedInfo) = False Then
                        PrevDelayedSumm = Usr.Billing.DelayedPayPrevSize
                        If DelayedInfo.FastReturn_NoFee = True Then PrevDelayedSumm += DelayedInfo.DelayedFeeCost
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            ' Each call replaces one placeholder in the Excel array or in the Word document;
            ' numeric arguments are turned into text by Visual Basic's implicit conversion under
            ' the current thread culture.
            ReplaceParameter(ExcelData, "#NAME#", Usr.PersonalInfo.FIO2)
            ReplaceParameter(ExcelData, "#DAYS#", Usr.ActiveState.DaysToStop3)
            ReplaceParameter(ExcelData, "#STOPDATE#", Usr.Autorize.Date2)
            ReplaceParameter(ExcelData, "#STARTDATE#", Usr.Autorize.Date1)
            ReplaceParameter(ExcelData, "#CASH#", GetFormatedMoney(Usr.Billing.Money))
            ReplaceParameter(ExcelData, "#CASH-#", GetFormatedMoney(PrevDelayedSumm))
            ' The money received since the previous balance, for example 500 now and 350 before
            ' gives 150.
            ReplaceParameter(ExcelData, "#CASH+#", GetFormatedMoney(Usr.Billing.Money - Usr.Billing.PrevMoney))
            ReplaceParameter(ExcelData, "#CASHNAME#", MyParams.CurrencyName)
            ReplaceParameter(ExcelData, "#CONTRACT#", Usr.PersonalInfo.Contract)
            ReplaceParameter(ExcelData, "#LOGIN#", Usr.Autorize.Login)
            ReplaceParameter(ExcelData, "#PASSWORD#", Usr.Autorize.Pass)
            ReplaceParameter(ExcelData, "#USRLOGIN#", Usr.Autorize.Login)
            ReplaceParameter(ExcelData, "#USRPASS#", Usr.Autorize.Pass)
            ReplaceParameter(ExcelData, "#COMMENT#", Usr.PersonalInfo.Comments)
            ReplaceParameter(ExcelData, "#COMMENT2#", Usr.PersonalInfo.Comments2)
            ReplaceParameter(ExcelData, "#COMMENT3#", Usr.PersonalInfo.Comments3)
            ReplaceParameter(ExcelData, "#COMMENT4#", Usr.PersonalInfo.Comments4)
            ReplaceParameter(ExcelData, "#EMAIL#", Usr.PersonalInfo.Mail)
            ReplaceParameter(ExcelData, "#TEL#", Usr.PersonalInfo.MobileTel)
            ReplaceParameter(ExcelData, "#TARIF#", Usr.Billing.Tarif.Name)
            ReplaceParameter(ExcelData, "#ADDRESS#", Usr.PersonalInfo.Address)
            ReplaceParameter(ExcelData, "#ADDRESS2#", Usr.PersonalInfo.Address2)
            ReplaceParameter(ExcelData, "#ZIP_CODE#", Usr.PersonalInfo.ZIP_CODE)

            ' Users without dial-in show "IP" in place of a dial-in name.
            ReplaceParameter(ExcelData, "#DIALIN#", If(Usr.Autorize.DialIn = False, "IP", Usr.Autorize.DialInName))
            ReplaceParameter(ExcelData, "#PAYSIZE#", Math.Round(PayDay, 2, MidpointRounding.AwayFromZero))
            ReplaceParameter(ExcelData, "#PAYSIZE2#", Math.Round(PayMonth, 2, MidpointRounding.AwayFromZero))

            Dim ClearPaySize As Single = Math.Round(Usr.Billing.RecomendedPay, 2, MidpointRounding.AwayFromZero)
            ReplaceParameter(ExcelData, "#PAYSIZECLEAR#", ClearPaySize)
            ReplaceParameter(ExcelData, "#PASSPORT#", Usr.PersonalInfo.Passport)
            ' Drops a midnight time part written as either "00:00:00" or "0:00:00", so "05.03.1990
            ' 0:00:00" becomes "05.03.1990".
            ReplaceParameter(ExcelData, "#BORN_DATE#", Usr.PersonalInfo.BornDate.Date.ToString.Replace(" 00:00:00", "").Replace(" 0:00:00", ""))

            ReplaceParameter(ExcelData, "#BORN_IN#", Usr.PersonalInfo.BornIn)

            ReplaceParameter(ExcelData, "#SERVICES#", Usr.Billing.GetEnabledServices)
            ReplaceParameter(ExcelData, "#CREATION_DATE# -", Usr.Billing.CreationDate.Date.ToString.Replace("00:00:00", "").Replace("0:00:00", ""))

            Dim CurDateTime As Date = Now
            ReplaceParameter(ExcelData, "#DAY#", CurDateTime.Day)
            ReplaceParameter(ExcelData, "#MONTH#", CurDateTime.Month)
            ReplaceParameter(ExcelData, "#YEAR#", CurDateTime.Year)
            ReplaceParameter(ExcelData, "#HOUR#", CurDateTime.Hour)
            ReplaceParameter(ExcelData, "#MINUTE#", CurDateTime.Minute)
            ReplaceParameter(ExcelData, "#SECOND#", CurDateTime.Second)

            ReplaceParameter(ExcelData, "#COMPANY_NAME#", Usr.PersonalInfo.Company)
            ReplaceParameter(ExcelData, "#DIRECTOR#", Usr.PersonalInfo.Principal)
            ReplaceParameter(ExcelData, "#BANK#", Usr.PersonalInfo.Bank)
            ReplaceParameter(ExcelData, "#BANK_ACCOUNT#", Usr.PersonalInfo.RS)
            ReplaceParameter(ExcelData, "#BANK_ROOT_ACCOUNT#", Usr.PersonalInfo.KS)
            ReplaceParameter(ExcelData, "#INN#", Usr.PersonalInfo.INN)
            ReplaceParameter(ExcelData, "#KPP#", Usr.PersonalInfo.KPP)
            ReplaceParameter(ExcelData, "#BIK#", Usr.PersonalInfo.BIK)
            ReplaceParameter(ExcelData, "#OGRN#", Usr.PersonalInfo.OGRN)
            ReplaceParameter(ExcelData, "#MAILING_ADDRESS#", Usr.PersonalInfo.MailingAddress)
            ReplaceParameter(ExcelData, "#BILLING_ADDRESS#", Usr.PersonalInfo.BillingAddress)
            ReplaceParameter(ExcelData, "#LEGAL_ADDRESS#", Usr.PersonalInfo.LegalAddress)
            ReplaceParameter(ExcelData, "#CONTACT_PERSON#", Usr.PersonalInfo.ContactPerson)
            ' The plain "#IP#" and "#MAC#" placeholders use the first address entry; an empty
            ' IP_MAC list raises here, the outer Catch logs it, and the placeholders after this
            ' point stay unreplaced.
            ReplaceParameter(ExcelData, "#MAC#", Usr.Autorize.IP_MAC(0).MAC)
            ReplaceParameter(ExcelData, "#IP#", Usr.Autorize.IP_MAC(0).IP)
            ' Numbered placeholders such as "#IP2#" map to the entry at that same zero-based index
            ' of IP_MAC.
            For i2 = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                ReplaceParameter(ExcelData, "#IP" & i2 & "#", Usr.Autorize.IP_MAC(i2).IP)
                ReplaceParameter(ExcelData, "#MAC" & i2 & "#", Usr.Autorize.IP_MAC(i2).MAC)
                ReplaceParameter(ExcelData, "#USRLOGIN" & i2 & "#", Usr.Autorize.IP_MAC(i2).AdditionalCrendential.Login)
                ReplaceParameter(ExcelData, "#LOGIN" & i2 & "#", Usr.Autorize.IP_MAC(i2).AdditionalCrendential.Login)
                ReplaceParameter(ExcelData, "#USRPASS" & i2 & "#", Usr.Autorize.IP_MAC(i2).AdditionalCrendential.Pass)

            Next

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    Sub ReplaceParameter(ByRef ExcelData(,) As Object, A As String, B As String)
        Try
            Select Case Doc
                Case DocType.Excel
                    ' Null cells are skipped, and every other cell is converted to text before
                    ' replacing, so a numeric cell comes back as a string.
                    For x = 1 To ExcelData.GetLength(0)
                        For y = 1 To ExcelData.GetLength(1)
                            If IsNothing(ExcelData(x, y)) Then Continue For
                            ExcelData(x, y) = ExcelData(x, y).ToString.Replace(A, B)
                        Next
                    Next
                Case DocType.Word
                    Dim MatchCase As Boolean = False
                    ' Whole-word matching, case-insensitive, with no wildcards; Wrap is False, so
                    ' the search runs forward from the current selection only.
                    Dim MatchWholeWord As Boolean = True
                    Dim MatchWildcards As Boolean = False
                    Dim MundoWords As Boolean = False
                    Dim MatchSoundsLike As Boolean = False
                    Dim MatchAllWordForms As Boolean = True
                    Dim ReplaceMode As Integer = 2
                    Dim Forward As Integer = 1
                    Dim Wrap As Boolean = False
                    Dim MatchKashida As Boolean = False
                    Dim MatchDiacritics As Boolean = False
                    Dim MatchAlefHamza As Boolean = False
                    Dim MatchControl As Boolean = False
                    Dim MatchByte As Boolean = True
                    ' The arguments are passed by position, so their order must match Word's
                    ' Find.Execute parameter list.
                    WordPrinter.Selection.Find.Execute(A, MatchCase, MatchWholeWord, MatchWildcards,
                                                       MundoWords, MatchSoundsLike, MatchAllWordForms, Forward, Wrap, B, ReplaceMode, MatchKashida, MatchDiacritics, MatchAlefHamza, MatchControl)
            End Select

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
