Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Reads the main settings written by SaveLoadCore3.GetParamXMLstring (the attribute
    ''' MainSettings of /MikroBill_config/Program, made by Settings.GetParamString) into MyParams.
    ''' The values stand in the order of Settings.MainSettingsNames; a file with fewer values
    ''' leaves the later settings as they are. A value that cannot be read is logged and skipped.
    ''' </summary>
    Friend Sub GetParamsFromXML(ConfFile As XmlDocument, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999)
        Dim ProgramNode As XmlNode = ConfFile.SelectSingleNode("/MikroBill_config/Program")
        If IsNothing(ProgramNode) Then Exit Sub
        If IsNothing(ProgramNode.Attributes("MainSettings")) Then Exit Sub
        Dim Values() As String = Split(ProgramNode.Attributes("MainSettings").Value, "||")
        For i As Integer = 0 To Math.Min(Values.Length, Settings.MainSettingsNames.Length) - 1
            Try
                MyParams.SetMainSetting(Settings.MainSettingsNames(i), Values(i))
            Catch ex As Exception
                ErrorToLog(ex, Settings.MainSettingsNames(i), False, False, False)
            End Try
        Next
    End Sub
End Class
End Namespace
