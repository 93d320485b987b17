Imports System.Security.Cryptography
Imports System.Text

Namespace ZentaLia
Class Guard
    Friend Sub Go()
        Try

            ' Service mode skips the integrity check entirely.
            If Not MyParams.ServiceMode Then
                Dim bytes() = IO.File.ReadAllBytes(Application.ExecutablePath)

                Dim resstr As Byte() = {124, 42, 126, 45, 62}
                Dim resstr1 As Byte() = {60, 45}

                Dim stPos As Integer = BinaryFind(bytes, resstr)
                If stPos > 0 Then
                    Dim endPos As Integer = BinaryFind(bytes, resstr1, stPos)
                    Dim lstArr = New List(Of Byte)
                    ' Both markers must be found and lie at most 999 bytes apart, or the check
                    ' fails.
                    If endPos > 0 And (endPos - stPos) <= 999 Then
                        lstArr.AddRange(bytes)
                        ' Cuts the bytes between the end of the 5-byte start marker and the end
                        ' marker, so whatever sits there does not affect the hash. With stPos=100
                        ' and endPos=140, bytes 105 to 139 are removed.
                        lstArr.RemoveRange(stPos + 5, endPos - stPos - 5)
                        Dim hash_ As Byte()

                        Dim hasher As MD5 = MD5.Create()
                        hash_ = hasher.ComputeHash(lstArr.ToArray)

                        Dim res As String = PrintByteArray(hash_)
                        Dim crc As String = ""
                        Dim ix As Integer = InStr(My.Resources.zCHANCE, "|*~->")
                        If ix > 0 Then
                            Dim idx As Integer = InStr(ix, My.Resources.zCHANCE, "<-")
                            If idx > 0 Then
                                crc = Mid(My.Resources.zCHANCE, ix + 5, My.Resources.zCHANCE.Length - ix - 5 - 1).Trim()
                            End If
                        End If

                        ' The comparison is case-sensitive against uppercase hex. An empty crc
                        ' always mismatches.
                        If res <> crc Then
                            WriteToLog("CRC hash mismatch!", False)
                            MsgBox("CRC hash mismatch!", MsgBoxStyle.Critical)
                            Core_Win.WaitALittle(1, False)
                            End
                        End If
                        ' Only a matching hash reaches this line. Any other path falls through to
                        ' the not-found exit.
                        Exit Sub
                    End If
                End If
                WriteToLog("Guard resource not found!", False)
                MsgBox("Guard resource not found!", MsgBoxStyle.Critical)
                Core_Win.WaitALittle(1, False)
                End
            End If
        Catch ex As Exception
            ' Any exception ends the process; in service mode it does so without a message.
            If Not MyParams.ServiceMode Then MsgBox("Guard error!", MsgBoxStyle.Critical)
            End
        End Try
    End Sub
    Private Function BinaryFind(ByVal ByteBuffer() As Byte, ByVal StringBytes() As Byte, Optional ByVal StartIndex As Integer = 0) As Integer
        ' Stopping at Length minus pattern length keeps i+k inside the buffer. The function
        ' returns the first match index or -1.
        Dim end_ As Integer = ByteBuffer.Length - StringBytes.Length
        For i = StartIndex To end_
            If ByteBuffer(i) = StringBytes(0) Then
                Dim k As Integer = 1
                Do While k < StringBytes.Length AndAlso ByteBuffer(i + k) = StringBytes(k)
                    k += 1
                Loop
                If k = StringBytes.Length Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
    Private Function PrintByteArray(ByVal array As Byte()) As String
        Dim builder As New StringBuilder()
        For i = 0 To array.Length - 1

            ' Two uppercase digits per byte, so 10 becomes "0A" and an MD5 hash gives 32
            ' characters.
            builder.Append(String.Format("{0:X2}", array(i)))
        Next
        Return builder.ToString()
    End Function
End Class
End Namespace
