''' <summary>
''' The settings of the discounts for timely payment, opened modally from the settings window
''' (MyConfig_new) by a cashier with the Administration right.
''' </summary>
Partial Friend Class DiscoutnSettings

End Class
