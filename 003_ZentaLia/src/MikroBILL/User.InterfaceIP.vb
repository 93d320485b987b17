' Reports whether billing info requires setting an interface IP by checking the authorization
' interface name, then the group flag, then each current service's destination service.
Imports System.Net.Sockets
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Friend Class User
    Implements ICloneable

    Partial Friend Class BillingInfo
        Implements ICloneable

        Friend ReadOnly Property NeedToSetInterfaceIP As Boolean
            Get
                Try
                    ' An empty interface name returns False before any flag is read.
                    If Parent.Autorize.InterfaseName.Length = 0 Then Return False
                    If Group.SetInterfaceIP Then Return True
                    ' Walks services last to first and skips entries that have no destination
                    ' service.
                    For i = CurServices.Count - 1 To 0 Step -1
                        Dim servinf As CurServiceInfo = CurServices(i)
                        Dim CurService = servinf.DstService
                        If Not IsNothing(CurService) Then
                            If CurService.SetInterfaceIP Then Return True
                        End If
                    Next
                Catch ex As Exception
                    ' Any exception is logged and the property then returns False.
                    ErrorToLog(ex)
                End Try
                Return False
            End Get
        End Property

    End Class
End Class
End Namespace
