Imports System.ServiceProcess
Imports System.Net.Mail
Imports Ionic.Zip
Imports ZedGraph
Imports MessagingToolkit.QRCode.Codec

Partial Friend Class MainForm
    Inherits Form

End Class
