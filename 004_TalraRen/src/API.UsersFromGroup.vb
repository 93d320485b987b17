' Client-side request wrappers for the API class, each sending one command over SVC_Connector and
' turning the reply into a .NET value. Every request draws a random numeric key and sends it as
' the first argument after the command name and a Chr(1) separator, then passes the same key to
' GetWaiter to collect the reply; payload values start at element 2 of that reply. The isConnected
' check sits outside each Try, so a disconnected call throws to the caller, while later failures
' are logged through ErrorToLog and become Nothing, False or Date.MinValue. Close tears down the
' connector and its thread, and the lookup helpers search the cached Tarifs, Groups, Telnets and
' Scripts lists by GUID.
Imports System.Text
Imports System.Xml
Imports System.Threading

Imports Ionic.Zip
Imports System.Windows.Forms

Imports System.Collections.ObjectModel


Partial Public Class API

    ''' <summary>
    ''' Cached tariffs searched by FindTarifIndexFromGUID.
    ''' </summary>
    Friend Tarifs As List(Of Tariff)
    ''' <summary>
    ''' Cached groups searched by FindGroupIndexFromGUID.
    ''' </summary>
    Friend Groups As List(Of Group)
    ''' <summary>
    ''' Thread aborted and released by Close.
    ''' </summary>
    Friend SVC_Connector_Thread As Thread

#Region "ClientsGroups"


    ''' <summary>
    ''' Returns every client the server lists for the group; ClientLogin and ClientGUID take no part
    ''' in the result.
    ''' </summary>
    Friend Function GetUsersFromGroup(ByVal Group As Group, Optional ByVal ClientLogin As String = "", Optional ByVal ClientGUID As Int64 = 0) As ReadOnlyCollection(Of Client)

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim clients As New List(Of Client)

            ' Rnd is the request key: it goes out as the first argument and is handed to GetWaiter
            ' to pick up the matching reply.
            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            Dim SB As New StringBuilder
            AddArgsToString(SB, Rnd, Group._GUID)
            SVC_Connector.Send("GET_USERS_FROM_GROUP" & Chr(1) & SB.ToString, Nothing)

            Try

                Dim Wrow As WaiterInfo = GetWaiter(Rnd, True, True, True)

                ' A timeout thrown here lands in the inner Catch, so the caller gets an empty
                ' collection rather than Nothing.
                If Not TypeOf Wrow Is WaiterInfo Then Throw New Exception("Request timeout!")

                If Not IsNothing(Wrow) Then
                    If Not IsNothing(Wrow.Res) Then

                        Dim XMLd As New XmlDocument
                        ' The reply stream holds an XML document with UserState elements under a
                        ' UsersStates root.
                        XMLd.Load(Wrow.MS)

                        Dim XMLuser As XmlNodeList = XMLd.SelectNodes("/UsersStates/UserState")

                        For i As Integer = 0 To XMLuser.Count - 1
                            ' Entries that CreateUserFromString2 turns into Nothing are skipped;
                            ' if parsing throws partway, the clients already added are still
                            ' returned.
                            Dim Usr As Client = CreateUserFromString2(XMLuser(i).Attributes("UserStateItem").Value)
                            If Not IsNothing(Usr) Then
                                clients.Add(Usr)
                            End If
                        Next

                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return clients.AsReadOnly

        Catch ex As Exception
            ' Reached only when building or sending the request fails, giving Nothing.
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Looks up a single client in the group by login or GUID; a timeout, an error, or no match are
    ''' all logged and give Nothing.
    ''' </summary>
    Friend Function GetUsersFromGroup2(ByVal Group As Group, Optional ByVal ClientLogin As String = "", Optional ByVal ClientGUID As Int64 = 0) As Client

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            ' Uppercased so it can be compared with each account's _LoginUP, e.g. "jsmith" becomes
            ' "JSMITH".
            ClientLogin = ClientLogin.ToUpper()

            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            Dim SB As New StringBuilder
            AddArgsToString(SB, Rnd, Group._GUID)
            SVC_Connector.Send("GET_USERS_FROM_GROUP" & Chr(1) & SB.ToString, Nothing)

            ' This first wait throws outside the inner Try on timeout, so that case goes to the
            ' outer Catch and returns Nothing.
            Dim T As Object = GetWaiter(Rnd, True, True, False)

            If Not TypeOf T Is WaiterInfo Then Throw New Exception("Request timeout!")

            Dim User As Client = Nothing


            Try

                Dim Wrow As WaiterInfo = GetWaiter(Rnd, True, True, True)

                If Not TypeOf Wrow Is WaiterInfo Then Throw New Exception("Request timeout!")

                If Not IsNothing(Wrow) Then
                    If Not IsNothing(Wrow.Res) Then
                        Dim XMLd As New XmlDocument
                        XMLd.Load(Wrow.MS)
                        Dim XMLuser As XmlNodeList = XMLd.SelectNodes("/UsersStates/UserState")
                        For i As Integer = 0 To XMLuser.Count - 1

                            Dim Usr As Client = CreateUserFromString2(XMLuser(i).Attributes("UserStateItem").Value)
                            If Not IsNothing(Usr) Then

                                ' A login of three or more characters takes priority; otherwise
                                ' the GUID is used only when above 1000, so with the defaults (""
                                ' and 0) nothing matches and the search ends in "Client not
                                ' found!".
                                If ClientLogin.Length > 2 Then
                                    For Each Acc In Usr.Authorize.Accounts
                                        If Acc._LoginUP = ClientLogin Then
                                            User = Usr
                                            Exit For
                                        End If
                                    Next
                                ElseIf ClientGUID > 1000 Then
                                    ' Exit For here leaves the user loop, so the first user with
                                    ' this GUID is kept.
                                    If Usr.GUID = ClientGUID Then
                                        User = Usr
                                        Exit For
                                    End If
                                End If

                            End If
                        Next
                    End If
                End If

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            If Not IsNothing(User) Then
                Return User
            End If

            ' Thrown inside the outer Try, so it is logged and the method returns Nothing.
            Throw New Exception("Client not found!")

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Asks the server to delete the group and returns the server's answer converted with CBool, or
    ''' False on timeout or error.
    ''' </summary>
    Friend Function RemoveGroup(ByVal Group As Group) As Boolean

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim SB As New StringBuilder
            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            AddArgsToString(SB, Rnd, Group._GUID)
            SVC_Connector.Send("REMOVE_GROUP" & Chr(1) & SB.ToString, Nothing)
            ' The parameter is ByVal, so this clears only the local reference; the caller's
            ' variable keeps the group.
            Group = Nothing
            ' Wait that only checks for a timeout; the answer itself is read from element 2 by the
            ' next call.
            Dim T As Object = GetWaiter(Rnd, True, False, False)
            If Not TypeOf T Is WaiterInfo Then Throw New Exception("Request timeout!")
            Return CBool(GetWaiter(Rnd, False, False, False)(2))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Unlike RemoveGroup there is no separate timeout check; any exception while waiting or
    ''' converting the reply is logged and gives False.
    ''' </summary>
    Friend Function RemoveCashier(ByVal Cashier_ As Cashier) As Boolean

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim SB As New StringBuilder
            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            AddArgsToString(SB, Rnd, Cashier_._GUID)
            SVC_Connector.Send("REMOVE_CASHIER" & Chr(1) & SB.ToString, Nothing)
            Cashier_ = Nothing
            Return CBool(GetWaiter(Rnd, False, False, False)(2))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return False

    End Function

#End Region

#Region "Telnet"

    ''' <summary>
    ''' Same request pattern as RemoveCashier, keyed by the connection's _GUID.
    ''' </summary>
    Friend Function RemoveTelnet(ByVal Telnet As TelnetConnection) As Boolean

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim SB As New StringBuilder
            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            AddArgsToString(SB, Rnd, Telnet._GUID)
            SVC_Connector.Send("REMOVE_TELNET" & Chr(1) & SB.ToString, Nothing)
            Telnet = Nothing
            Return CBool(GetWaiter(Rnd, False, False, False)(2))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return False

    End Function

