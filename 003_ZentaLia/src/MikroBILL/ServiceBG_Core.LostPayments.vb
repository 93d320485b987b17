Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Renci.SshNet
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Пересылает в WEB список неопределенных платежей в виде XML
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    Friend Sub Service_GET_LOST_PAYMENTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String)
        Try
            Dim response As New Text.StringBuilder
            response.Append("<PaymentItems>")
            For Each LPay As Settings.PaymentInfo In MyParams.LostPayments
                response.Append(SLC3.GetPaymentXMLstring(LPay))
            Next
            response.Append("</PaymentItems>")
            SBG.Send(ConnectedTerminal, "LOST_PAYMENTS_LIST", New String() {response.ToString()})
            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1)})
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Проводит неопределенные платежи
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="MyCommand"></param>
    Friend Sub Service_PROCESS_LOST_PAYMENTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, MyCommand() As String)
        Try
            For i = 1 To MyCommand.Length - 1
                If IsNumeric(MyCommand(i)) Then
                    Dim LPay As Settings.PaymentInfo = FindIndexCore.GetLostPayments(MyCommand(i))
                    If Not IsNothing(LPay) Then
                        Dim UnKnownUser As User = FindIndexCore.FindUSRindexFromShortGUID(LPay.Usr, 0, Nothing, -1)
                        If Not IsNothing(UnKnownUser) Then
                            Dim UserCash As Single = LPay.PaySize
                            Dim PaymentType As Integer = 3
                            Dim PID As String = CInt(LPay.From)
                            Dim PayComment As String = LPay.Comment
                            SendMoneyOfDay(UnKnownUser)
                            WaitNewCash(UnKnownUser)
                            If IsPromisedPay(UnKnownUser, 0, False, False) Then
                                UnKnownUser.Billing.PayedAfterDelayedFee += UserCash
                            End If
                            Dim pblnc As Single = Math.Round(CDec(UnKnownUser.Billing.Money) + CDec(UserCash), 2, MidpointRounding.AwayFromZero)
                            Dim EvDate As Date = Now
                            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`," & _
                                          "`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" &
                                          UnKnownUser.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(EvDate) &
                                          "', '" & UserCash.ToString.Replace(",", ".") & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(PayComment) & "','" & Math.Round(CDec(pblnc), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") &
                                          "','" & EscapeString(UnKnownUser.Autorize.ShortGUID) & "'," & PaymentType & ", '" & PID & "', " & 0 & ", '" & UserCash.ToString.Replace(",", ".") & "', '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, _
                                          New ReceiptObjectInfo(UnKnownUser, EvDate, UserCash, PayComment, UnKnownUser.PersonalInfo.MyVAT))
                            UnKnownUser.Billing.Money = pblnc
                            MyParams.LostPayments.Remove(LPay)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Удяляет неопределенные платежи
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="MyCommand"></param>
    Friend Sub Service_REMOVE_LOST_PAYMENTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, MyCommand() As String)
        Try
            For i = 1 To MyCommand.Length - 1
                If IsNumeric(MyCommand(i)) Then
                    Dim LPay As Settings.PaymentInfo = FindIndexCore.GetLostPayments(MyCommand(i))
                    If Not IsNothing(LPay) Then
                        MyParams.LostPayments.Remove(LPay)
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
