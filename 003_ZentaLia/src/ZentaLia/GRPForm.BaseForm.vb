Imports System.Net.Mail
Imports MySql.Data.MySqlClient
Imports Ionic.Zip
Imports ZentaLia.NetFlow
Imports ZentaLia.Global

Namespace ZentaLia
Partial Class GRPForm
    Inherits System.Windows.Forms.Form
End Class
End Namespace
