Imports System.Globalization
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text

' Small conversions and checks of the server: router time strings, MAC addresses, SMS hours,
' dates of the web cabinet and this host's network.
Partial Module Core

    ''' <summary>
    ''' Seconds of a RouterOS time string such as "1w2d3h4m5s" or "00:01:30"; 0 when it is
    ''' empty or unreadable.
    ''' </summary>
    Friend Function ParseMikroTikTimeString(S As String) As Long
        Try
            If String.IsNullOrEmpty(S) Then Return 0
            S = S.Trim
            If S.Contains(":") Then
                Dim TS As TimeSpan
                If TimeSpan.TryParse(S, CultureInfo.InvariantCulture, TS) Then Return CLng(TS.TotalSeconds)
                Return 0
            End If
            Dim Total As Long = 0, Num As Long = 0, HasNum As Boolean = False
            For Each C As Char In S
                If Char.IsDigit(C) Then
                    Num = Num * 10 + AscW(C) - AscW("0"c)
                    HasNum = True
                Else
                    Select Case C
                        Case "w"c : Total += Num * 604800
                        Case "d"c : Total += Num * 86400
                        Case "h"c : Total += Num * 3600
                        Case "m"c : Total += Num * 60
                        Case "s"c : Total += Num
                    End Select
                    Num = 0
                    HasNum = False
                End If
            Next
            ' A bare number counts as seconds.
            If HasNum Then Total += Num
            Return Total
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The MAC address ("00:0C:29:AB:CD:EF", "-" or no separators) as a number; 0 when it is
    ''' unreadable.
    ''' </summary>
    Friend Function MACtoLong(MAC As String) As Long
        Try
            If String.IsNullOrEmpty(MAC) Then Return 0
            Dim Hex As String = MAC.Replace(":", "").Replace("-", "").Replace(".", "").Trim
            If Hex.Length <> 12 Then Return 0
            Dim R As Long
            If Long.TryParse(Hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture, R) Then Return R
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' How often Part occurs in Text from StartIndex on; Positions, when given, gets each place.
    ''' </summary>
    Friend Function GetNumOf(Text As String, Part As String, StartIndex As Integer, Positions As List(Of Integer)) As Integer
        If String.IsNullOrEmpty(Text) Or String.IsNullOrEmpty(Part) Then Return 0
        Dim N As Integer = 0
        Dim P As Integer = Text.IndexOf(Part, Math.Max(StartIndex, 0), StringComparison.Ordinal)
        While P >= 0
            N += 1
            If Not IsNothing(Positions) Then Positions.Add(P)
            P = Text.IndexOf(Part, P + Part.Length, StringComparison.Ordinal)
        End While
        Return N
    End Function

    ''' <summary>
    ''' Base64 of the bytes.
    ''' </summary>
    Friend Function GenerateBASE64_FromBytearray(Bytes As Byte()) As String
        Return Convert.ToBase64String(Bytes)
    End Function

    ''' <summary>
    ''' A Unix time for the int columns of the web tables (search_tags' days_to_stop2 is signed):
    ''' 0 to 2147483647.
    ''' </summary>
    Friend Function CheckCorrerctUNIXTIME(Value As Long) As Long
        If Value < 0 Then Return 0
        If Value > Integer.MaxValue Then Return Integer.MaxValue
        Return Value
    End Function

    ''' <summary>
    ''' Reads a date the web cabinet sends ("yyyy-MM-dd", with or without a time, or a Unix
    ''' time) into Result; False leaves Result as it was.
    ''' </summary>
    Friend Function GetDateFromWEBformat(Value As String, ByRef Result As Date) As Boolean
        Try
            If String.IsNullOrEmpty(Value) Then Return False
            Value = Value.Trim
            Dim D As Date
            If Date.TryParseExact(Value, {"yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm", "yyyy-MM-ddTHH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, D) Then
                Result = D
                Return True
            End If
            Dim U As Long
            If Long.TryParse(Value, U) Then
                Result = DateFromUNIXtime(U)
                Return True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The first IPv4 address of this host that is not a loopback one, or "127.0.0.1".
    ''' </summary>
    Friend Function GetMyFirstIP() As String
        Try
            For Each A In Dns.GetHostAddresses(Dns.GetHostName())
                If A.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(A) Then Return A.ToString
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return "127.0.0.1"
    End Function

    ''' <summary>
    ''' True when the host answers a ping within Timeout milliseconds.
    ''' </summary>
    Friend Function PingTo(Host As String, Timeout As Integer) As Boolean
        Try
            Using P As New Ping
                Return P.Send(Host, Timeout).Status = IPStatus.Success
            End Using
        Catch ex As Exception
            ErrorToLog(ex, Host, True, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Marks a client's tariff and group for the next export to the web cabinet (their
    ''' parameters and client counts changed).
    ''' </summary>
    Friend Sub RefreshWorkparams(Tarif As Settings.TarifInfo, Group As Settings.GroupInfo)
        If Not IsNothing(Tarif) Then Tarif.NeedToSync = True
        If Not IsNothing(Group) Then Group.NeedToSync = True
    End Sub


    ''' <summary>
    ''' The caller ID a router binds a client's address to: its MAC address in capitals, or ""
    ''' when it has no valid one.
    ''' </summary>
    Friend Function GetCallerID(IP_Obj As Settings.IP_MAC_Info) As String
        Try
            If Not IsNothing(IP_Obj) AndAlso IP_Obj.IsCorrectMAC Then Return IP_Obj.MAC.ToUpperInvariant
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' The addresses of GetIpList as ConvertIPtoINT2 numbers.
    ''' </summary>
    Friend Function GetIpList3(IP As String) As List(Of Long)
        Return GetIpList(IP).ConvertAll(Function(A) ConvertIPtoINT2(A))
    End Function

End Module
