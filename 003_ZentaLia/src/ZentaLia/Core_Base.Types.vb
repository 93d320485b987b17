Imports System.Runtime.InteropServices

' Types of the Core module that the server's code names as Core.X or Core_Base.X.
Partial Module Core

#Region "Router objects and fields"
    ''' <summary>
    ''' Which address list of a router an address-list record (MTRI.MTRI_Type) belongs to.
    ''' </summary>
    Friend Enum AdrListType
        NONE = 0
        Def = 1
        OnUsrAdrList = 2
        OffUsrAdrList = 3
        AllUsrAdrList = 4
        AllDrop = 5
        WhiteUsrAdrList = 6
        GroupAdrList = 7
        BalanceAdrListID = 8
        CreditAdrList = 9
        TurboAdrListID = 10
        DelayedPayAdrListID = 11
        ServiceAdrList = 12
        TariffOnAdrList = 13
        TariffOffAdrList = 14
    End Enum

    ''' <summary>
    ''' Lists a connected console has asked to be kept informed of (ConnectedTerminalInfo.ActiveActions).
    ''' </summary>
    Friend Enum TerminalActiveActionsInfo
        UsersList = 0
        RemovedUsersList = 1
    End Enum
#End Region

#Region "Traffic flows and sorting"
    ''' <summary>
    ''' One row of a flow table, in the column order FlowMonitor writes: client ShortGUID2, Unix
    ''' time, address, port - 32768, protocol and direction, size, Acc_index and host.
    ''' </summary>
    Friend Class FlowStruct
        Friend UsrGuid As Integer
        Friend ActionDate As Long
        Friend IP As Integer
        Friend Port As Int16
        Friend ProtoAndDirection As Byte
        Friend TrafSize As Long
        Friend AccIndex As Integer
        Friend Host As String
    End Class

    ''' <summary>
    ''' A flow row as the activity window reads it (SQL.ReadSQLFlow2): the columns of FlowStruct.
    ''' </summary>
    Friend Class FlowStruct2
        Inherits FlowStruct
    End Class

    ''' <summary>
    ''' The sort key of one flow row (FlowSorter2): the row index and its key as a number or a text.
    ''' </summary>
    Friend Structure SortStruct
        Dim id As Long
        Dim val_int3 As Long
        Dim val_str As String
        Dim val_date As Date
    End Structure

    ''' <summary>
    ''' The sort key of one list row: the row index and its key as a number, a text or a date.
    ''' </summary>
    Friend Class SortArr
        Friend id As Long
        Friend val_str As String
        Friend val_int As Decimal
        Friend val_int2 As Decimal
        Friend val_int3 As Long
        Friend val_date As Date
    End Class

    ''' <summary>
    ''' Descending comparisons of SortArr keys (text, number, date).
    ''' </summary>
    Friend Function SortByNameTextDesc(x As SortArr, y As SortArr) As Integer
        Return Comparer(Of String).Default.Compare(y.val_str, x.val_str)
    End Function

    Friend Function SortByNameIntDesc(x As SortArr, y As SortArr) As Integer
        Return Comparer(Of Decimal).Default.Compare(y.val_int, x.val_int)
    End Function

    Friend Function SortByNameDateDesc(x As SortArr, y As SortArr) As Integer
        Return Comparer(Of Date).Default.Compare(y.val_date, x.val_date)
    End Function

    Friend Function SortStruct2_CompareSTR(x As SortStruct2, y As SortStruct2) As Integer
        Return Comparer(Of String).Default.Compare(x.val_str, y.val_str)
    End Function

    Friend Function SortStruct2_CompareINT(x As SortStruct2, y As SortStruct2) As Integer
        Return Comparer(Of Decimal).Default.Compare(x.val_int, y.val_int)
    End Function

    Friend Function SortStruct2_CompareDAT(x As SortStruct2, y As SortStruct2) As Integer
        Return Comparer(Of Date).Default.Compare(x.val_date, y.val_date)
    End Function

    ''' <summary>
    ''' The flow filter of the activity window: each Use... flag switches its condition on.
    ''' </summary>
    Friend Class ActivityFilterInfo
        Friend UseFilter As Boolean
        Friend UseIPFilter As Boolean
        Friend IP As Integer
        Friend UsePortFilter As Boolean
        Friend Port As Integer
        Friend UseProtocolFilter As Boolean
        Friend Protocol As Integer
        Friend UseSizeFilter As Boolean
        Friend Size As Long
        Friend UseHostFilter As Boolean
        Friend Host As String = ""
    End Class

    ''' <summary>
    ''' The resolved host name of an address, kept in ResolveCache in IP order.
    ''' </summary>
    Friend Class HostItem
        Friend IP As Integer
        Friend IP_Bytes As Byte()
        Friend Host As String
        Friend Finished As Boolean
        Friend ResolveTime As Date = Now

        Sub New(IP_ As Integer, IP_Bytes_ As Byte(), Host_ As String)
            IP = IP_
            IP_Bytes = IP_Bytes_
            Host = Host_
        End Sub

        ''' <summary>
        ''' Puts the item into ResolveCache at its place in IP order, or refreshes the item of the
        ''' same address; Locked tells that the caller already holds the cache's lock.
        ''' </summary>
        Friend Sub InsertInCache(Locked As Boolean)
            If Locked Then
                InsertInCacheCore()
            Else
                SyncLock ResolveCache
                    InsertInCacheCore()
                End SyncLock
            End If
        End Sub

        Private Sub InsertInCacheCore()
            ResolveTime = Now
            Dim Lo As Integer = 0, Hi As Integer = ResolveCache.Count - 1
            While Lo <= Hi
                Dim Mid As Integer = (Lo + Hi) \ 2
                If ResolveCache(Mid).IP = IP Then
                    ResolveCache(Mid) = Me
                    Exit Sub
                End If
                If ResolveCache(Mid).IP < IP Then Lo = Mid + 1 Else Hi = Mid - 1
            End While
            ResolveCache.Insert(Lo, Me)
        End Sub
    End Class
    ''' <summary>
    ''' A lan list linked to a group as its configuration stores it (GroupReturnInfo.LinkedLanLists):
    ''' the "||"-joined general fields, the traffic limits and the time billing data.
    ''' </summary>
    Friend Class LinkedListInfo
        Friend General As String = ""
        Friend DayTrafLimits As String = ""
        Friend MonthTrafLimits As String = ""
        Friend TimeBillingData As String = ""
    End Class
