' Builds one email per SendMail call and sends it over SMTP, using either the test account in
' _MailInfo or the global mail settings, then queues a row for the `mails` table when the send
' succeeds. SendMail calls PrepareMail, which creates the SmtpClient in SmtpServer, resolves
' recipients, fills the user placeholders, appends the signature and attaches files. For HTML
' mail, SendMail2 then turns Text into alternate views, embedding local images, stylesheets and
' scripts that the three Get...FromHTML scanners find. The caller sets the fields after
' construction and before SendMail. Each step rewrites Text in place, so the logged text is the
' final version. Failures are caught and reported through ErrDetected and ErrorText rather than
' thrown to the caller.
Imports System.IO
Imports System.Net.Mail

Namespace ZentaLia
Class Mail

    ''' <summary>
    ''' Semicolon-separated list of recipients; when it is non-empty, it takes precedence over the
    ''' addresses stored on User.
    ''' </summary>
    Friend ToAdr As String = "" 'Внутренее свойство хранения адреса назначения
    Friend Text As String = "" 'Внутреннее свойство хранения текста сообщения
    ''' <summary>
    ''' Paths that do not exist at send time are skipped without an error; after a successful send
    ''' they are deleted if DeleteAttachAfterSend is set.
    ''' </summary>
    Friend AttachFile As New List(Of String) 'Внутреннее свойство хранения списка присоединяемых файлов
    ''' <summary>
    ''' Passed to ErrorToLog only by the exception handler in SendMail.
    ''' </summary>
    Friend Yell As Boolean = False
    ''' <summary>
    ''' Only ever set to True in this class, so once an error occurs it stays set for later sends on
    ''' the same instance and shows up in their log rows.
    ''' </summary>
    Friend ErrDetected As Boolean 'Внутреннее свойство ошибок при отправке или подготовки отправки
    Friend ErrorText As String = "" 'Внутреннее свойство ошибок при отправке или подготовки отправки
    Friend Subject As String = "" 'Внутреннее свойство задающее тему сообщения
    ''' <summary>
    ''' Optional; when set it supplies the fallback recipients, the placeholder values, the
    ''' signature language and the user columns of the log row.
    ''' </summary>
    Friend User As User 'Пользователь которому отправляется сообщение
    ''' <summary>
    ''' Created by PrepareMail, then disposed and set to Nothing by SendMail after a successful
    ''' send.
    ''' </summary>
    Private SmtpServer As SmtpClient 'Внутреннее свойство класса SMPT клиента
    ''' <summary>
    ''' When True, PrepareMail reads its server settings from _MailInfo instead of
    ''' MyParams.MailInfo.
    ''' </summary>
    Friend IsTest As Boolean 'Внутреннее свойство. Отправка сообщения является проверчным. Настройки для отправки берутся из _MailInfo
    Friend _MailInfo As Settings.MailAcc 'Внутреннее свойство настроек сервера почты для проверчной отправки
    Friend DeleteAttachAfterSend As Boolean = False 'Внутренее свойство удаления приложений после отправки
    ''' <summary>
    ''' A path longer than one character makes PrepareMail load Text from this file, which replaces
    ''' the text given to the constructor; it also stops the signature from being appended.
    ''' </summary>
    Friend HTML_File As String = "" 'Шаблон письма при отправке HTML письма
    ''' <summary>
    ''' Requests an HTML body built directly from Text when no template file is given.
    ''' </summary>
    Friend IsHTML As Boolean = False 'Признак HTML письма (может быть и без вложений)

    'Основная функция подготовки сообщения электронной почты. Возвращает True при успешной подготовке
    Private Function PrepareMail(ByRef eMail As MailMessage, ByRef Enc As String) As Boolean
        ' Returns the message through eMail and the template's encoding name through Enc; any
        ' exception below is caught at the end and turned into ErrDetected/ErrorText with a False
        ' result.
        Try
            Dim MailInfo As Settings.MailAcc
            If IsTest Then
                MailInfo = _MailInfo
                AddToGoodURL(_MailInfo.SrvAdr)
            Else
                MailInfo = MyParams.MailInfo
                AddToGoodURL(MyParams.MailInfo.SrvAdr)
            End If

            ' An empty account or server address stops preparation before any client or message is
            ' created.
            If MailInfo.SrvAcc.Length = 0 Or MailInfo.SrvAdr.Length = 0 Then
                ErrorText = Strings(871)
                ErrDetected = True
                Return False
            End If

            'Обработка HTML файла шаблона
            If HTML_File.Length > 1 Then
                ' UTF-8 is the default; it is kept when the template declares no charset or
                ' declares one that GetEncoding rejects.
                Enc = "utf-8"
                Text = File.ReadAllText(HTML_File, System.Text.Encoding.UTF8)
                ' The search is case-sensitive, so only a lowercase "charset" is recognised, and
                ' only the first 50 characters from it are examined.
                Dim Pos As Integer = InStr(Text, "charset")
                If Pos > 0 Then
                    Dim TT As String = Mid(Text, Pos, 50).Replace(" ", "")
                    Dim Pos2 As Integer = InStr(1, TT, "charset=")
                    If Pos2 > 0 Then
                        Dim Pos3 As Integer = InStr(TT, Chr(34))
                        If Pos3 > 0 Then
                            ' TT starts with "charset=" (8 characters), so the value begins at
                            ' position 9 and ends before the first double quote. For example,
                            ' `charset=koi8-r">` gives Pos3 = 15 and Mid(TT, 9, 6) = "koi8-r".
                            Dim cp As String = Mid(TT, 9, Pos3 - 9)
                            Try
                                ' The file is read a second time with the declared encoding so
                                ' that non-UTF-8 templates decode correctly.
                                Text = File.ReadAllText(HTML_File, System.Text.Encoding.GetEncoding(cp))
                                Enc = cp
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If
            End If

            ' An empty port falls back to 25; port 25 then uses the host-only SmtpClient
            ' constructor, which connects on the default SMTP port.
            If MailInfo.SrvPort.Length = 0 Then MailInfo.SrvPort = 25

            Dim Mail_ As String = MailInfo.SrvAcc
            If MailInfo.SrvPort = 25 Then
                SmtpServer = New SmtpClient(MailInfo.SrvAdr.Trim(" "))
            Else
                SmtpServer = New SmtpClient(MailInfo.SrvAdr.Trim(" "), MailInfo.SrvPort)
            End If
            SmtpServer.UseDefaultCredentials = MailInfo.MailUseNTLM
            SmtpServer.DeliveryMethod = SmtpDeliveryMethod.Network
            ' The credentials take the account exactly as configured, because the domain
            ' completion below runs after this line and changes only the From address.
            If Not MailInfo.MailUseNTLM Then SmtpServer.Credentials = New System.Net.NetworkCredential(Mail_, MailInfo.SrvPass)
            SmtpServer.EnableSsl = MailInfo.UseSSL
            ' The timeout is in milliseconds, so 300000 allows five minutes for a send.
            SmtpServer.Timeout = 300000

            eMail = New MailMessage

            If Not Mail_.Contains("@") Then
                Dim tk() As String = MailInfo.SrvAdr.Split("."c)
                If tk.Length >= 2 Then Mail_ = Mail_ & "@" & tk(tk.Length - 2) & "." & tk(tk.Length - 1)
            End If

            eMail.From = New MailAddress(Mail_, MailInfo.SenderName)
            eMail.Priority = Net.Mail.MailPriority.High


            'Проверка адресов
            If ToAdr.Length > 0 Then 'если адрес задан, следует попробовать преобразовать адрес
                ' Entries are trimmed and anything of two characters or fewer is ignored, so empty
                ' entries from a trailing ";" are dropped. Addresses that MailAddressCollection
                ' rejects are logged and skipped instead of aborting the message.
                Dim tAr() As String = ToAdr.Split(";"c)
                If tAr.Length > 0 Then
                    For i As Byte = 0 To tAr.Length - 1
                        Dim tAdr As String = ""
                        tAdr = tAr(i).Trim
                        If tAdr.Length > 2 Then
                            Try
                                eMail.To.Add(tAdr)
                            Catch ex As Exception
                                ErrorToLog(ex, "Bad Email: " & tAdr, True, False, False)
                            End Try
                        End If
                    Next
                End If
            ElseIf Not IsNothing(User) Then
                ' The user's stored addresses are used only when ToAdr is empty, and they follow
                ' the same trimming and validation rules as ToAdr.
                Dim tAr() As String = User.PersonalInfo.Mail.Split(";"c)
                If tAr.Length > 0 Then
                    For i As Byte = 0 To tAr.Length - 1
                        Dim tAdr As String = ""
                        tAdr = tAr(i).Trim
                        If tAdr.Length > 2 Then
                            Try
                                eMail.To.Add(tAdr)
                            Catch ex As Exception
                                ErrorToLog(ex, "Bad Email: " & tAdr, True, False, False)
                            End Try
                        End If
                    Next
                End If
            End If

            ' With no valid recipient the method returns False without setting ErrDetected, so
            ' SendMail sends nothing and writes no log row.
            If eMail.To.Count = 0 Then Return False

            ' An empty Subject falls back to the account's default theme.
            eMail.Subject = Cp1251ToUTF8(If(Subject.Length = 0, MailInfo.Theme, Subject))

            ' RUS is kept as the signature language when no user is set.
            Dim cLang As User.BillingInfo.UserWEBlanguageInfo = User.BillingInfo.UserWEBlanguageInfo.RUS
            'Если задан пользователь то должна произойти замена символов в тексте сообщения
            If Not IsNothing(User) Then
                With User
                    Dim dtp As String = ProcessStopDate(User, Now)
                    ' pAy fills #PAYSIZE#, computed for the user's next tariff fee date from now.
                    Dim pAy As Single = GetRecomededPayFromDate(User, BG_Fee.GetNextTariffFeeDateFromDate(User, User.Billing.Tarif, Now), True, True, False, False, False, False, False)
                    ' The "#CASH#" replacement cannot touch "#CASH+#", because the "+" breaks the
                    ' match. INFORM1, INFORM2 and COMMENT1 to COMMENT4 have no # delimiters, so
                    ' they are replaced wherever those words occur in the text. Indexing IP_MAC(0)
                    ' needs at least one IP entry; otherwise the outer handler reports the
                    ' exception.
                    Text = Text.Replace("#USRLOGIN#", .Autorize.Login) _
                        .Replace("#USRPASS#", .Autorize.Pass) _
                        .Replace("#STOPDATE#", If(.ActiveState.DaysToStop2 = Nothing, .Billing.StopedDate.ToString, .ActiveState.DaysToStop2.ToString)) _
                        .Replace("#NAME#", .PersonalInfo.FIO2) _
                        .Replace("#CASH#", GetFormatedMoney(.Billing.Money)) _
                        .Replace("#CASH+#", GetFormatedMoney(.Billing.Money - .Billing.PrevMoney)) _
                        .Replace("#DAYS#", .ActiveState.DaysToStop3) _
                        .Replace("#CASHNAME#", MyParams.CurrencyName) _
                        .Replace("#CONTRACT#", .PersonalInfo.Contract) _
                        .Replace("#NEXTCASH#", GetNextCash3(User)) _
                        .Replace("#PAYSIZE#", pAy.ToString) _
                        .Replace("#IP#", .Autorize.IP_MAC(0).IP) _
                        .Replace("#NEXTFEE#", BG_Fee.GetNextTariffFeeDateFromDate(User, User.Billing.Tarif, Now)) _
                        .Replace("#RECOMMENDED_PAY#", Math.Round(GetNextCash(User), 2, MidpointRounding.AwayFromZero)) _
                        .Replace("#RECOMMENDED_PAY#", Math.Round(GetNextCash(User), 2, MidpointRounding.AwayFromZero)) _
                        .Replace("#CLIENT#", .Autorize.Client) _
                        .Replace("INFORM1", .PersonalInfo.Inform) _
                        .Replace("INFORM2", .PersonalInfo.Inform2) _
                        .Replace("COMMENT1", .PersonalInfo.Comments) _
                        .Replace("COMMENT2", .PersonalInfo.Comments2) _
                        .Replace("COMMENT3", .PersonalInfo.Comments3) _
                        .Replace("COMMENT4", .PersonalInfo.Comments4) _
                        .Replace("#PAY_DAY#", BG_Fee.GetRealNextFeeDate(User).Day)

                    ' Entry 0 has already filled #IP#; the following entries fill numbered tags.
                    ' With three entries, #IP1# and #IP2# are replaced.
                    For i As Integer = 1 To .Autorize.IP_MAC.Count - 1
                        Text = Text.Replace("#IP" & i & "#", .Autorize.IP_MAC(i).IP)
                    Next
                    cLang = .Billing.UserWEBlanguage
                End With
            End If

            ' The signature is added to Text before Body is set. It reaches the body, the logged
            ' text and, for IsHTML without a template file, the HTML view built in SendMail2.
            If MyParams.SMSInformer.Signature(cLang).Length > 0 And HTML_File.Length = 0 Then Text &= NewLineConst & MyParams.SMSInformer.Signature(cLang)

            ' For HTML mail SendMail2 later clears this body and replaces it with alternate views
            ' built from Text.
            eMail.Body = Cp1251ToUTF8(Text)

            If AttachFile.Count > 0 Then
                'Выполнение присоединения файлов
                For Each oFile As String In AttachFile
                    If File.Exists(oFile) Then
                        eMail.Attachments.Add(New System.Net.Mail.Attachment(oFile))
                    End If
                Next
            End If

            eMail.DeliveryNotificationOptions = Net.Mail.DeliveryNotificationOptions.OnFailure

            Try
                ' The protocol setting applies to the whole process, not just this client; a
                ' failure to set it is ignored so that sending can still proceed.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls
            Catch ex As Exception

            End Try

            Return True
        Catch ex As Exception
            ErrDetected = True
            ErrorText = ex.Message
            ErrorToLog(ex, "", True, False, False)
            Return False
        End Try
    End Function

    'Процедура отправки
    Friend Sub SendMail() 'Сама отправка сообщения

        ' Set only after Send returns, so failed sends and messages PrepareMail rejected are never
        ' written to the mails table.
        Dim NeedLog As Boolean = False

        Try

            ' When NO_MAIL is set, nothing is prepared, sent or logged.
            If NO_MAIL Then Exit Sub

            Dim eMail As MailMessage = Nothing
            Dim tEnc As String = ""

            ' PrepareMail must run first because it creates both eMail and SmtpServer, which the
            ' code below uses.
            If PrepareMail(eMail, tEnc) Then
                If eMail.To.Count = 0 Then Exit Sub

                If HTML_File.Length > 1 Or IsHTML Then
                    SendMail2(tEnc, eMail)
                    ' Both flags are cleared so that a later SendMail on the same instance builds
                    ' a plain message unless they are set again.
                    HTML_File = ""
                    IsHTML = False
                End If

                SmtpServer.Send(eMail)
                SmtpServer.Dispose()

                SmtpServer = Nothing

                NeedLog = True

                eMail.Dispose()
                ' Deletion errors fall into the handler below after NeedLog is already True, so
                ' the log row then records that error instead of "OK".
                If DeleteAttachAfterSend Then
                    For Each oFile As String In AttachFile
                        File.Delete(oFile)
                    Next
                End If
            End If
        Catch ex As Exception
            ErrDetected = True
            ErrorText = ex.Message
            ErrorToLog(ex, "", True, Yell, False)
        End Try

        Try
            If NeedLog Then
                Dim _user_name As String = "", xUserGUID As Long = 0
                If Not IsNothing(User) Then _user_name = User.Autorize.Client : xUserGUID = User.Autorize.ShortGUID
                ' The row stores ToAdr as written, so it is empty when the recipients came from
                ' User. Newlines in the final Text become spaces, and srvret holds "OK" or the
                ' first 254 characters of ErrorText.
                AddToSQLStack("INSERT INTO `mails` " & _
                            "(`user_name`,`email`,`mailtime`,`mailtext`,`srvret`, `user_guid`) " & _
                            "VALUES ('" & _
                            EscapeString(_user_name) & "','" & _
                            EscapeString(ToAdr) & "','" & _
                            Now.ToString("yyyy-MM-dd HH:mm:ss") & "','" & _
                            EscapeString(Text).Replace(NewLineConst, (" ")) & "','" & _
                            EscapeString(If(ErrDetected, Mid(ErrorText, 1, 254), "OK")) & "','" & _
                            (xUserGUID) & "');", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            End If
        Catch ex3 As Exception

        End Try
    End Sub

    'Подготовка HTML представлений сообщения
    Private Sub SendMail2(ByVal Enc As String, ByVal eMail As System.Net.Mail.MailMessage)

        ' With a template, each local file referenced by an img, a stylesheet link or a script tag
        ' becomes a LinkedResource, and the HTML is rewritten to point at it through a cid: link.
        ' Without a template, Text alone becomes the HTML view.
        Try
            If HTML_File.Length > 0 Then
                Dim LinkRes As New List(Of LinkedResource)
                ' Извлечение ссылок для контентов(мест в тексте например картинки)
                Dim BundleImg As List(Of String) = GetImagesFromHTML()
                Dim BundleCSS As List(Of String) = GetCSSFromHTML()
                Dim BundleScript As List(Of String) = GetScriptFromHTML()
                BundleImg.AddRange(BundleCSS)
                BundleImg.AddRange(BundleScript)

                Dim HTMLFilePathOnly As String = Path.GetDirectoryName(HTML_File)
                ' The counter advances only for files that are actually embedded, so content ids
                ' stay consecutive: the first two existing files get EmbeddedContent_1 and
                ' EmbeddedContent_2.
                Dim cit As Integer = 1
                For Each iLink As String In BundleImg
                    Dim Attach_Type As String
                    ' ".jpeg" and any other unlisted extension fall through to image/png.
                    Select Case Path.GetExtension(iLink).ToLower
                        Case ".jpg" : Attach_Type = "image/jpeg"
                        Case ".tiff" : Attach_Type = "image/tiff"
                        Case ".gif" : Attach_Type = "image/gif"
                        Case ".png" : Attach_Type = "image/png"
                        Case ".css" : Attach_Type = "text/css"
                        Case ".js" : Attach_Type = "text/javascript"
                        Case Else : Attach_Type = "image/png"
                    End Select
                    ' Links are resolved relative to the template's folder, and doubled separators
                    ' are collapsed before the existence check.
                    Dim ComPa As String = PreparePath((HTMLFilePathOnly & "\" & iLink).Replace("\\", "\").Replace("//", "/"))
                    ' A remote or missing file stays a plain link in the HTML view.
                    If Not File.Exists(ComPa) Then Continue For
                    Dim Res As New LinkedResource(ComPa, Attach_Type)
                    Res.ContentId = "EmbeddedContent_" & cit
                    Res.ContentType.MediaType = Attach_Type
                    Res.TransferEncoding = Net.Mime.TransferEncoding.Base64
                    Res.ContentType.Name = Res.ContentId
                    Res.ContentLink = New Uri("cid:" & Res.ContentId)
                    ' Every occurrence of the link in Text is replaced, so the HTML view built
                    ' below references the embedded part rather than the file path.
                    Text = Text.Replace(iLink, "cid:" & Res.ContentId)
                    LinkRes.Add(Res)

                    cit += 1
                Next

                Dim _Html_Text As AlternateView = AlternateView.CreateAlternateViewFromString(Text, System.Text.Encoding.UTF8, "text/html")
                For Each oRes_T As LinkedResource In LinkRes
                    _Html_Text.LinkedResources.Add(oRes_T)
                Next

                ' The non-greedy pattern removes each tag separately, so "<b>Hi</b>" becomes "Hi";
                ' entities and line breaks are left as they are.
                Dim Plain_Text As String = System.Text.RegularExpressions.Regex.Replace(Text, "<[^>]+?>", String.Empty) 'Содержит текст без тэгов
                Dim Plain_View As AlternateView = AlternateView.CreateAlternateViewFromString(Plain_Text, System.Text.Encoding.UTF8, "text/plain")

                eMail.AlternateViews.Add(_Html_Text)
                eMail.AlternateViews.Add(Plain_View)
            Else
                Dim _Html_Text As AlternateView = AlternateView.CreateAlternateViewFromString(Text, System.Text.Encoding.UTF8, "text/html")
                eMail.AlternateViews.Add(_Html_Text)
            End If
            eMail.IsBodyHtml = True
            ' The body is emptied because the alternate views now carry the content.
            eMail.Body = ""
        Catch ex As Exception
            ErrDetected = True
            ErrorText = ex.Message
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    'Выдать список файлов стилей в HTML теле
    Private Function GetCSSFromHTML() As List(Of String)
        Dim Bundle As New List(Of String)

        Try
            Dim lText As String = Text.ToLower

            ' Matches a type="text/css" attribute; a <style> block carries no href and so fails
            ' the check below.
            Dim C As Integer = InStr(lText, "text/css") 'Ищем маркер для стилей

            While C > 0
                Dim CM As Integer = C
                ' Backs up to the "<" that opens the tag containing the marker, so the href search
                ' covers the whole tag.
                C = InStrRev(lText, "<", C) 'Начало тела тэга
                If C > 0 Then
                    Dim C2 As Integer = InStr(C, lText, "href") 'Ищем признак источника
                    ' The href counts only if it comes before the first ">" after the tag start,
                    ' which keeps the match inside the same tag.
                    If C2 > 0 And C2 < InStr(C, lText, ">") Then
                        Dim IsNextSimv As Boolean = False
                        Dim Pos As Integer = 0
                        ' lText(n) is zero-based while C2 comes from the one-based InStr, so the
                        ' scan starts at the character after "h". It looks at most 256 characters
                        ' ahead and needs an "=" before any ">" or double quote.
                        For n As Integer = C2 To C2 + 255
                            If lText.Length > n Then
                                If lText(n) = "=" Then
                                    IsNextSimv = True
                                    Pos = n + 1
                                    Exit For
                                ElseIf lText(n) = ">" Or lText(n) = """" Then
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        Next

                        If IsNextSimv Then
                            Dim Ksav As Integer = 0
                            Dim OldKPos As Integer = 0
                            For n As Integer = C2 To C2 + 255
                                If lText.Length > n Then
                                    If lText(n) = """" Or lText(n) = "'" Then
                                        Ksav += 1
                                        If Ksav = 1 Then
                                            OldKPos = n
                                        Else
                                            ' OldKPos is the zero-based index of the opening
                                            ' quote, so Mid starts at OldKPos + 2 and takes the
                                            ' characters between the quotes. For `href="s.css"`
                                            ' with the quotes at indices 15 and 21, this gives
                                            ' Mid(Text, 17, 5) = "s.css", in the original letter
                                            ' case.
                                            Dim tp As String = Mid(Text, OldKPos + 2, n - OldKPos - 1)
                                            Bundle.Add(tp)
                                            Exit For
                                        End If
                                    End If
                                Else
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
                ' Searching again from just past the marker skips the marker that was just
                ' handled.
                C = InStr(CM + 1, lText, "text/css") 'Ищем маркер для стилей
            End While
        Catch ex As Exception
            ' A parsing failure is logged and whatever was collected so far is still returned.
            ErrorToLog(ex, "", False, False, False)
        End Try

        Return Bundle
    End Function

    'Выдать список скриптов в HTML теле
    Private Function GetScriptFromHTML() As List(Of String)
        Dim Bundle As New List(Of String)

        Try
            Dim lText As String = Text.ToLower

            ' The marker needs a trailing space, so "<script>" without attributes is never
            ' matched.
            Dim C As Integer = InStr(lText, "<script ") 'Ищем маркер для скриптов

            While C > 0
                ' Uses the same "=" check and quote extraction as GetCSSFromHTML, starting from
                ' the first "src" after the tag start.
                Dim C2 As Integer = InStr(C, lText, "src") 'Ищем признак источника
                If C2 > 0 Then
                    Dim IsNextSimv As Boolean = False
                    Dim Pos As Integer = 0
                    For n As Integer = C2 To C2 + 255
                        If lText.Length > n Then
                            If lText(n) = "=" Then
                                IsNextSimv = True
                                Pos = n + 1
                                Exit For
                            ElseIf lText(n) = ">" Or lText(n) = """" Then
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    Next

                    If IsNextSimv Then
                        Dim Ksav As Integer = 0
                        Dim OldKPos As Integer = 0
                        For n As Integer = C2 To C2 + 255
                            If lText.Length > n Then
                                If lText(n) = """" Or lText(n) = "'" Then
                                    Ksav += 1
                                    If Ksav = 1 Then
                                        OldKPos = n
                                    Else
                                        Dim tp As String = Mid(Text, OldKPos + 2, n - OldKPos - 1)
                                        Bundle.Add(tp)
                                        Exit For
                                    End If
                                End If
                            Else
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Searching again from one position past the last match moves on to the next
                ' script tag.
                C = InStr(C + 1, lText, "<script ") 'Ищем маркер для скриптов
            End While
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Return Bundle
    End Function

    'Выдать список изображений в HTML теле
    Private Function GetImagesFromHTML() As List(Of String)
        Dim Bundle As New List(Of String)

        Try
            Dim lText As String = Text.ToLower

            Dim C As Integer = InStr(lText, "<img ") 'Ищем маркер для изображений

            While C > 0
                ' Uses the same "=" check and quote extraction as GetCSSFromHTML, starting from
                ' the first "src" after "<img ".
                Dim C2 As Integer = InStr(C, lText, "src") 'Ищем признак источника
                If C2 > 0 Then
                    Dim IsNextSimv As Boolean = False
                    Dim Pos As Integer = 0
                    For n As Integer = C2 To C2 + 255
                        If lText.Length > n Then
                            If lText(n) = "=" Then
                                IsNextSimv = True
                                Pos = n + 1
                                Exit For
                            ElseIf lText(n) = ">" Or lText(n) = """" Then
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    Next

                    If IsNextSimv Then
                        Dim Ksav As Integer = 0
                        Dim OldKPos As Integer = 0
                        For n As Integer = C2 To C2 + 255
                            If lText.Length > n Then
                                If lText(n) = """" Or lText(n) = "'" Then
                                    Ksav += 1
                                    If Ksav = 1 Then
                                        OldKPos = n
                                    Else
                                        Dim tp As String = Mid(Text, OldKPos + 2, n - OldKPos - 1)
                                        Bundle.Add(tp)
                                        Exit For
                                    End If
                                End If
                            Else
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Searching again from one position past the last match moves on to the next img
                ' tag.
                C = InStr(C + 1, lText, "<img ") 'Ищем маркер для изображений
            End While
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Return Bundle
    End Function

    ''' <summary>
    ''' Sets only the recipient, the text and the user; the caller sets the subject, attachments,
    ''' HTML and test options on the fields before calling SendMail.
    ''' </summary>
    Public Sub New(ByVal ToAdr_ As String, ByVal Text_ As String, ByVal User_ As User)
        ToAdr = ToAdr_
        Text = Text_
        User = User_
    End Sub

End Class
End Namespace