#End Region

#Region "SetGetBinary"

    ''' <summary>
    ''' Stores a named byte array on the server and returns the server's CBool answer.
    ''' </summary>
    Public Function SaveBinaryData(ByVal _DataName As String, ByVal _DataValue() As Byte) As Boolean

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            Dim SB As New StringBuilder
            ' Bytes travel as Base64 text inside the Chr(1)-separated message, e.g. {1, 2, 3} is
            ' sent as "AQID"; a Nothing array makes ToBase64String throw, giving False.
            AddArgsToString(SB, Rnd, _DataName, Convert.ToBase64String(_DataValue))
            SVC_Connector.Send("SET_BINARY_DATA" & Chr(1) & SB.ToString, Nothing)
            Return CBool(GetWaiter(Rnd, False, False, False)(2))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Fetches a named byte array, reading element 2 of the reply as an XML string.
    ''' </summary>
    Public Function GetBinaryData(ByVal _DataName As String) As Byte()

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            Dim SB As New StringBuilder
            AddArgsToString(SB, Rnd, _DataName)
            SVC_Connector.Send("GET_BINARY_DATA" & Chr(1) & SB.ToString, Nothing)

            Dim xml As New XmlDocument
            Dim Res As String = GetWaiter(Rnd, False, False, False)(2)
            xml.LoadXml(Res)

            ' The path is relative to the document node, so it matches only a root element named
            ' BinaryDataItem; with no match Nodes(0) is Nothing.
            Dim Nodes As XmlNodeList = xml.SelectNodes("BinaryDataItem")
            Dim BDAItem As BinaryDataInfo = GetBinaryDataFromXML(Nodes(0), False)
            ' Substitutes an empty item so a missing entry does not pass Nothing on to the Base64
            ' decode.
            If IsNothing(BDAItem) Then BDAItem = New BinaryDataInfo("", "")

            Return Convert.FromBase64String(BDAItem.Data)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    Public Function RemoveBinaryData(ByVal _DataName As String) As Boolean

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            Dim SB As New StringBuilder
            AddArgsToString(SB, Rnd, _DataName)
            SVC_Connector.Send("REMOVE_BINARY_DATA" & Chr(1) & SB.ToString, Nothing)
            Return CBool(GetWaiter(Rnd, False, False, False)(2))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Lists the names of all stored binary entries, or returns Nothing on timeout or error.
    ''' </summary>
    Public Function GetBinaryDataNames() As ReadOnlyCollection(Of String)

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            Dim SB As New StringBuilder
            AddArgsToString(SB, Rnd)
            SVC_Connector.Send("GET_BINARY_DATA_NAMES" & Chr(1) & SB.ToString, Nothing)

            Dim T As Object = GetWaiter(Rnd, True, False, False)
            If Not TypeOf T Is WaiterInfo Then Throw New Exception("Request timeout!")
            Dim Waiter As WaiterInfo = CType(T, WaiterInfo)

            Dim Names As New List(Of String)

            ' Walks the reply from the last element down to index 2 and drops empty entries, so
            ' names come back in reverse order: Res {x, y, "a", "", "b"} yields {"b", "a"}.
            For i As Integer = Waiter.Res.Length - 1 To 2 Step -1

                If Waiter.Res(i).ToString.Length > 0 Then
                    Names.Add(Waiter.Res(i))
                End If

            Next

            Return Names.AsReadOnly

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

#End Region

#Region "Commands"

    ''' <summary>
    ''' Reads the server clock; element 2 of the reply is a Long decoded by Core.DateFromBinary, and
    ''' any failure gives Date.MinValue.
    ''' </summary>
    Public Overloads ReadOnly Property ServerTime() As DateTime
        Get

            If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

            Try

                Dim Rnd As Int64 = CLng(Core.GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
                Dim SB As New StringBuilder
                Core.AddArgsToString(SB, Rnd)
                SVC_Connector.Send("GET_SERVER_TIME" & Chr(1) & SB.ToString, Nothing)
                Return Core.DateFromBinary(CLng(GetWaiter(Rnd, False, False, False)(2)))

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return Date.MinValue

        End Get

    End Property

    ''' <summary>
    ''' Sends CommandText as the command name with only the request key as argument and returns the
    ''' reply payload as a String array, or False on error.
    ''' </summary>
    Public Overloads Function ExecuteCommand(ByVal CommandText As String) As Object

        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

        Try

            Dim SB As New StringBuilder
            Dim Rnd As Int64 = CLng(GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
            AddArgsToString(SB, Rnd)
            SVC_Connector.Send(CommandText & Chr(1) & SB.ToString, Nothing)

            Dim Arr As Array = GetWaiter(Rnd, False, False, False)
            ' Upper bound Length - 3 gives Length - 2 slots: a 5-element reply yields elements 2
            ' to 4; a 2-element reply yields an empty array, and a shorter one throws and returns
            ' False.
            Dim NewArr(Arr.Length - 3) As String
            Array.Copy(Arr, 2, NewArr, 0, Arr.Length - 2)

            Return NewArr

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return False

    End Function

#End Region


    ''' <summary>
    ''' Shuts the connection in a fixed order: login and handshake flags cleared and the socket
    ''' closed, then the connector marked Disposed and dropped, then its thread aborted; every
    ''' exception is swallowed so Close can be called in any state.
    ''' </summary>
    Public Sub Close()

        Try
            If isConnected Then
                Me.SVC_Connector.GoodLogin = False
                Me.SVC_Connector.HandShake = False

                Me.SVC_Connector.Tclient.Close()
            End If

            ' Runs even when not connected, so a connector that never finished connecting is still
            ' released.
            If Not IsNothing(Me.SVC_Connector) Then
                Me.SVC_Connector.Disposed = True
                Me.SVC_Connector = Nothing
            End If
        Catch ex As Exception

        End Try

        Try
            If Not IsNothing(Me.SVC_Connector_Thread) Then
                ' Abort raises ThreadAbortException in the connector thread. Interrupt also
                ' wakes it if it is blocked in a wait or sleep; under Mono an interrupt that comes
                ' while the abort's exception is being made ends the process, and the abort wakes
                ' the thread there.
                Me.SVC_Connector_Thread.Abort()
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then Me.SVC_Connector_Thread.Interrupt()
                ' Clearing the reference makes a second Close skip this block.
                Me.SVC_Connector_Thread = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub


