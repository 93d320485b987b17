Partial Module Core
    ''' <summary>
    ''' The scripts monitor: BG_Class.GO runs its Go on the thread "Scripts_Monitor".
    ''' </summary>
    Friend Script_BG As New ScriptEngine("", "")

    ''' <summary>
    ''' Queues the script to run for the client (CLIENTEXT holds his login). ObjType and ObjGUID
    ''' name the tariff, group or other object whose change starts it. The scripts monitor
    ''' (Script_BG) runs the queue.
    ''' </summary>
    Friend Sub RunScript(Script As ScriptInfo, Usr As User, ObjType As Settings.ScritStackObjectType, ObjGUID As Long)
        SyncLock MyParams.ScriptsStack
            MyParams.ScriptsStack.Add(New Settings.TriggerStackInfo(Script.GUID, Usr, ObjType, ObjGUID))
        End SyncLock
    End Sub
End Module
