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

    ''' <summary>
    ''' Any failure is caught, and IMG then keeps its previous value, Nothing before the first
    ''' success.
    ''' </summary>
    Friend Sub GO()
        Try
            Dim srm As Stream = WebRequest.Create(URL).GetResponse.GetResponseStream
            IMG = Image.FromStream(srm)
            srm.Dispose()
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
