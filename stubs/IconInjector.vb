' Stand-in for the icon-injection helper the server uses to put the operator's icon into the agent's
' exe (IconInjector.InjectIcon): writes the icons of an .ico file as the exe's main icon group through
' the Windows resource-update calls (kernel32). Windows only: elsewhere the call throws and the caller
' logs it.
Imports System.IO
Imports System.Runtime.InteropServices

Friend NotInheritable Class IconInjector
    Private Const RT_ICON As Integer = 3
    Private Const RT_GROUP_ICON As Integer = 14
    ' The icon group of the exe's main icon, as the compiler writes it.
    Private Const MainIconGroup As Integer = 32512

    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function BeginUpdateResource(pFileName As String, bDeleteExistingResources As Boolean) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function UpdateResource(hUpdate As IntPtr, lpType As IntPtr, lpName As IntPtr, wLanguage As UShort, lpData As Byte(), cbData As Integer) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function EndUpdateResource(hUpdate As IntPtr, fDiscard As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' Replaces the main icon of ExeFile by the icons of IconFile (.ico).
    ''' </summary>
    Friend Shared Sub InjectIcon(ExeFile As String, IconFile As String)
        Dim Ico As Byte() = File.ReadAllBytes(IconFile)
        Dim Count As Integer = BitConverter.ToUInt16(Ico, 4)
        Dim Handle As IntPtr = BeginUpdateResource(ExeFile, False)
        If Handle = IntPtr.Zero Then Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
        Dim Done As Boolean = False
        Try
            ' The group resource is the .ico header followed by 14-byte entries that name each icon
            ' resource by its ID instead of the 4-byte file offset.
            Dim Group As New MemoryStream
            Dim W As New BinaryWriter(Group)
            W.Write(CUShort(0)) : W.Write(CUShort(1)) : W.Write(CUShort(Count))
            For i As Integer = 0 To Count - 1
                Dim Entry As Integer = 6 + i * 16
                Dim Size As Integer = BitConverter.ToInt32(Ico, Entry + 8)
                Dim Offset As Integer = BitConverter.ToInt32(Ico, Entry + 12)
                Dim Image(Size - 1) As Byte
                Array.Copy(Ico, Offset, Image, 0, Size)
                If Not UpdateResource(Handle, New IntPtr(RT_ICON), New IntPtr(i + 1), 0, Image, Size) Then Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
                W.Write(Ico, Entry, 12)
                W.Write(CUShort(i + 1))
            Next
            W.Flush()
            Dim GroupData As Byte() = Group.ToArray
            If Not UpdateResource(Handle, New IntPtr(RT_GROUP_ICON), New IntPtr(MainIconGroup), 0, GroupData, GroupData.Length) Then Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
            Done = True
        Finally
            EndUpdateResource(Handle, Not Done)
        End Try
    End Sub
End Class
