' Each function turns one settings or user object into the text of a single XML element whose
' fields are all attributes. It writes with an XmlTextWriter into a MemoryStream using the shared
' Enc encoding, flushes, rewinds, and reads the bytes back as a string. All functions except
' GetFileXMLstring return the element prefixed with four spaces. Lists are joined with "||"
' separators. Any exception is passed to ErrorToLog and the caller gets an empty string.
' GetUserXMLstring takes its field text from SLC.GetUSRString and decides from the connected
' terminal whether personal details are included.
Option Strict Off
Option Explicit On


Imports System.IO
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Text
Imports Renci.SshNet
Imports Renci.SshNet.Sftp
Imports System.Xml
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports ZentaLia.Core_Base
Imports ZentaLia.new_userslist_settings
Imports ZentaLia.Settings
Imports ZentaLia.TikAPI

Namespace ZentaLia
Partial Class SaveLoadCore3

    ''' <summary>
    ''' OnlyListName only blanks the IPs attribute; name, GUID, traffic counters and links are still
    ''' written.
    ''' </summary>
    Friend Function GetLanListXMLstring(ByVal LanList As Settings.LanListInfo, Optional ByVal OnlyListName As Boolean = False) As String
        Try
            Dim MS As New MemoryStream
            Dim XmlTW As New XmlTextWriter(MS, Enc)
            Dim sb As New Text.StringBuilder
            ' Each linked id is followed by "||" and the trailing pipes are trimmed at the end, so
            ' ids 5 and 12 give "5||12||" and then "5||12"; an empty list gives an empty
            ' attribute.
            For Each A As Long In LanList.LinkedToTik
                sb.Append(CStr(A) & "||")
            Next
            XmlTW.WriteStartElement("LanItem")
            XmlTW.WriteAttributeString("LanName", LanList.Name)
            XmlTW.WriteAttributeString("GUID", LanList.GUID)
            XmlTW.WriteAttributeString("IPs", If(OnlyListName, "", LanList.LanText))
            ' Boolean flags go through Int, so they are written as numbers rather than as
            ' True/False text, and readers must parse them that way.
            XmlTW.WriteAttributeString("NoWriteFlow", Int(LanList.NoWriteFlow))
            XmlTW.WriteAttributeString("Depth", LanList.Depth)
            XmlTW.WriteAttributeString("UseTrafCost", Int(LanList.UseTrafCost))

            XmlTW.WriteAttributeString("TrafCostCorrectionRx", LanList.TrafCostCorrectionRx)
            XmlTW.WriteAttributeString("TrafCostCorrectionTx", LanList.TrafCostCorrectionTx)

            XmlTW.WriteAttributeString("RxTrafCorrection", LanList.RxTrafCorrection)
            XmlTW.WriteAttributeString("TxTrafCorrection", LanList.TxTrafCorrection)

            XmlTW.WriteAttributeString("CurDayTraffic", LanList.CurDayTraffic)
            XmlTW.WriteAttributeString("CurMonthTraffic", LanList.CurMonthTraffic)
            XmlTW.WriteAttributeString("Traffic", LanList.Traffic)

            XmlTW.WriteAttributeString("CurDayTrafficOut", LanList.CurDayTrafficOut)
            XmlTW.WriteAttributeString("CurMonthTrafficOut", LanList.CurMonthTrafficOut)
            XmlTW.WriteAttributeString("TrafficOut", LanList.TrafficOut)

            ' TrimEnd removes every trailing '|' character, not just the last separator pair.
            XmlTW.WriteAttributeString("LinkedToTik", sb.ToString.TrimEnd("|"))

            XmlTW.WriteEndElement()
            ' Flush must come before reading, or the writer's buffered output would not yet be in
            ' the MemoryStream.
            XmlTW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            ' Rewinding is needed because the writer left the position at the end; without it
            ' ReadToEnd would return nothing.
            MS.Position = 0
            Dim X As String = ""
            ' The returned element carries a four-space indent in front of the XML text.
            X = "    " & SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return X
        Catch ex As Exception
            ' Errors are logged and turned into an empty string, so callers see "" both for
            ' failures and for nothing written.
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' FileData is written as one attribute value; unlike the other functions the result has no
    ''' leading indent.
    ''' </summary>
    Friend Function GetFileXMLstring(ByVal FileData As String) As String
        Try
            Dim MS As New MemoryStream
            Dim XmlTW As New XmlTextWriter(MS, Enc)
            XmlTW.WriteStartElement("FileItem")
            XmlTW.WriteAttributeString("FileData", FileData)

            XmlTW.WriteEndElement()
            XmlTW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            MS.Position = 0
            Dim X As String = SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return X
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    Friend Function GetSpeedTestXMLstring(ByVal SpeedTest As Settings.SpeedTestInfo) As String
        Try
            Dim MS As New MemoryStream
            Dim XmlTW As New XmlTextWriter(MS, Enc)
            XmlTW.WriteStartElement("SpeedTestItem")

            XmlTW.WriteAttributeString("Name", SpeedTest.Name)
            XmlTW.WriteAttributeString("GUID", SpeedTest.GUID)
            ' SpeedTestSize is written as its integer value via CInt.
            XmlTW.WriteAttributeString("SpeedTestSize", CInt(SpeedTest.SpeedTestSize))
            XmlTW.WriteAttributeString("URL", SpeedTest.URL)

            XmlTW.WriteEndElement()
            XmlTW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            MS.Position = 0
            Dim X As String = ""
            X = "    " & SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return X
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    Friend Function GetBinaryDataXMLstring(ByVal BinaryData As Settings.BinaryDataInfo) As String
        Try
            Dim MS As New MemoryStream
            Dim XmlTW As New XmlTextWriter(MS, Enc)
            XmlTW.WriteStartElement("BinaryDataItem")

            XmlTW.WriteAttributeString("Name", BinaryData.Name)
            XmlTW.WriteAttributeString("CashierGUID", BinaryData.CashierGUID)
            ' Data is passed through GenerateBASE64_2 first, so the attribute holds that
            ' function's text rather than the raw field.
            XmlTW.WriteAttributeString("Data", GenerateBASE64_2(BinaryData.Data))

            XmlTW.WriteEndElement()
            XmlTW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            MS.Position = 0
            Dim X As String = ""
            X = "    " & SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return X
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' APIClient is true only when a terminal is supplied and its connection type is API_Engine;
    ''' that flag is handed to GetUSRString and shapes the strings it returns.
    ''' </summary>
    Friend Function GetUserXMLstring(ByVal Usr As User, Optional ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo = Nothing) As String
        Try
            Dim MS As New MemoryStream
            Dim XmlTW As New XmlTextWriter(MS, Enc)
            XmlTW.WriteStartElement("UserItem")
            Dim UsrStr As UsersReturnInfo
            Dim APIClient As Boolean = False

            If Not IsNothing(ConnectedTerminal) Then
                APIClient = ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine
            End If
            UsrStr = SLC.GetUSRString(Usr, APIClient, False)
            XmlTW.WriteAttributeString("Autorize", UsrStr.Autorize)
            ' The password is taken straight from Usr.Autorize.Pass and run through Crp.Encrypt,
            ' not read from the UsrStr result.
            XmlTW.WriteAttributeString("CryptoPass", Crp.Encrypt(Usr.Autorize.Pass, False))
            XmlTW.WriteAttributeString("Billing", UsrStr.Billing)
            XmlTW.WriteAttributeString("MonthTrafLimits", UsrStr.MonthTrafLimits)
            XmlTW.WriteAttributeString("DayTrafLimits", UsrStr.DayTrafLimits)
            Dim Personal As String = ""
            Dim ShowPersonal As Boolean = False

            ' Personal info is included when no terminal is given, or when the terminal is not
            ' API_Engine. For an API_Engine terminal it is included only if its ParentCashier
            ' exists and has ShowPersonalInfo permission. In every other case the attribute is
            ' written empty.
            If Not IsNothing(ConnectedTerminal) Then
                If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    Personal = UsrStr.PersonalInfo
                    ShowPersonal = True
                End If
                Dim Csh As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(Csh) Then
                    If Csh.CheckPermission(CashierPermission.ShowPersonalInfo) Then
                        Personal = UsrStr.PersonalInfo
                        ShowPersonal = True
                    End If
                End If
            Else
                Personal = UsrStr.PersonalInfo
                ShowPersonal = True
            End If
            XmlTW.WriteAttributeString("PersonalInfo", Personal)
            ' TimeBillingData is written only when it is non-Nothing and longer than three
            ' characters; a three-character value like "abc" leaves the attribute out entirely.
            ' The nested Ifs keep Length from being read on Nothing.
            If Not IsNothing(UsrStr.TimeBillingData) Then
                If UsrStr.TimeBillingData.Length > 3 Then
                    XmlTW.WriteAttributeString("TimeBillingData", UsrStr.TimeBillingData)
                End If
            End If
            XmlTW.WriteEndElement()
            XmlTW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            MS.Position = 0
            Dim X As String = ""
            X = "    " & SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return X
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
    Friend Function GetScriptXMLstring(ByVal ScriptInfo As ScriptInfo) As String
        Try
            Dim MS As New MemoryStream
            Dim XmlTW As New XmlTextWriter(MS, Enc)
            XmlTW.WriteStartElement("ScriptItem")
            XmlTW.WriteAttributeString("GUID", ScriptInfo.GUID)
            XmlTW.WriteAttributeString("Name", ScriptInfo.Name)
            ' Enabled and Period come from the Sheduler object, while LastRun, RunsCount and
            ' IgnoreErrors are read from the script itself.
            XmlTW.WriteAttributeString("Enabled", Int(ScriptInfo.Sheduler.Enabled))
            XmlTW.WriteAttributeString("Text", ScriptInfo.Text)
            XmlTW.WriteAttributeString("Period", ScriptInfo.Sheduler.Period)


            ' LastRun is stored as the string produced by DateToBinary, not as a formatted date.
            XmlTW.WriteAttributeString("LastRun", DateToBinary(ScriptInfo.LastRun))
            XmlTW.WriteAttributeString("RunsCount", ScriptInfo.RunsCount)


            XmlTW.WriteAttributeString("IgnoreErrors", Int(ScriptInfo.IgnoreErrors))

            Dim sb_Days As New Text.StringBuilder
            ' Days is read at indexes 0 to 30, 31 entries, and Hours at 0 to 23, 24 entries.
            ' Shorter arrays raise an exception, which is logged and gives an empty result.
            For i As Integer = 0 To 30
                sb_Days.Append(CStr(ScriptInfo.Sheduler.Days(i)) & "||")
            Next
            Dim sb_Hours As New Text.StringBuilder
            For i As Integer = 0 To 23
                sb_Hours.Append(CStr(ScriptInfo.Sheduler.Hours(i)) & "||")
            Next
            ' Both lists use the same "||" join and trailing-pipe trim as LinkedToTik, so Days
            ' always yields 31 values and Hours 24.
            XmlTW.WriteAttributeString("Days", sb_Days.ToString.TrimEnd("|"))

            XmlTW.WriteAttributeString("Hours", sb_Hours.ToString.TrimEnd("|"))
            XmlTW.WriteEndElement()
            XmlTW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            MS.Position = 0
            Dim X As String = ""
            X = "    " & SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return X
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function
End Class

End Namespace