#Region "IDSFoundFunc"

    ''' <summary>
    ''' Circular search of Tarifs from StartIndex to the end, then from 0 up to StartIndex - 1;
    ''' returns the tariff itself, not its index.
    ''' </summary>
    Friend Function FindTarifIndexFromGUID(ByVal GUID As Int64, Optional ByVal StartIndex As Integer = 0) As Tariff

        Try
            ' An index past the end wraps to 0, while a negative index gives Nothing; with Count 5
            ' and StartIndex 3 the order checked is 3, 4, 0, 1, 2.
            If StartIndex >= Me.Tarifs.Count Then StartIndex = 0
            If StartIndex < 0 Then Return Nothing

            For i As Integer = StartIndex To Me.Tarifs.Count - 1
                Dim TT As Tariff = Me.Tarifs(i)
                If TT.GUID = GUID Then Return TT
            Next

            For i As Integer = 0 To StartIndex - 1
                Dim TT As Tariff = Me.Tarifs(i)
                If TT.GUID = GUID Then Return TT
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same wrap-around search as FindTarifIndexFromGUID, over Groups.
    ''' </summary>
    Friend Function FindGroupIndexFromGUID(ByVal GUID As Int64, Optional ByVal StartIndex As Integer = 0) As Group

        Try
            If StartIndex >= Me.Groups.Count Then StartIndex = 0
            If StartIndex < 0 Then Return Nothing

            For i As Integer = StartIndex To Me.Groups.Count - 1
                Dim TT As Group = Me.Groups(i)
                If TT.GUID = GUID Then Return TT
            Next

            For i As Integer = 0 To StartIndex - 1
                Dim TT As Group = Me.Groups(i)
                If TT.GUID = GUID Then Return TT
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    Friend Function FindTelnetIndexFromGUID(ByVal GUID As Int64) As TelnetConnection

        Try

            ' Searches from the end, so when GUIDs repeat the last matching entry is returned.
            For i As Integer = Me.Telnets.Count - 1 To 0 Step -1
                Dim Tele As TelnetConnection = Me.Telnets(i)
                If Tele.GUID = GUID Then Return Tele
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    Friend Function FindScriptIndexFromGUID(ByVal GUID As Int64) As Script

        Try

            ' Backward search like FindTelnetIndexFromGUID; a failure such as an unset Scripts
            ' list is logged and gives Nothing.
            For i As Integer = Me.Scripts.Count - 1 To 0 Step -1
                Dim Scri As Script = Me.Scripts(i)
                If Scri.GUID = GUID Then Return Scri
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

#End Region

End Class
