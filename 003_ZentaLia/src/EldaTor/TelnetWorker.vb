' Declares the SSH.NET shell stream field in TelnetWorker's partial class.
Imports System.Threading
Imports Renci.SshNet

Namespace ZentaLia
Partial Class TelnetWorker
    Friend SSHShellStream As ShellStream
End Class
End Namespace
