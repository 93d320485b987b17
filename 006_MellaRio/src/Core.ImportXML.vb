Partial Module Core
    Public Sub ImportFromXML()
        Try
            Dim OFD As OpenFileDialog
            OFD = New OpenFileDialog With {.Filter = Strings(653)}
            If OFD.ShowDialog = DialogResult.OK Then
                Dim XMLImp As XMLImport
                XMLImp = New XMLImport
                If XMLImp.ShowDialog = DialogResult.OK Then
                    SLC.ReadCFG(OFD.FileName, True, XMLImp.RestoreOptions)
                    ' Kept at once: the imported clients go to the database, the rest to the configuration.
                    SLC.SaveCFG(True)
                    GetYesOrNo(Strings(46), "", vbInformation, 3, False, DialogResult.OK)
                End If
            End If
            ' Runs even when either dialog is cancelled, so the group and tariff counts are always
            ' recalculated.
            CalcUsersInGroupsAndTarifs()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
End Module
