' Sends a templated email to each user named after the template in a script call. Users are looked
' up among active or removed accounts, depending on the script engine's trigger. Each message's
' HTML body comes from the template's file under the configured path.
Imports System.IO
Imports MikroBILL.DialerAttr
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ApiCore
    '----------------------------------------------------------------------------
    Friend Function API_SendMail2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        ' A template name plus at least one user is needed; otherwise the function returns False.
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                ' One pass of each trim, so ` "welcome" ` loses its spaces, then its quotes,
                ' leaving welcome.
                Dim templeateName As String = Params(0).Trim(" "c).Trim(""""c)
                For i As Integer = 1 To Params.Length - 1
                    Dim USR As User = Nothing
                    ' When the engine runs from the remove-user trigger, users are looked up among
                    ' removed accounts instead.
                    If SE.FromRemoveUserTrigger = False Then
                        Dim UsrT As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If IsNothing(UsrT) = False Then USR = UsrT
                    Else
                        Dim UsrT As User = FindRemovedUSRindex2(Params(i).Trim(" "c).Trim(""""c), -1)
                        If IsNothing(UsrT) = False Then USR = UsrT
                    End If
                    ' A user who is not found, or whose mail is shorter than four characters, is
                    ' skipped without error.
                    If IsNothing(USR) = False AndAlso USR.PersonalInfo.Mail.Length > 3 Then
                        Dim Mail2 As New Mail(USR.PersonalInfo.Mail, templeateName, USR)
                        Dim templatePath As String = ""
                        Dim templateinfo As Settings.WEB_Template_Info = FindWEBTemplateByName(templeateName)
                        If IsNothing(templateinfo) = False Then
                            If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then
                                templatePath = PreparePath(MyParams.WEBFolder + "files\templates\for_clients\" + templateinfo.FileName)
                            Else
                                templatePath = PreparePath(ConfPath + "\templates\for_clients\" + templateinfo.FileName)
                            End If
                        End If
                        ' An unknown template name still sends a mail, with this plain-text notice
                        ' as its body.
                        If templatePath.Length = 0 Then
                            Mail2.Text = "Template file not found!"
                        Else
                            Mail2.IsHTML = True
                            Mail2.HTML_File = templatePath
                        End If
                        Mail2.Subject = MyParams.PortalName
                        Mail2.SendMail()
                    End If
                Next
                ' True is returned even if no mail was sent, and it becomes the String result.
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    '----------------------------------------------------------------------------
End Module
End Namespace
