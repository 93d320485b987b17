' Stand-in for a RouterOS router's API service (TCP, port 8728 by default), for 003_ZentaLia's
' router sync (MikroBILL/MikroTik.vb and the MT_Controller/SyncStates code that drives it).
' Written from that client: each word is a length prefix (1 to 5 bytes) and its bytes (code page
' 1251), a sentence ends with an empty word; replies are !re sentences and one !done.
' Login: "/login =name= =password=" (plain), or a bare "/login" that gets a challenge (=ret=) and
' then "/login =name= =response=00<md5 of 0, password, challenge>". Menus are kept in memory:
' "<menu>/add" makes an item (=.id=*N, answered with =ret=*N), "set", "enable", "disable" and
' "remove" change items by =.id= or =numbers= (several separated by commas), "print"/"getall"
' list them (the query words ?name=value, ?=name=value, ?<name=value, ?>name=value, ?#& and ?#|;
' =.proplist= gives the properties and their order; =count-only= answers =ret=count). An added
' item is static and enabled (dynamic=false, disabled=false); yes and no are kept as true and false. Other commands
' are answered with !done; a refused one (a wrong login too) with !trap and then !done, as a router
' ends every reply. Seeded: the user and its group (full rights), the system resource (version),
' the clock and connection tracking.
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Public Class RouterOSApi
    Inherits LoopbackServer

    ''' <summary>
    ''' The menus ("/queue/simple") and their items (property → value, ".id" among them).
    ''' </summary>
    Public ReadOnly Menus As New Dictionary(Of String, List(Of Dictionary(Of String, String)))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Each sentence received after the login, its words joined by spaces.
    ''' </summary>
    Public ReadOnly Sentences As New List(Of String)
    Public ReadOnly UserName As String
    Public ReadOnly Password As String
    Private NextID As Integer = 1
    Private Shared ReadOnly Enc As Encoding = Encoding.GetEncoding(1251)

    Public Sub New(UserName As String, Password As String)
        Me.UserName = UserName
        Me.Password = Password
        Item("/user", "name", UserName, "group", "full")
        Item("/user/group", "name", "full", "policy", "local,telnet,ssh,ftp,reboot,read,write,policy,test,winbox,password,web,sniff,sensitive,api,romon,dude,tikapp")
        Item("/system/resource", "version", "6.48.6 (stable)", "cpu-count", "1", "uptime", "1h2m3s", "board-name", "stand-in")
        Item("/system/clock", "time", Now.ToString("HH:mm:ss"), "date", Now.ToString("MMM/dd/yyyy", Globalization.CultureInfo.InvariantCulture).ToLower)
        Item("/ip/firewall/connection/tracking", "enabled", "yes")
    End Sub

    ''' <summary>
    ''' Adds an item to a menu from name/value pairs; returns its .id.
    ''' </summary>
    Public Function Item(Menu As String, ParamArray Pairs() As String) As String
        Dim I As New Dictionary(Of String, String)
        SyncLock Menus
            I(".id") = "*" & Hex(NextID)
            NextID += 1
            For p = 0 To Pairs.Length - 2 Step 2
                I(Pairs(p)) = Pairs(p + 1)
            Next
            Items(Menu).Add(I)
        End SyncLock
        Return I(".id")
    End Function

    ''' <summary>
    ''' The items of a menu (made empty when the menu is new).
    ''' </summary>
    Public Function Items(Menu As String) As List(Of Dictionary(Of String, String))
        SyncLock Menus
            If Not Menus.ContainsKey(Menu) Then Menus(Menu) = New List(Of Dictionary(Of String, String))
            Return Menus(Menu)
        End SyncLock
    End Function

    ''' <summary>
    ''' Listens on 127.0.0.1 (Port 0: one the system picks); returns the port.
    ''' </summary>
    Public Function Start(Optional Port As Integer = 0) As Integer
        Return Listen(Port)
    End Function

    Protected Overrides Sub Serve(C As TcpClient)
        Dim Logged As Boolean = False
        Dim Challenge As String = ""
        Try
            Using C
                Dim S As NetworkStream = C.GetStream
                Do
                    Dim Words As List(Of String) = ReadSentence(S)
                    If IsNothing(Words) Then Exit Do
                    If Words.Count = 0 Then Continue Do
                    Dim Cmd As String = Words(0)
                    Dim Attr As New Dictionary(Of String, String)
                    Dim Query As New List(Of KeyValuePair(Of String, String))
                    Dim Tag As String = Nothing
                    For Each W In Words.Skip(1)
                        If W.StartsWith(".tag=") Then
                            Tag = W.Substring(5)
                        ElseIf W.StartsWith("=") Then
                            Dim Eq As Integer = W.IndexOf("="c, 1)
                            If Eq > 0 Then Attr(W.Substring(1, Eq - 1)) = W.Substring(Eq + 1) Else Attr(W.Substring(1)) = ""
                        ElseIf W.StartsWith("?#") Then
                            Query.Add(New KeyValuePair(Of String, String)("#", W.Substring(2)))
                        ElseIf W.StartsWith("?") Then
                            Dim Q As String = W.Substring(If(W.StartsWith("?="), 2, 1))
                            Dim Eq As Integer = Q.IndexOf("="c, 1)
                            If Eq > 0 Then Query.Add(New KeyValuePair(Of String, String)(Q.Substring(0, Eq), Q.Substring(Eq + 1)))
                        End If
                    Next
                    Dim Reply As New List(Of List(Of String))
                    If Cmd = "/login" Then
                        If Attr.ContainsKey("password") Then
                            Logged = Val(Attr, "name") = UserName AndAlso Attr("password") = Password
                        ElseIf Attr.ContainsKey("response") Then
                            Logged = Val(Attr, "name") = UserName AndAlso Attr("response") = "00" & Md5Response(Challenge)
                        Else
                            Challenge = Guid.NewGuid.ToString("N")
                            Reply.Add(New List(Of String) From {"!done", "=ret=" & Challenge})
                            Send(S, Reply, Tag)
                            Continue Do
                        End If
                        If Not Logged Then Reply.Add(New List(Of String) From {"!trap", "=message=invalid user name or password (6)"})
                        Reply.Add(New List(Of String) From {"!done"})
                    ElseIf Not Logged Then
                        Reply.Add(New List(Of String) From {"!trap", "=message=not logged in"})
                        Reply.Add(New List(Of String) From {"!done"})
                    ElseIf Cmd = "/quit" Then
                        Reply.Add(New List(Of String) From {"!fatal", "=message=session terminated on request"})
                        Send(S, Reply, Tag)
                        Exit Do
                    Else
                        SyncLock Sentences
                            Sentences.Add(String.Join(" ", Words))
                        End SyncLock
                        Run(Cmd, Attr, Query, Reply)
                    End If
                    Send(S, Reply, Tag)
                Loop
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A menu command: the menu is the path before the last part, the last part the verb.
    ''' </summary>
    Private Sub Run(Cmd As String, Attr As Dictionary(Of String, String), Query As List(Of KeyValuePair(Of String, String)), Reply As List(Of List(Of String)))
        Dim Cut As Integer = Cmd.LastIndexOf("/"c)
        Dim Menu As String = If(Cut > 0, Cmd.Substring(0, Cut), Cmd)
        Dim Verb As String = Cmd.Substring(Cut + 1)
        SyncLock Menus
            Dim List = Items(Menu)
            Select Case Verb
                Case "add"
                    Attr.Remove(".id")
                    Dim Id As String = Item(Menu, "dynamic", "false", "disabled", "false")
                    For Each A In Attr
                        List.Last()(A.Key) = Stored(A.Value)
                    Next
                    Reply.Add(New List(Of String) From {"!done", "=ret=" & Id})
                    Return
                Case "set", "enable", "disable", "remove", "unset"
                    Dim Ids As String() = If(Val(Attr, ".id"), Val(Attr, "numbers", "")).Split(","c)
                    Dim Found = List.Where(Function(I) Ids.Contains(I(".id")) OrElse Ids.Contains(Val(I, "name", "?"))).ToList
                    If Found.Count = 0 And List.Count > 0 And Not (Attr.ContainsKey(".id") Or Attr.ContainsKey("numbers")) Then Found.Add(List(0))
                    If Found.Count = 0 And Verb <> "set" Then
                        Reply.Add(New List(Of String) From {"!trap", "=message=no such item"})
                    Else
                        If Found.Count = 0 Then
                            Item(Menu)
                            Found.Add(List.Last())
                        End If
                        For Each I In Found
                            Select Case Verb
                                Case "remove" : List.Remove(I)
                                Case "enable" : I("disabled") = "false"
                                Case "disable" : I("disabled") = "true"
                                Case "unset" : I.Remove(Val(Attr, "value-name", ""))
                                Case Else
                                    For Each A In Attr
                                        If A.Key <> ".id" And A.Key <> "numbers" Then I(A.Key) = Stored(A.Value)
                                    Next
                            End Select
                        Next
                    End If
                Case "print", "getall"
                    Dim Hits = List.Where(Function(I) Matches(I, Query)).ToList
                    If Attr.ContainsKey("count-only") Then
                        Reply.Add(New List(Of String) From {"!done", "=ret=" & Hits.Count})
                        Return
                    End If
                    For Each I In Hits
                        Dim Re As New List(Of String) From {"!re"}
                        Dim Keys As IEnumerable(Of String) = If(Attr.ContainsKey(".proplist"), Attr(".proplist").Split(","c).Where(Function(P) I.ContainsKey(P)), I.Keys)
                        Re.AddRange(Keys.Select(Function(P) "=" & P & "=" & I(P)))
                        Reply.Add(Re)
                    Next
            End Select
        End SyncLock
        Reply.Add(New List(Of String) From {"!done"})
    End Sub

    ''' <summary>
    ''' A print's query as a router takes it: each ?name=value (?=name=value the same), ?<name=value
    ''' and ?>name=value (ordinal string order) pushes its result, ?#& and ?#| join the top two;
    ''' the item matches when every result left is true.
    ''' </summary>
    Private Shared Function Matches(I As Dictionary(Of String, String), Query As List(Of KeyValuePair(Of String, String))) As Boolean
        Dim Stack As New List(Of Boolean)
        For Each Q In Query
            If Q.Key = "#" Then
                For Each Op In Q.Value
                    Dim A As Boolean = Stack(Stack.Count - 2), B As Boolean = Stack(Stack.Count - 1)
                    Stack.RemoveRange(Stack.Count - 2, 2)
                    Stack.Add(If(Op = "|"c, A Or B, A And B))
                Next
            Else
                Dim C As Integer = String.CompareOrdinal(Val(I, Q.Key.TrimStart("<"c, ">"c), ""), Q.Value)
                Stack.Add(If(Q.Key.StartsWith("<"), C < 0, If(Q.Key.StartsWith(">"), C > 0, C = 0)))
            End If
        Next
        Return Stack.All(Function(B) B)
    End Function

    ''' <summary>
    ''' A value as a router keeps and prints it: yes and no are the booleans true and false.
    ''' </summary>
    Private Shared Function Stored(V As String) As String
        Return If(V = "yes", "true", If(V = "no", "false", V))
    End Function

    Private Shared Function Val(D As Dictionary(Of String, String), Key As String, Optional Def As String = Nothing) As String
        Dim V As String = Nothing
        Return If(D.TryGetValue(Key, V), V, Def)
    End Function

    Private Function Md5Response(Challenge As String) As String
        Dim Ch(Challenge.Length \ 2 - 1) As Byte
        For i = 0 To Ch.Length - 1
            Ch(i) = Convert.ToByte(Challenge.Substring(i * 2, 2), 16)
        Next
        Dim Buf As New List(Of Byte) From {0}
        Buf.AddRange(Encoding.ASCII.GetBytes(Password))
        Buf.AddRange(Ch)
        Using M As MD5 = MD5.Create()
            Return String.Concat(M.ComputeHash(Buf.ToArray).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    ''' <summary>
    ''' One sentence (its words), Nothing when the peer closed the connection.
    ''' </summary>
    Private Shared Function ReadSentence(S As NetworkStream) As List(Of String)
        Dim Words As New List(Of String)
        Do
            Dim B As Integer = S.ReadByte()
            If B < 0 Then Return Nothing
            Dim Len As Integer
            If B < &H80 Then
                Len = B
            ElseIf B < &HC0 Then
                Len = ((B And &H3F) << 8) Or S.ReadByte()
            ElseIf B < &HE0 Then
                Len = ((B And &H1F) << 16) Or (S.ReadByte() << 8) Or S.ReadByte()
            ElseIf B < &HF0 Then
                Len = ((B And &HF) << 24) Or (S.ReadByte() << 16) Or (S.ReadByte() << 8) Or S.ReadByte()
            Else
                Len = (S.ReadByte() << 24) Or (S.ReadByte() << 16) Or (S.ReadByte() << 8) Or S.ReadByte()
            End If
            If Len = 0 Then Return Words
            Dim Buf(Len - 1) As Byte
            Dim Got As Integer = 0
            While Got < Len
                Dim N As Integer = S.Read(Buf, Got, Len - Got)
                If N <= 0 Then Return Nothing
                Got += N
            End While
            Words.Add(Enc.GetString(Buf))
        Loop
    End Function

    Private Shared Sub Send(S As NetworkStream, Reply As List(Of List(Of String)), Tag As String)
        Dim Out As New IO.MemoryStream
        For Each Sentence In Reply
            If Not IsNothing(Tag) Then Sentence.Add(".tag=" & Tag)
            For Each W In Sentence
                Dim B As Byte() = Enc.GetBytes(W)
                Dim L As Integer = B.Length
                Dim Prefix As Byte()
                If L < &H80 Then
                    Prefix = {CByte(L)}
                ElseIf L < &H4000 Then
                    Prefix = {CByte((L >> 8) Or &H80), CByte(L And &HFF)}
                ElseIf L < &H200000 Then
                    Prefix = {CByte((L >> 16) Or &HC0), CByte((L >> 8) And &HFF), CByte(L And &HFF)}
                Else
                    Prefix = {CByte((L >> 24) Or &HE0), CByte((L >> 16) And &HFF), CByte((L >> 8) And &HFF), CByte(L And &HFF)}
                End If
                Out.Write(Prefix, 0, Prefix.Length)
                Out.Write(B, 0, B.Length)
            Next
            Out.WriteByte(0)
        Next
        S.Write(Out.ToArray, 0, CInt(Out.Length))
    End Sub

End Class
