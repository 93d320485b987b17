Imports System.Xml

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' A console's trigger (the lists window's add and edit): the trigger's XML in element 1. A
    ''' trigger of an unknown GUID is added, one of a known GUID replaces it; every console gets
    ''' the triggers again.
    ''' </summary>
    Friend Sub Service_ADD_TRIGGER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse MyCommand.Length < 2 Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.ProcessScripts) Then Exit Sub
            Dim Doc As New XmlDocument
            Doc.LoadXml(MyCommand(1))
            Dim T As Settings.TriggerInfo = SLC2.GetTriggerFromXML(Doc.FirstChild)
            If IsNothing(T) Then Exit Sub
            SyncLock MyParams.Triggers
                Dim Index As Integer = FindIndexCore.FindTriggerIndexFromGUID(T.GUID)
                If Index < 0 Then MyParams.Triggers.Add(T) Else MyParams.Triggers(Index) = T
            End SyncLock
            SendTriggersToAll(SBG)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the triggers of the GUIDs in elements 1 and on; every console gets the triggers
    ''' again.
    ''' </summary>
    Friend Sub Service_REMOVE_TRIGGER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.ProcessScripts) Then Exit Sub
            SyncLock MyParams.Triggers
                For i As Integer = 1 To MyCommand.Length - 1
                    Dim Index As Integer = FindIndexCore.FindTriggerIndexFromGUID(CLng(MyCommand(i)))
                    If Index > -1 Then MyParams.Triggers.RemoveAt(Index)
                Next
            End SyncLock
            SendTriggersToAll(SBG)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub SendTriggersToAll(SBG As ServiceBG)
        If IsNothing(SBG) OrElse IsNothing(SVCc) Then Exit Sub
        For i As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
            SBG.SendTriggers(SVCc.ConnectedTerminals(i))
        Next
    End Sub

End Module
End Namespace
