' Builds and sends two status messages to a connected terminal: an activation report and a plugin
' list. The activation report gathers license, error and derived flags into one positional array
' sent as ACTIVATION_INFO. The plugin list wraps each plugin's XML string in a Plugins element and
' sends it as PLUGINS_LIST. Both methods log and swallow any exception, so a failure sends
' nothing.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Media
Imports ZentaLia.SettingsOBJ
Imports SettingsOBJ.Settings
Namespace ZentaLia
Partial Friend Class ServiceBG

    Sub SendActivationInfo(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            'Перевірка чи надходять трафік і швидкість
            Dim HaveErrors As Boolean = False
            ' HaveErrors is set as soon as any connection takes traffic via SNMP_V2 while the
            ' shared LastFlowRecieved is more than 60 seconds old; for example, 61 seconds flags
            ' it and 60 does not.
            For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If MyParams.ConnectParams(i).GetTrafficAndSpeedFrom = Settings.ConnectSettingsInfo.FlowProtocol.SNMP_V2 Then
                    If (Now - LastFlowRecieved).TotalSeconds > 60 Then HaveErrors = True : Exit For
                End If
            Next
            ' The SMS error flag turns on at 10 failed sends; 9 leaves it clear.
            Dim SMSerror As Boolean = MyParams.SMSsendErrors >= 10
            ' The purchase-update notice is possible only with a problem-free activation and a
            ' checked license; it compares Magic_Date's day with the day derived from GLOBAL_M.
            If MyParams.Activation.NoProblem And DevEngine.LicenseChecked Then
                NeedInformAboutPurchaseUpdates = MyParams.Magic_Date.Date > DaysFromUNIXtime(GLOBAL_M)
            Else
                NeedInformAboutPurchaseUpdates = False
            End If
            ' AutorizedID2 is sent when AutorizedID is empty.
            Dim mes As String = If(DevEngine.AutorizedID.Length > 0, DevEngine.AutorizedID, DevEngine.AutorizedID2)
            ' The receiver reads values by position, so adding or reordering an element shifts
            ' every later field.
            Send(ConnectedTerminal, "ACTIVATION_INFO",
                 {mes, DevEngine.AutorizedLogin, Int(DevEngine.ActivatedOnUSB),
                 MyParams.Activation.USR_LIM, MyParams.Activation.ETALON_USR_LIM,
                 Int(MyParams.Activation.NoProblem), Int(MyParams.Activation.NoProblemPayEngine),
                 "", "", Int(MyParams.Activation.NoProblemTV), Int(MyParams.Activation.NoProblemMikroEXPORT), Int(IsActTest), DateToBinary(EndLicDate),
                 Int(MyParams.BadHostError), Int(MyParams.DB_UnknownColumError),
                 Int(HaveErrors), Int(SMSerror), Int(MyParams.SaveWEBConfError), Int(SaveCFG_Error),
                 Int(NeedInformAboutPurchaseUpdates), GLOBAL_M, Int(MyParams.WEB_OLD_ALLERT),
                 1.2, MyParams.RefreshTime, Int(MyParams.Activation.NoProblemSoft),
                 Int(MyParams.Activation.NoProblemStock),
                 Int(DevEngine.LicenseChecked),
                 DateToBinary(MyParams.Activation.StopDate), Int(MyParams.GoodHostError), MyParams.Activation.Login, Int(IntegrityCheckFiled), IntegrityBadFile},
                 False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Sub SendPlugins(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            ' Only logged-in terminals that are not API_Engine connections get the plugin list.
            If ConnectedTerminal.GoodLogin = False Then Exit Sub
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim sb As New Text.StringBuilder
            sb.Append("<Plugins>")
            For Each pl As Plugin In PluginsList
                sb.Append(SLC3.GetPluginXMLstring(pl))
            Next
            sb.Append("</Plugins>")
            Send(ConnectedTerminal, "PLUGINS_LIST", {sb.ToString}, False)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
