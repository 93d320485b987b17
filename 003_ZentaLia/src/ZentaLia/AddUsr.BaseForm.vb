Imports System.ServiceModel
Imports MySql.Data.MySqlClient
Imports System.Math

Namespace ZentaLia
Partial Class AddUsr
    Inherits System.Windows.Forms.Form

End Class
End Namespace
