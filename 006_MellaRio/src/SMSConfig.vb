' Edits per-language notification texts on a form: plain text boxes hold message text, and the
' boxes ending in 3 or 3_2 hold web templates, which are stored as template IDs. InitLanguages
' fills the Local arrays from MyParams.SMSInformer and has to run before the first LoadLanguage,
' since the arrays are Nothing until then. LoadLanguage first calls SaveLanguage, so the boxes'
' contents go into the slot of the language being left, and then shows the slots of the new
' language, turning template IDs into names. SaveLanguage does the reverse, turning box names back
' into IDs, and CurLanguage (or a fixed set of seven languages) decides which array slots are
' written.
Imports MellaRio.Clients
Imports MellaRio.Settings
Imports MellaRio.User
Imports MellaRio.User.BillingInfo
Imports ZentaLia.User.BillingInfo
Imports MellaRio.Zlib

Partial Class SMSConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents StopClientSMSTextMessageGateway As ComboBox
    Friend WithEvents Label31 As Label
    Friend WithEvents OzbekToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ChangeTelTextMessageGateway As ComboBox
    Friend WithEvents Label34 As Label
    Friend WithEvents TelegramOnlyFromPhone As CheckBox
    Friend WithEvents EmailFirstElseSMS As CheckBox
    Friend WithEvents NoSMSifPWA As CheckBox
    Friend WithEvents SMSAlarmText3_2 As ComboBox
    Friend WithEvents Label35 As Label
    Friend WithEvents AddPaySMSText3_2 As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents DelayedFeeSMSText3_2 As ComboBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents DelayedFeeEndSMSText3_2 As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label37 As Label
    Friend WithEvents StartClientSMSText3_2 As ComboBox
    Friend WithEvents Label18 As Label
    Friend WithEvents Label38 As Label
    Friend WithEvents StopClientSMSText3_2 As ComboBox
    Friend WithEvents Label20 As Label
    Friend WithEvents Label39 As Label

    ''' <summary>
    ''' Language whose texts the boxes now show. It is Unknown until the first LoadLanguage, and
    ''' while it is Unknown SaveLanguage writes nothing, so the first load cannot copy whatever the
    ''' boxes held at start over any language's stored texts.
    ''' </summary>
    Friend CurLanguage As UserWEBlanguageInfo = UserWEBlanguageInfo.Unknown

    ''' <summary>
    ''' String arrays indexed by language value, one per text box, each slot holding that language's
    ''' text. They stay Nothing until InitLanguages assigns them, so indexing them earlier throws.
    ''' </summary>
    Friend LocalSMSInformerTextCash(), LocalSMSInformerTextCash2(), LocalSMSInformerAddCashText(), LocalSMSInformerAddCashText2(), LocalChangeTelText(), LocalDelayedFeeSMSText(), LocalDelayedFeeSMSText2(), LocalDelayedFeeEndSMSText(), LocalDelayedFeeEndSMSText2(), LocalSignature(), LocalSignature2(), LocalRestorePassSMSText(), LocalRestorePassSMSText2(), LocalStartClientSMSText(), LocalStartClientSMSText2(), LocalStopClientSMSText(), LocalStopClientSMSText2() As String
    ''' <summary>
    ''' Template IDs per language for the combo boxes, with -1 written by SaveLanguage when a box's
    ''' text names no template. Each pairs with the box of the same stem, except
    ''' LocalRestorePassEmailText3, which feeds and is fed by RestorePassSMSText3.
    ''' </summary>
    Friend LocalSMSInformerTextCash3(), LocalSMSInformerAddCashText3(), LocalDelayedFeeSMSText3(), LocalDelayedFeeEndSMSText3(), LocalRestorePassEmailText3(), LocalStartClientSMSText3(), LocalStopClientSMSText3(), LocalSMSInformerTextCash3_2(), LocalSMSInformerAddCashText3_2(), LocalDelayedFeeSMSText3_2(), LocalDelayedFeeEndSMSText3_2(), LocalStartClientSMSText3_2(), LocalStopClientSMSText3_2() As Integer

    ''' <summary>
    ''' Points every Local array at the matching array from MyParams.SMSInformer and reads nothing
    ''' from the form. A failure is logged and not rethrown. The arrays after the failing line then
    ''' stay Nothing on a first call, so the next LoadLanguage throws inside its own Try and that
    ''' error is only logged as well.
    ''' </summary>
    Friend Sub InitLanguages()
        Try
            With MyParams.SMSInformer
                LocalSMSInformerTextCash = .SMSInformerTextCash
                LocalSMSInformerTextCash2 = .SMSInformerTextCash2
                LocalSMSInformerAddCashText = .SMSInformerAddCashText
                LocalSMSInformerAddCashText2 = .SMSInformerAddCashText2
                LocalChangeTelText = .ChangeTelText
                LocalDelayedFeeSMSText = .DelayedFeeSMSText
                LocalDelayedFeeSMSText2 = .DelayedFeeSMSText2
                LocalDelayedFeeEndSMSText = .DelayedFeeEndSMSText
                LocalDelayedFeeEndSMSText2 = .DelayedFeeEndSMSText2
                LocalSignature = .Signature
                LocalSignature2 = .Signature2
                LocalRestorePassSMSText = .RestorePassSMSText
                LocalRestorePassSMSText2 = .RestorePassSMSText2
                LocalStartClientSMSText = .StartClientSMSText
                LocalStartClientSMSText2 = .StartClientSMSText2
                LocalStopClientSMSText = .StopClientSMSText
                LocalStopClientSMSText2 = .StopClientSMSText2

                ' These arrays hold template IDs, not text, and LoadLanguage and SaveLanguage
                ' translate them to and from the names shown in the combo boxes.
                LocalSMSInformerTextCash3 = .SMSInformerTextCash3
                LocalSMSInformerAddCashText3 = .SMSInformerAddCashText3
                LocalDelayedFeeSMSText3 = .DelayedFeeSMSText3
                LocalDelayedFeeEndSMSText3 = .DelayedFeeEndSMSText3
                LocalRestorePassEmailText3 = .RestorePassEmailText3
                LocalStartClientSMSText3 = .StartClientSMSText3
                LocalStopClientSMSText3 = .StopClientSMSText3

                LocalSMSInformerTextCash3_2 = .SMSInformerTextCash3_2
                LocalSMSInformerAddCashText3_2 = .SMSInformerAddCashText3_2
                LocalDelayedFeeSMSText3_2 = .DelayedFeeSMSText3_2
                LocalDelayedFeeEndSMSText3_2 = .DelayedFeeEndSMSText3_2
                LocalStartClientSMSText3_2 = .StartClientSMSText3_2
                LocalStopClientSMSText3_2 = .StopClientSMSText3_2
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub


    ''' <summary>
    ''' Switches the form to Lng. Lng is used directly as an index into every Local array, so it
    ''' must lie within each array's bounds. If it does not, the first out-of-range read throws and
    ''' the error is logged, yet CurLanguage already equals Lng, and the boxes not yet reached keep
    ''' the previous language's content.
    ''' </summary>
    Friend Sub LoadLanguage(Lng As UserWEBlanguageInfo)
        Try
            ' Must come before CurLanguage changes, because SaveLanguage writes the boxes into the
            ' CurLanguage slot. Saving after the assignment would copy the old language's texts
            ' over the new language's stored ones. Example: when going from RUS to ENG, the edits
            ' made under RUS are saved to RUS, and only then are ENG's texts loaded.
            SaveLanguage()
            CurLanguage = Lng

            SMSAlarmText.Text = LocalSMSInformerTextCash(Lng)
            SMSAlarmText2.Text = LocalSMSInformerTextCash2(Lng)

            AddPaySMSText.Text = LocalSMSInformerAddCashText(Lng)
            AddPaySMSText2.Text = LocalSMSInformerAddCashText2(Lng)
            ChangeTelText.Text = LocalChangeTelText(Lng)
            DelayedFeeSMSText.Text = LocalDelayedFeeSMSText(Lng)
            DelayedFeeSMSText2.Text = LocalDelayedFeeSMSText2(Lng)
            DelayedFeeEndSMSText.Text = LocalDelayedFeeEndSMSText(Lng)
            DelayedFeeEndSMSText2.Text = LocalDelayedFeeEndSMSText2(Lng)

            Signature.Text = LocalSignature(Lng)
            Signature2.Text = LocalSignature2(Lng)

            RestorePassSMSText.Text = LocalRestorePassSMSText(Lng)
            RestorePassSMSText2.Text = LocalRestorePassSMSText2(Lng)
            StartClientSMSText.Text = LocalStartClientSMSText(Lng)
            StartClientSMSText2.Text = LocalStartClientSMSText2(Lng)

            StopClientSMSText.Text = LocalStopClientSMSText(Lng)
            StopClientSMSText2.Text = LocalStopClientSMSText2(Lng)

            ' Each template box shows the CleanFileName of the template found by its stored ID.
            ' SaveLanguage maps that name back to a DB_ID with FindWEBTemplateByName, so the name
            ' shown is what decides the saved ID.
            Dim WT As WEB_Template_Info

            ' When no template matches the stored ID, the box is cleared instead of keeping the
            ' text it showed before this call.
            WT = FindWEBTemplateByID(LocalSMSInformerTextCash3(Lng))
            SMSAlarmText3.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalSMSInformerTextCash3_2(Lng))
            SMSAlarmText3_2.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalSMSInformerAddCashText3(Lng))
            AddPaySMSText3.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalSMSInformerAddCashText3_2(Lng))
            AddPaySMSText3_2.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalDelayedFeeSMSText3(Lng))
            DelayedFeeSMSText3.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalDelayedFeeSMSText3_2(Lng))
            DelayedFeeSMSText3_2.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalDelayedFeeEndSMSText3(Lng))
            DelayedFeeEndSMSText3.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalDelayedFeeEndSMSText3_2(Lng))
            DelayedFeeEndSMSText3_2.Text = If(IsNothing(WT), "", WT.CleanFileName)

            ' The restore-password template box is filled from the Email ID array, not an SMS one,
            ' and SaveLanguage writes it back to that same array.
            WT = FindWEBTemplateByID(LocalRestorePassEmailText3(Lng))
            RestorePassSMSText3.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalStartClientSMSText3(Lng))
            StartClientSMSText3.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalStartClientSMSText3_2(Lng))
            StartClientSMSText3_2.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalStopClientSMSText3(Lng))
            StopClientSMSText3.Text = If(IsNothing(WT), "", WT.CleanFileName)

            WT = FindWEBTemplateByID(LocalStopClientSMSText3_2(Lng))
            StopClientSMSText3_2.Text = If(IsNothing(WT), "", WT.CleanFileName)


        Catch ex As Exception
            ' A failure is only logged. LoadLanguage returns normally, so the caller cannot tell
            ' that the boxes were filled only in part.
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies what the boxes show into the Local arrays, either for the current language or for the
    ''' seven listed languages when AllLanguagesOneText is checked. Only these arrays change, and
    ''' nothing here writes to MyParams directly.
    ''' </summary>
    Friend Sub SaveLanguage()
        Try
            If CurLanguage <> UserWEBlanguageInfo.Unknown Then

                Dim ToSave() As String

                ' With this box checked, one set of texts overwrites the stored texts of the seven
                ' languages the texts are kept for (RUS … HAY). A language that is not in this list keeps its own stored
                ' texts.
                If AllLanguagesOneText.Checked Then
                    ToSave = {
                                 UserWEBlanguageInfo.RUS,
                                 UserWEBlanguageInfo.ENG,
                                 UserWEBlanguageInfo.UKR,
                                 UserWEBlanguageInfo.KAZ,
                                 UserWEBlanguageInfo.GREEK,
                                 UserWEBlanguageInfo.ROM,
                                 UserWEBlanguageInfo.HAY
                                     }
                Else
                    ' Default case: only the slot of the language now shown is written. For
                    ' example, with CurLanguage = UKR, the texts of every other language stay as
                    ' they were.
                    ToSave = {
                            CurLanguage
                            }
                End If

                ' Every array gets the same box contents for each entry in ToSave, so with seven
                ' entries a single edit lands in all seven slots.
                For Each Lng In ToSave
                    LocalSMSInformerTextCash(Lng) = SMSAlarmText.Text
                    LocalSMSInformerTextCash2(Lng) = SMSAlarmText2.Text
                    LocalSMSInformerAddCashText(Lng) = AddPaySMSText.Text
                    LocalSMSInformerAddCashText2(Lng) = AddPaySMSText2.Text
                    LocalChangeTelText(Lng) = ChangeTelText.Text
                    LocalDelayedFeeSMSText(Lng) = DelayedFeeSMSText.Text
                    LocalDelayedFeeSMSText2(Lng) = DelayedFeeSMSText2.Text
                    LocalDelayedFeeEndSMSText(Lng) = DelayedFeeEndSMSText.Text
                    LocalDelayedFeeEndSMSText2(Lng) = DelayedFeeEndSMSText2.Text

                    LocalSignature(Lng) = Signature.Text
                    LocalSignature2(Lng) = Signature2.Text

                    LocalRestorePassSMSText(Lng) = RestorePassSMSText.Text
                    LocalRestorePassSMSText2(Lng) = RestorePassSMSText2.Text
                    LocalStartClientSMSText(Lng) = StartClientSMSText.Text
                    LocalStartClientSMSText2(Lng) = StartClientSMSText2.Text
                    LocalStopClientSMSText(Lng) = StopClientSMSText.Text
                    LocalStopClientSMSText2(Lng) = StopClientSMSText2.Text

                    Dim WT As WEB_Template_Info

                    ' A box whose text matches no template name stores -1 in place of the earlier
                    ' ID. An ID that LoadLanguage could not resolve, and so showed as an empty
                    ' box, therefore becomes -1 on the next save, unless FindWEBTemplateByName
                    ' returns a template for the empty text.
                    WT = FindWEBTemplateByName(SMSAlarmText3.Text)
                    LocalSMSInformerTextCash3(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(SMSAlarmText3_2.Text)
                    LocalSMSInformerTextCash3_2(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(AddPaySMSText3.Text)
                    LocalSMSInformerAddCashText3(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(AddPaySMSText3_2.Text)
                    LocalSMSInformerAddCashText3_2(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(DelayedFeeSMSText3.Text)
                    LocalDelayedFeeSMSText3(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(DelayedFeeSMSText3_2.Text)
                    LocalDelayedFeeSMSText3_2(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(DelayedFeeEndSMSText3.Text)
                    LocalDelayedFeeEndSMSText3(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(DelayedFeeEndSMSText3_2.Text)
                    LocalDelayedFeeEndSMSText3_2(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(RestorePassSMSText3.Text)
                    LocalRestorePassEmailText3(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(StartClientSMSText3.Text)
                    LocalStartClientSMSText3(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(StartClientSMSText3_2.Text)
                    LocalStartClientSMSText3_2(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(StopClientSMSText3.Text)
                    LocalStopClientSMSText3(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)

                    WT = FindWEBTemplateByName(StopClientSMSText3_2.Text)
                    LocalStopClientSMSText3_2(Lng) = If(Not IsNothing(WT), WT.DB_ID, -1L)
                Next

            End If

        Catch bla As Exception
            ' Errors are logged and not rethrown. Slots written before the failure keep their new
            ' values, so a language, or some of the seven when all are written, can be left partly
            ' updated.
            ErrorToLog(bla, "", False, False)
        End Try
    End Sub
End Class
