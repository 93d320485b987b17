' Stores KIT online payment settings from a command into MyParams for Administration cashiers,
' then marks them for sync and rewrites the web config.
Imports System.Drawing
Imports System.Net.Mail
Imports Newtonsoft
Imports System.Drawing.Printing
Imports System.Security.Principal
Imports System.Net.Sockets
Imports System.Text
Imports System.Net.Mime.MediaTypeNames
Imports MikroTikService

Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "Служебные методы"
#Region "Настройки"

    ''' <summary>
    ''' Reads MyCommand(1) to MyCommand(4); a shorter array throws midway, leaving earlier fields
    ''' already changed.
    ''' </summary>
    Friend Sub Service_SET_KITONLINE_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' No cashier or no Administration permission means nothing changes and nothing is
            ' logged.
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseKITonline = MyCommand(1)
                        .KITonlineLogs = MyCommand(2)

                        .KITonline_SMSafterPay = MyCommand(3)
                        .KITonline_SMSafterPayText = MyCommand(4)

                        .NeedToSync_Config_Online_Payments = True
                        NeedToUpdate_Params = True
                        WriteWEBConfig(True)

                    End With
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown.
            ErrorToLog(ex)
        End Try
    End Sub

#End Region

#End Region

End Module
End Namespace
