Namespace ZentaLia
    Partial Class User

        ''' <summary>
        ''' True for a hotspot client.
        ''' </summary>
        Friend ReadOnly Property User_Hotspot As Boolean
            Get
                Return Autorize.HotSpot
            End Get
        End Property

        ''' <summary>
        ''' The client's address record with this IP, given as a number or as text; Nothing when
        ''' it has none.
        ''' </summary>
        Friend Function FindIPIndex(IP As Object) As Settings.IP_MAC_Info
            Try
                For Each ipm In Autorize.IP_MAC
                    If TypeOf IP Is String Then
                        If ipm.IP = CStr(IP) Then Return ipm
                    ElseIf ConvertIPtoINT(ipm.IP) = CInt(IP) Then
                        Return ipm
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Takes the deleted client out of the quick search list.
        ''' </summary>
        Friend Sub DeInitDeletedSearchUser()
            JsonConversionExtensions.DeInitDeletedSearchUser(Me)
        End Sub

        Partial Friend Class UserActiveStatus
            ''' <summary>
            ''' The router the client's last activity came from (0: none).
            ''' </summary>
            Friend _LastActivityFromTikGUID As Long = 0
            Friend Property LastActivityFromTikGUID As Long
                Get
                    Return _LastActivityFromTikGUID
                End Get
                Set(value As Long)
                    _LastActivityFromTikGUID = value
                End Set
            End Property

            ''' <summary>
            ''' Hashes of the client's rows last written to the web tables.
            ''' </summary>
            Friend _SQL_users_Data As Integer = 0
            Friend _SQL_users_Data2 As Integer = 0

            ''' <summary>
            ''' The client's rows last written to the web tables.
            ''' </summary>
            Friend SQL_users_Data As Object
            Friend SQL_user_stat_Data As Object
            Friend SQL_users_Data2 As Object
            Friend SQL_user_stat_Data2 As Object
            Friend SQL_trafofday_Data2 As Object

            ''' <summary>
            ''' Session ids of the client's dial-in connections, by address position.
            ''' </summary>
            Friend SessionIDs As New List(Of String)
            Friend ReadOnly Property ID(Index As Integer) As String
                Get
                    If Index >= 0 And Index < SessionIDs.Count Then Return SessionIDs(Index)
                    Return ""
                End Get
            End Property

            ''' <summary>
            ''' The client's connection state (held in its billing data).
            ''' </summary>
            Friend Property Connected As Boolean
                Get
                    Return Parent.Billing.Connected
                End Get
                Set(value As Boolean)
                    Parent.Billing.Connected = value
                End Set
            End Property

            ''' <summary>
            ''' The time of the client's last activity (held in its billing data).
            ''' </summary>
            Friend Property LastActiveTime2 As Date
                Get
                    Return Parent.Billing.LastActiveTime2
                End Get
                Set(value As Date)
                    Parent.Billing.LastActiveTime2 = value
                End Set
            End Property

            ''' <summary>
            ''' The caller id of the client's first address; setting it sets every address's.
            ''' </summary>
            Friend Property CallerID As String
                Get
                    If Parent.Autorize.IP_MAC.Count = 0 Then Return ""
                    Return Parent.Autorize.IP_MAC(0).CallerID
                End Get
                Set(value As String)
                    For Each ipm In Parent.Autorize.IP_MAC
                        ipm._CallerID = value
                    Next
                End Set
            End Property
        End Class

        Partial Class BillingInfo
            ''' <summary>
            ''' The speed, priority and burst last written to the routers.
            ''' </summary>
            Friend PrevSetRx As Long = -1
            Friend PrevSetTx As Long = -1
            Friend PrevPriority As Integer
            Friend PrevBurstTime As Integer
            Friend PrevBurstProz As Integer = 0

            ''' <summary>
            ''' The client is uploaded to the long-distance operator.
            ''' </summary>
            Friend DalnevelUploaded As Boolean

            ''' <summary>
            ''' The first and second low-balance messages were sent (by days and by money).
            ''' </summary>
            Friend Property SMSFirstSend As Boolean
                Get
                    Return SMSFirstSend_ByDays Or SMSFirstSend_ByMoney
                End Get
                Set(value As Boolean)
                    SMSFirstSend_ByDays = value
                    SMSFirstSend_ByMoney = value
                End Set
            End Property
            Friend Property SMSSecondSend As Boolean
                Get
                    Return SMSSecondSend_ByDays Or SMSSecondSend_ByMoney
                End Get
                Set(value As Boolean)
                    SMSSecondSend_ByDays = value
                    SMSSecondSend_ByMoney = value
                End Set
            End Property

            ''' <summary>
            ''' The per-router interfaces the client is balanced to.
            ''' </summary>
            Friend _LansFromBallance As New List(Of LansAndTiks)

            Partial Class ScheduledPayingInfo
                ''' <summary>
                ''' Who starts a system payment of the block; no system payment of this part is
                ''' started so, so these never match a stored one.
                ''' </summary>
                Friend Enum IntPayInitializerTypeEnum
                    FullBlock = 100
                End Enum
                Friend Enum SystemPaymentInitializer
                    DailyFinancialBlock = 101
                End Enum
            End Class
        End Class
    End Class
End Namespace
