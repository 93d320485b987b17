' Stands in for the DotRas library (Windows Remote Access Service: phonebook entries and dial-up), which is not served on NuGet.
' Only the members the agent calls. The phonebook is a plain text file (one [entry] section of key=value lines each);
' a dial is recorded as a line in the file "connections.txt" beside it, which is the list of active connections.
Imports System.IO
Imports System.Net

Namespace Global.DotRas

    Public Enum RasEntryType
        Broadband = 1
        Vpn = 2
    End Enum

    Public Enum RasDeviceType
        Vpn
        PPPoE
    End Enum

    Public Enum RasVpnStrategy
        PptpFirst
    End Enum

    Public Enum RasEncryptionType
        [Optional]
    End Enum

    Public Class RasDevice
        Public Property Name As String
        Public Property DeviceType As RasDeviceType

        Public Shared Function GetDeviceByName(ByVal Name As String, ByVal DeviceType As RasDeviceType) As RasDevice
            Return New RasDevice With {.Name = "WAN Miniport " & Name, .DeviceType = DeviceType}
        End Function
    End Class

    Public Class RasEntryOptions
        Public Property PreviewDomain As Boolean = True
    End Class

    Public Class RasEntry
        Public Property Name As String
        Public Property EntryType As RasEntryType
        Public Property PhoneNumber As String = ""
        Public Property Device As RasDevice
        Public Property Options As New RasEntryOptions
        Public Property EncryptionType As RasEncryptionType
        Public Property UserName As String = ""
        Friend Owner As RasPhoneBook

        Public Shared Function CreateVpnEntry(ByVal Name As String, ByVal ServerAddress As String, ByVal Strategy As RasVpnStrategy, ByVal Device As RasDevice) As RasEntry
            Return New RasEntry With {.Name = Name, .EntryType = RasEntryType.Vpn, .PhoneNumber = ServerAddress, .Device = Device}
        End Function

        Public Shared Function CreateBroadbandEntry(ByVal Name As String, ByVal Device As RasDevice) As RasEntry
            Return New RasEntry With {.Name = Name, .EntryType = RasEntryType.Broadband, .Device = Device}
        End Function

        Public Function UpdateCredentials(ByVal Credentials As NetworkCredential) As Boolean
            UserName = Credentials.UserName
            Return Update()
        End Function

        Public Function Update() As Boolean
            If IsNothing(Owner) Then Return False
            Owner.Save()
            Return True
        End Function

        Public Function Remove() As Boolean
            If IsNothing(Owner) Then Return False
            Dim Book As RasPhoneBook = Owner
            Book.Entries.Remove(Me)
            Book.Save()
            Return True
        End Function
    End Class

    Public Class RasEntryCollection
        Inherits System.Collections.ObjectModel.Collection(Of RasEntry)
        Friend Owner As RasPhoneBook

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As RasEntry)
            item.Owner = Owner
            MyBase.InsertItem(index, item)
            If Not Owner.Loading Then Owner.Save()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).Owner = Nothing
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class RasPhoneBook
        Implements IDisposable

        Public Property Path As String = ""
        Public ReadOnly Property Entries As New RasEntryCollection With {.Owner = Me}
        Friend Loading As Boolean

        ''' <summary>The user's phonebook: rasphone.pbk under the application data folder.</summary>
        Public Shared Function GetPhoneBookPath() As String
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Network", "Connections", "Pbk", "rasphone.pbk")
        End Function

        Public Sub Open()
            Open(GetPhoneBookPath())
        End Sub

        Public Sub Open(ByVal PhoneBookPath As String)
            Path = PhoneBookPath
            Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
            Loading = True
            Entries.Clear()
            If File.Exists(Path) Then
                Dim Entry As RasEntry = Nothing
                For Each Line As String In File.ReadAllLines(Path)
                    If Line.StartsWith("[") And Line.EndsWith("]") Then
                        Entry = New RasEntry With {.Name = Line.Substring(1, Line.Length - 2)}
                        Entries.Add(Entry)
                    ElseIf Not IsNothing(Entry) And Line.Contains("=") Then
                        Dim Value As String = Line.Substring(Line.IndexOf("=") + 1)
                        Select Case Line.Substring(0, Line.IndexOf("="))
                            Case "Type" : Entry.EntryType = CInt(Value)
                            Case "PhoneNumber" : Entry.PhoneNumber = Value
                            Case "Device" : Entry.Device = New RasDevice With {.Name = Value}
                            Case "User" : Entry.UserName = Value
                            Case "PreviewDomain" : Entry.Options.PreviewDomain = (Value = "1")
                        End Select
                    End If
                Next
            End If
            Loading = False
        End Sub

        Friend Sub Save()
            Dim Text As New Text.StringBuilder
            For Each Entry As RasEntry In Entries
                Text.AppendLine("[" & Entry.Name & "]")
                Text.AppendLine("Type=" & CInt(Entry.EntryType))
                Text.AppendLine("PhoneNumber=" & Entry.PhoneNumber)
                Text.AppendLine("Device=" & If(IsNothing(Entry.Device), "", Entry.Device.Name))
                Text.AppendLine("User=" & Entry.UserName)
                Text.AppendLine("PreviewDomain=" & If(Entry.Options.PreviewDomain, "1", "0"))
                Text.AppendLine("Encryption=" & Entry.EncryptionType.ToString)
            Next
            File.WriteAllText(Path, Text.ToString)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Entries.Clear()
        End Sub
    End Class

    Public Class RasConnection
        Public Property EntryName As String
        Public Property PhoneBookPath As String
        Public Property UserName As String

        Friend Shared Function ConnectionsFile(ByVal PhoneBookPath As String) As String
            Return IO.Path.Combine(IO.Path.GetDirectoryName(PhoneBookPath), "connections.txt")
        End Function

        ''' <summary>The dials recorded beside the user's phonebook; a line is EntryName|UserName|time.</summary>
        Public Shared Function GetActiveConnections() As List(Of RasConnection)
            Dim Active As New List(Of RasConnection)
            Dim BookPath As String = RasPhoneBook.GetPhoneBookPath()
            If File.Exists(ConnectionsFile(BookPath)) Then
                For Each Line As String In File.ReadAllLines(ConnectionsFile(BookPath))
                    Dim Parts() As String = Line.Split("|"c)
                    If Parts.Length >= 2 Then Active.Add(New RasConnection With {.EntryName = Parts(0), .UserName = Parts(1), .PhoneBookPath = BookPath})
                Next
            End If
            Return Active
        End Function

        Public Sub HangUp()
            Dim FileName As String = ConnectionsFile(PhoneBookPath)
            If Not File.Exists(FileName) Then Exit Sub
            Dim Kept As New List(Of String)
            For Each Line As String In File.ReadAllLines(FileName)
                If Line.Split("|"c)(0) <> EntryName Then Kept.Add(Line)
            Next
            File.WriteAllLines(FileName, Kept)
        End Sub
    End Class

    Public Class RasDialer
        Public Property EntryName As String
        Public Property PhoneBookPath As String
        Public Property Credentials As NetworkCredential

        ''' <summary>Dials an entry of the phonebook: the entry must exist there; the dial is recorded as an active connection.</summary>
        Public Sub DialAsync()
            Dim Book As New RasPhoneBook
            Book.Open(PhoneBookPath)
            Dim Found As Boolean = False
            For Each Entry As RasEntry In Book.Entries
                If Entry.Name = EntryName Then Found = True
            Next
            Book.Dispose()
            If Not Found Then Throw New InvalidOperationException("The entry " & EntryName & " is not in the phonebook " & PhoneBookPath)
            File.AppendAllText(RasConnection.ConnectionsFile(PhoneBookPath), EntryName & "|" & If(IsNothing(Credentials), "", Credentials.UserName) & "|" & Now.ToString("s") & Environment.NewLine)
        End Sub
    End Class

End Namespace
