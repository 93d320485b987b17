' Reports licensing and runtime health to a connected terminal, and sends logged-in terminals the
' plugin list. SendActivationInfo works out two live fault flags and a purchase-update flag, then
' sends everything as one ACTIVATION_INFO array. SendPlugins wraps each plugin's XML in a Plugins
' element and sends it as PLUGINS_LIST. Both log any exception through ErrorToLog rather than
' letting it propagate.
Imports System.Net.Sockets
Imports System.Text
Imports System.Security.Cryptography
Imports MySql.Data.MySqlClient
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports Renci.SshNet
Imports Renci.SshNet.Sftp
Imports System.Web.UI
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Security.Cryptography.X509Certificates
Imports System.EventArgs
Imports System.Net.Mail
Imports System.Text.Encoding
Imports Ionic.Zip
Imports System.Net.NetworkInformation
Imports System.IO.Ports
Imports System.Security.Cryptography.Pkcs
Imports System.Security.AccessControl
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography.RSAEncryptionPadding
Imports System.Security.Cryptography.SHA1
Imports System.IO.Compression
Imports System.Web
Imports Newtonsoft.Json
Imports System.Runtime.Serialization.Json
Imports System.Threading.Thread
Imports Microsoft.VisualBasic.CommandLineParser.Arguments
Imports OpenPop.Mime
Imports MySqlConnector
Imports System.Reflection.MethodBase

Namespace ZentaLia
Partial Class ServiceBG

    Sub SendActivationInfo(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try

            ' Becomes true if any connection entry uses source 2 and no flow has arrived for over
            ' 60 seconds. The time check does not depend on i, so a single matching entry is
            ' enough. Example: 75 seconds since LastFlowRecieved plus one entry with value 2 sets
            ' it.
            Dim WithBadFlowCloc As Boolean = False
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1 'проверяем наличие сбоя/потери потока, больше 1 мин
                If MyParams.ConnectParams(i).GetTrafficAndSpeedFrom = 2 Then 'только для Радиус тралика
                    If (Now - LastFlowRecieved).TotalSeconds > 60 Then     'только для Радиус тралика
                        WithBadFlowCloc = True
                        Exit For  'только для Радиус тралика
                    End If  'только для Радиус тралика
                End If  'только для Радиус тралика
            Next
            ' Counts as a lost MikroTik link once SMSsendErrors reaches 10; at 9 it is still
            ' false.
            Dim MikroWithBadConnection As Boolean = (MyParams.SMSsendErrors >= 10)  'если нет связи с микротиком, дальше рвемся бестолку

            ' Only computed when both activation and the license check pass; otherwise forced
            ' false. The result goes into a class-level field, so it outlives this call.
            If MyParams.Activation.NoProblem And DevEngine.LicenseChecked Then
                ' True only when the date part of Magic_Date is later than the date derived from
                ' GLOBAL_M.
                NeedInformAboutPurchaseUpdates = Date.Compare(MyParams.Magic_Date.Date, DaysFromUNIXtime(GLOBAL_M)) > 0
            Else
                NeedInformAboutPurchaseUpdates = False
            End If
            ' Prefers AutorizedID and falls back to AutorizedID2 when the first is empty.
            Dim SerialToSend As String = If(DevEngine.AutorizedID.Length > 0, DevEngine.AutorizedID, DevEngine.AutorizedID2)
            ' Fields are identified only by their position in this array. Reordering or inserting
            ' an item shifts every later field for the receiver. The two empty strings and the
            ' constant 1.2 hold fixed slots. Dates are sent through DateToBinary, and the final
            ' element is the number of lost payments.
            Send(ConnectedTerminal, "ACTIVATION_INFO", {SerialToSend, DevEngine.AutorizedLogin,
                                                   Int(DevEngine.ActivatedOnUSB),
                                                   MyParams.Activation.USR_LIM,
                                                   MyParams.Activation.ETALON_USR_LIM,
                                                   Int(MyParams.Activation.NoProblem),
                                                   Int(MyParams.Activation.NoProblemPayEngine),
                                                                                        "",
                                                                                        "",
                                                   Int(MyParams.Activation.NoProblemTV),
                                                   Int(MyParams.Activation.NoProblemMikroEXPORT),
                                                   Int(IsActTest),
                                                   DateToBinary(EndLicDate),
                                                   Int(MyParams.BadHostError),
                                                   Int(MyParams.DB_UnknownColumError),
                                                   Int(WithBadFlowCloc),
                                                   Int(MikroWithBadConnection),
                                                   Int(MyParams.SaveWEBConfError),
                                                   Int(SaveCFG_Error),
                                                   Int(NeedInformAboutPurchaseUpdates),
                                                   GLOBAL_M,
                                                   Int(MyParams.WEB_OLD_ALLERT),
                                                   1.2,
                                                   MyParams.RefreshTime,
                                                   Int(MyParams.Activation.NoProblemSoft),
                                                   Int(MyParams.Activation.NoProblemStock),
                                                   Int(DevEngine.LicenseChecked),
                                                   DateToBinary(MyParams.Activation.StopDate),
                                                   Int(MyParams.GoodHostError),
                                                   MyParams.Activation.Login,
                                                   Int(IntegrityCheckFiled),
                                                   IntegrityBadFile,
                                                   MyParams.LostPayments.Count})

        Catch ex As Exception
            ' A failure anywhere above means no ACTIVATION_INFO is sent for this call.
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the plugin list as a single XML string.
    ''' </summary>
    Sub SendPlugins(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            ' Terminals that have not logged in get nothing.
            If Not ConnectedTerminal.GoodLogin Then Exit Sub
            ' API_Engine connections are skipped, so only the main program receives the list.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub 'только с основной программы принимаем всегда!

            Dim Plugist = New StringBuilder
            Plugist.Append("<Plugins>")
            ' The loop bound is evaluated once. The inner check skips indexes that no longer exist
            ' if PluginsList shrinks while the loop runs.
            For ff = 0 To PluginsList.Count - 1
                If ff < PluginsList.Count Then Plugist.Append(SLC3.GetPluginXMLstring(PluginsList(ff)))
            Next
            ' With no plugins, the payload is just an empty Plugins element.
            Plugist.Append("</Plugins>")
            Send(ConnectedTerminal, "PLUGINS_LIST", {Plugist.ToString})
        Catch ex As Exception
            ' Errors are logged only, so the terminal receives no reply for this request.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