#End Region

#Region "Money"
    ''' <summary>
    ''' A receipt written beside a payment: SQL_BG2 puts it in `receipts` under the payment's id.
    ''' </summary>
    Friend Class ReceiptObjectInfo
        Friend Usr As User
        Friend MoneyTime As Date
        Friend Cash As Decimal
        Friend Comment As String
        Friend VAT As Single

        Sub New(Usr_ As User, MoneyTime_ As Date, Cash_ As Decimal, Comment_ As String, VAT_ As Single)
            Usr = Usr_
            MoneyTime = MoneyTime_
            Cash = Cash_
            Comment = Comment_
            VAT = VAT_
        End Sub
    End Class
#End Region

#Region "Win32"
    ''' <summary>
    ''' The Win32 LVITEM structure of LVM_SETITEMSTATE.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Friend Structure LVITEM
        Friend mask As Integer
        Friend iItem As Integer
        Friend iSubItem As Integer
        Friend state As Integer
        Friend stateMask As Integer
        Friend pszText As String
        Friend cchTextMax As Integer
        Friend iImage As Integer
        Friend lParam As IntPtr
        Friend iIndent As Integer
    End Structure
#End Region


    ''' <summary>
    ''' A script variable (ScriptEngine.Variables) or a global one (MyParams.GlobalVariables).
    ''' Value holds text, a number, True/False or an array.
    ''' </summary>
    Friend Class VariablesInfo
        Friend Name As String = ""
        Friend Value As Object

        Public Sub New(Name_ As String, Value_ As Object)
            Name = Name_
            Value = Value_
        End Sub
    End Class
End Module
