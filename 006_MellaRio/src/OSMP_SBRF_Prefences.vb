''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally.
''' </summary>
Partial Friend Class OSMP_SBRF_Prefences

End Class
