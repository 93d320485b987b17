' Serializes one payment record into a single XML element string, with the time passed through
' DateToBinary and From written as its integer value.
Imports System.Data.Common
Imports System.Text
Imports System.Threading
Imports System.Runtime
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation

Namespace ZentaLia
Partial Class SaveLoadCore3

    Friend Function GetPaymentXMLstring(Payment As Settings.PaymentInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            ' The same Enc is used when reading the bytes back, so the text decodes the way it was
            ' written.
            Dim MyXmlTextWriter As New System.Xml.XmlTextWriter(MyMemoryStream, Enc)

            MyXmlTextWriter.WriteStartElement("PaymentItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", Payment.GUID)
            MyXmlTextWriter.WriteAttributeString("Usr", Payment.Usr)
            MyXmlTextWriter.WriteAttributeString("Time", DateToBinary(Payment.Time))
            MyXmlTextWriter.WriteAttributeString("PaySize", Payment.PaySize)
            MyXmlTextWriter.WriteAttributeString("From", CInt(Payment.From))
            MyXmlTextWriter.WriteAttributeString("Comment", Payment.Comment)


            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            ' Flush pushes buffered output into the memory stream; without it the read below could
            ' come back empty or cut short.
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            ' Writing left the position at the end, so it must be rewound or ReadToEnd returns
            ' nothing.
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            ' The four leading spaces indent the element, giving e.g. "    <PaymentItem GUID=...
            ' />".
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ' After logging, the caller gets an empty string rather than an exception.
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function


End Class
End Namespace
