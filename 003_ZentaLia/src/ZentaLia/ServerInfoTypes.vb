Namespace ZentaLia

''' <summary>
''' A payment way the web cabinet offers: its name and its payment type (or plugin ID).
''' </summary>
Friend Class PluginWEBinfo
    Friend Name As String
    Friend PluginID As Long

    Friend Sub New(Name_ As String, PluginID_ As Long)
        Name = Name_
        PluginID = PluginID_
    End Sub
End Class

''' <summary>
''' A router thread (MT_ThreadController): the MT_Base that serves the routers and its thread.
''' </summary>
Friend Class MT_ControllerObject
    Friend MT_Base_Obj As MT_Base
    Friend MT_Base_Thread As Threading.Thread

    Friend Sub New(MT_Base_Obj_ As MT_Base, MT_Base_Thread_ As Threading.Thread)
        MT_Base_Obj = MT_Base_Obj_
        MT_Base_Thread = MT_Base_Thread_
    End Sub
End Class

''' <summary>
''' One tag of a payment template (e-mail or SMS): the text that stands beside the tag
''' (LikeParams), the tag (#USRLOGIN#, #CONTRACT#, ...), the text after the value (ParamNext) and
''' whether the value stands before LikeParams. RemovedChars is a row of characters each taken
''' out of the value; ReplacedChars holds pairs "ab" (a becomes b) split by spaces.
''' </summary>
Friend Class MailParamsData
    Friend LikeParams As String
    Friend TagName As String
    Friend EmailPaymentRemovedChars As New List(Of String)
    Friend EmailPaymentReplacedChars As New List(Of String)
    Friend ParamNext As String
    Friend AtFirstCharacterParam As Boolean

    Friend Sub New(LikeParams_ As String, TagName_ As String, RemovedChars As String, ReplacedChars As String, ParamNext_ As String, AtFirstCharacterParam_ As Boolean)
        LikeParams = If(LikeParams_, "")
        TagName = If(TagName_, "")
        For Each C As Char In If(RemovedChars, "")
            If C <> " "c Then EmailPaymentRemovedChars.Add(C)
        Next
        For Each Pair In If(ReplacedChars, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            EmailPaymentReplacedChars.Add(Pair)
        Next
        ParamNext = If(ParamNext_, "")
        AtFirstCharacterParam = AtFirstCharacterParam_
    End Sub
End Class

''' <summary>
''' A time interval of a tariff's speed schedule, as JsonConversionExtensions.CompactTimeSpan
''' writes it: hours StartTime to EndTime, the speeds, the correction, a comment, the day.
''' </summary>
Friend Class TimeSpanInfo
    Friend Access As Long
    Friend StartTime As Integer
    Friend EndTime As Integer
    Friend TopRx As Long
    Friend TopTx As Long
    Friend Correction As Single
    Friend Comment As String
    Friend GUID As Boolean
    Friend Day As Integer

    Friend Sub New(Access_ As Long, StartTime_ As Integer, EndTime_ As Integer, TopRx_ As Long, TopTx_ As Long, Correction_ As Single, Comment_ As String, GUID_ As Boolean, Day_ As Integer)
        Access = Access_
        StartTime = StartTime_
        EndTime = EndTime_
        TopRx = TopRx_
        TopTx = TopTx_
        Correction = Correction_
        Comment = Comment_
        GUID = GUID_
        Day = Day_
    End Sub
End Class

''' <summary>
''' Parts of a configuration that SaveLoadCore.ReadCFG takes from an import.
''' </summary>
Friend Enum ImportOptions
    Settings
    Clients
    Tariffs
    Groups
    Services
    Cashiers
    Routers
    Scripts
    LansAndFirewall
    IPpools
End Enum

''' <summary>
''' An open groups editor (the GRPForm_BG list).
''' </summary>
Friend Class GRP_BG_info
    Friend GRPForm_BG As GRPForm
End Class

''' <summary>
''' Fills the UsersList column of the given index on the main window's thread.
''' </summary>
Friend Delegate Sub FillTicketColumn_delg(ColumnIndex As Integer)

End Namespace
