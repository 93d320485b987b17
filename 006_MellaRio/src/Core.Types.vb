' Shared declarations used across the Core module: enums that pick a message provider, a traffic
' reset scope, an HTTP verb or a request body format, small value structures for sort keys, speeds
' and user records, and Win32 interop types. The types carry data only and have no behaviour of
' their own. The partial module lets other Core files use the Private members as well.
Partial Module Core

    ''' <summary>
    ''' The bits mirror the Win32 process access rights and are combined with Or; All is the full
    ''' process access mask, not a combination of the members listed below it.
    ''' </summary>
    Private Enum ProcessAccessFlags As UInteger
        All = &H1F0FFF
        Terminate = &H1
        CreateThread = &H2
        VMOperation = &H8
        VMRead = &H10
        VMWrite = &H20
        DupHandle = &H40
        SetInformation = &H200
        QueryInformation = &H400
        Synchronize = &H100000
    End Enum

    ''' <summary>
    ''' Members take implicit values from 0 in declaration order, so any stored or transmitted
    ''' number depends on position. Inserting a member in the middle shifts every later value.
    ''' </summary>
    Public Enum SMScard
        smspilot_ru = 0
        smsclub_mobi
        bulksms_md
        usbmodem
        usbmodem2
        sms_mir_ru
        customapi
        sms1000
        TelegramBot
        Express_Sms_ru
        Mobipace_com
        Eskiz_uz
        MaxBot
    End Enum

    ''' <summary>
    ''' The implicit values are 0, 1 and 2, so the order fixes the numbers that are compared or
    ''' stored.
    ''' </summary>
    Public Enum ResetTrafficInfo As Integer
        DayTraffic
        MonthTraffic
        AllTraffic
    End Enum

    Public Enum WEB_Request_Action As Integer
        rGET
        rPOST
        rPUT
        rDELETE
        rPATCH
    End Enum

    Public Enum WEB_CONTENT_TYPE As Integer
        URLENCODE
        JSON
        XML
    End Enum

    ''' <summary>
    ''' Each field is one possible sort key of a different kind, so a single array can be sorted by
    ''' text, number or date while id still points back to the source entry.
    ''' </summary>
    Friend Structure SortStruct2
        Dim id As Long
        Dim val_str As String
        Dim val_int As Decimal
        Dim val_date As DateTime
    End Structure

    Friend Structure SpeedData
        Dim Rx As Long
        Dim Tx As Long
    End Structure

    ''' <summary>
    ''' Being a Structure, assigning or passing a TIUser copies every field. Changing a copy leaves
    ''' the original unchanged.
    ''' </summary>
    Friend Structure TIUser
        Dim Name As String
        Dim GUID As String
        Dim Cash As Decimal
        Dim Traffic As Decimal
        Dim Autorized As Boolean
        Dim IP As String
        Dim Group As String
        Dim StatusON As Boolean
        Dim MAC As String
        Dim DialIn As Boolean
        Dim LimRx As Integer
        Dim LimTx As Integer
        Dim Login As String
        Dim Password As String
    End Structure

    Friend Structure UsersReturnInfo
        Dim Autorize As String
        Dim Billing As String
        Dim MonthTrafLimits As String
        Dim DayTrafLimits As String
        Dim PersonalInfo As String
        Dim TimeBillingData As String
    End Structure

    ''' <summary>
    ''' The values follow the Win32 SHGFI_ constants and are combined with Or. SHGFI_LARGEICON is
    ''' zero, so a large icon is the result whenever SHGFI_SMALLICON is not set.
    ''' </summary>
    Public Enum ShellFileInfoFlags As Integer
        SHGFI_ATTRIBUTES = &H800
        ' get attributes
        SHGFI_ATTR_SPECIFIED = &H20000
        ' get only specified attributes
        SHGFI_DISPLAYNAME = &H200
        ' get display name
        SHGFI_EXETYPE = &H2000
        ' return exe type
        SHGFI_ICON = &H100
        ' get icon
        SHGFI_ICONLOCATION = &H1000
        ' return icon location
        SHGFI_LARGEICON = &H0
        ' get large icon
        SHGFI_LINKOVERLAY = &H8000
        ' put a link overlay on icon
        SHGFI_OPENICON = &H2
        ' get open icon
        SHGFI_PIDL = &H8
        ' pszPath is a pidl
        SHGFI_SELECTED = &H10000
        ' show icon in selected state
        SHGFI_SHELLICONSIZE = &H4
        ' get shell size icon
        SHGFI_SMALLICON = &H1
        ' get small icon
        SHGFI_SYSICONINDEX = &H4000
        ' get system icon index
        SHGFI_TYPENAME = &H400
        ' get type name
        SHGFI_USEFILEATTRIBUTES = &H10 ' use passed dwFileAttribute
    End Enum

    ''' <summary>
    ''' The field order and the fixed ByValTStr sizes of 260 and 80 characters must match the native
    ''' SHFILEINFO layout, or marshalled data lands in the wrong fields.
    ''' </summary>
    Friend Structure SHFILEINFO
        Public hIcon As IntPtr
        ' : icon
        Public iIcon As Integer
        ' : icoIndex
        Public dwAttributes As UInt32
        ' SFGAO_ flags
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szDisplayName As String
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=80)>
        Public szTypeName As String
    End Structure

    ''' <summary>
    ''' The signature matches a Win32 window procedure. An instance handed to native code must stay
    ''' referenced for as long as native code can call it.
    ''' </summary>
    Private Delegate Function WndProcDelegate(hWnd As IntPtr, msg As UInteger, wParam As IntPtr, lParam As IntPtr) As IntPtr

End Module
