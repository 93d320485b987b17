''' <summary>
''' The money accounts window, opened from the main window and from the payments window.
''' </summary>
Partial Friend Class MoneyAccountsFRM

End Class
