Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports EldaTor.Core_Base
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class ServiceBG
#Region "Exchange"
    Private LastRemoteFlush As Date

    Private Shared Function ReadPrefixedBlock(R As System.IO.BinaryReader, Length As UInt32) As Byte()
        Using MS As New System.IO.MemoryStream()
            Dim Chunk(8191) As Byte
            Dim Remaining As Long = Length
            Do While Remaining > 0
                Dim Got As Integer = R.Read(Chunk, 0, CInt(Math.Min(Remaining, CLng(Chunk.Length))))
                If Got <= 0 Then Exit Do
                MS.Write(Chunk, 0, Got)
                Remaining -= Got
            Loop
            Return MS.ToArray()
        End Using
    End Function

#End Region

End Class

End Namespace
