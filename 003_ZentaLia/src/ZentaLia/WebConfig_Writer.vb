#Region "Imports"
Imports System.Drawing.Drawing2D
Imports System.ServiceProcess
Imports System.Text.Encoding
Imports ZentaLia.Utils
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports Renci.SshNet.Sftp
#End Region
Namespace ZentaLia
Partial Class WebConfig_Writer
	Friend MyError As String = ""
	Friend IsTest As Boolean = False
	Friend Test_WEBFolder As String = ""
	Friend Test_SFTPFolder As String = ""
	Friend Test_WEB_FTP_Login As String = ""
	Friend Test_WEB_FTP_Pass As String = ""
	''' <summary>
	''' How the web folder is reached (direct, FTP or SFTP): the settings' path type when the writer is
	''' made.
	''' </summary>
	Friend ConfigPathType As Settings.ConfigPathTypeInfo = MyParams.ConfigPathType
End Class
End Namespace
