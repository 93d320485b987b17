Imports Xunit
Imports ZentaLia

''' <summary>
''' Triggers: which triggers an event starts and how their scripts reach the scripts monitor's
''' queue (MyParams.ScriptsStack); the trigger queue of the clients (MyParams.TriggerStack).
''' </summary>
<Collection("Core state")>
Public Class TriggerTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    Private Shared Function AddScript(GUID As Long) As ScriptInfo
        Dim SI As New ScriptInfo("script" & GUID, "", 1, Date.MinValue, 0, True, GUID, New Boolean(30) {}, New Boolean(23) {})
        Core.MyParams.ScriptsList.Add(SI)
        Return SI
    End Function

    Private Shared Function AddTrigger(GUID As Long, TrigType As Core.TriggerTypeInfo, Enabled As Boolean, ScriptGUID As Long, ParamArray Linked As Long()) As Settings.TriggerInfo
        Dim T As New Settings.TriggerInfo(GUID, "trigger" & GUID, TrigType, Enabled, 0, "", ScriptGUID, "", True, 0, 0, 0, 0)
        T.LinkedObjects.AddRange(Linked)
        Core.MyParams.Triggers.Add(T)
        Return T
    End Function

    <Fact>
    Public Sub ServiceEditedQueuesTheScriptsOfTheEnabledTriggersLinkedToTheService()
        Dim Service As New Settings.CustomServiceInfo()
        Service._GUID = 55555555555
        Dim Linked = AddScript(10001)
        Dim ToAll = AddScript(10002)
        AddScript(10003)
        AddScript(10004)
        AddTrigger(20001, Core.TriggerTypeInfo.ServiceEdited, True, 10001, 55555555555)
        AddTrigger(20002, Core.TriggerTypeInfo.ServiceEdited, True, 10002, Core.TRIGGER_ALL_OBJECTS)
        AddTrigger(20003, Core.TriggerTypeInfo.ServiceEdited, True, 10003, 66666666666)
        AddTrigger(20004, Core.TriggerTypeInfo.ServiceEdited, False, 10004, 55555555555)
        AddTrigger(20005, Core.TriggerTypeInfo.TariffEdited, True, 10004, 55555555555)

        Core.Trigger_ServiceEdited(Service)

        Dim Queued = Core.MyParams.ScriptsStack.Select(Function(I) I.TriggerGUID).OrderBy(Function(G) G).ToList
        Assert.Equal(New List(Of Long) From {Linked.GUID, ToAll.GUID}, Queued)
        Assert.All(Core.MyParams.ScriptsStack, Sub(I)
                                                   Assert.Equal(Settings.ScritStackObjectType.Service, I.ObjType)
                                                   Assert.Equal(55555555555L, I.ObjGUID)
                                               End Sub)
        Assert.Equal(1L, Core.MyParams.Triggers(0).RunsCount)
    End Sub

    <Fact>
    Public Sub ScriptsMonitorRunsTheQueuedTriggersAndLeavesOtherItems()
        Dim SI = AddScript(10011)
        AddTrigger(20011, Core.TriggerTypeInfo.BalanceChanged, True, 10011, Core.TRIGGER_ALL_OBJECTS)
        Dim Other As New Settings.TriggerStackInfo(123456789, Nothing, Settings.ScritStackObjectType.Other, 0)
        Core.MyParams.TriggerStack.Add(New Settings.TriggerStackInfo(20011, Nothing, Settings.ScritStackObjectType.Other, 0, 1.5, Nothing))
        Core.MyParams.TriggerStack.Add(Other)

        Dim Monitor As New ScriptEngine("", "")
        Monitor.ProcessScripts(Now)

        Assert.Equal(1L, SI.RunsCount)
        Assert.Equal(0, Core.MyParams.ScriptsStack.Count)
        Assert.Equal(1, Core.MyParams.TriggerStack.Count)
        Assert.Same(Other, Core.MyParams.TriggerStack(0))
    End Sub

    <Fact>
    Public Sub AddressListEntriesBecomeRanges()
        Dim R = Core.GetAddressesRangeFromLanList("10.0.0.5/30||192.168.1.10-192.168.1.20" & vbCrLf & "8.8.8.8||host.example")
        Assert.Equal(4, R.Count)
        Assert.Equal({"10.0.0.4", "10.0.0.7"}, {R(0).StartIP, R(0).StopIP})
        Assert.Equal({"192.168.1.10", "192.168.1.20"}, {R(1).StartIP, R(1).StopIP})
        Assert.Equal({"8.8.8.8", "8.8.8.8"}, {R(2).StartIP, R(2).StopIP})
        Assert.False(R(0).IsHost Or R(1).IsHost Or R(2).IsHost)
        Assert.True(R(3).IsHost)
        Assert.Equal("host.example", R(3).OrigString)
    End Sub

    <Fact>
    Public Sub ServicesAreOrderedAsATreeAndNoneIsLost()
        Dim Parent As New Settings.CustomServiceInfo() With {.Name = "parent"}
        Parent._GUID = 30001
        Dim Child As New Settings.CustomServiceInfo() With {.Name = "child", .RootService = 30001}
        Child._GUID = 30002
        Dim Orphan As New Settings.CustomServiceInfo() With {.Name = "orphan", .RootService = 39999}
        Orphan._GUID = 30003
        Core.MyParams.ClientServices = New List(Of Settings.CustomServiceInfo) From {Child, Orphan, Parent}

        Dim NewList As New List(Of Settings.CustomServiceInfo)
        Dim Count As Integer = 0
        Core.ProcessRootServices(NewList, 0, Count)

        Assert.Equal(3, Count)
        Assert.Equal(3, NewList.Count)
        Assert.True(NewList.IndexOf(Parent) + 1 = NewList.IndexOf(Child))
        Assert.Equal(1, Child.RootLevel)
        Assert.Equal(0, Orphan.RootLevel)
    End Sub

End Class
