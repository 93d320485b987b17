''' <summary>
''' The personal fee day of the selected clients: a day of the month (1 to 31), or the day of the tariff
''' (AsInTariff). The client list's menu reads both after OK.
''' </summary>
Partial Friend Class PersonalFeeDayOfMonthForm

End Class
