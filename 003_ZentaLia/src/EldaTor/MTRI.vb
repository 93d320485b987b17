' Declares one part of the partial MTRI class, adding a Table string field.
Imports System.Text

Namespace ZentaLia
Partial Class MTRI
    Friend Table As String = ""
End Class
End Namespace
