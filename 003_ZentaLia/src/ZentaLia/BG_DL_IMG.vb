' Downloads an image synchronously: GO requests the URL set by the constructor and decodes the
' response stream into IMG.
Imports System.Drawing
Imports System.IO
Imports System.Net

Namespace ZentaLia
Class BG_DL_IMG
    Friend IMG As Image
    Friend URL As String = ""

    Public Sub New(ByVal URL_ As String)
        URL = URL_
    End Sub

    Friend Sub GO()
        ' On any failure IMG keeps its previous value, which starts as Nothing.
        Try
            Using resp As WebResponse = WebRequest.Create(URL).GetResponse
                Using srm As Stream = resp.GetResponseStream
                    IMG = Image.FromStream(srm)
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
