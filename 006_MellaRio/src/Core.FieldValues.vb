Imports System.IO

Partial Module Core



    Friend Function GetFieldValue(ByVal Usr As User, ByVal FieldGUID As Long) As String
        Try
            Dim MyField As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInUser(Usr, FieldGUID)
            If Not IsNothing(MyField) Then
                Return MyField.FieldValue
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return ""
    End Function

    Friend Sub StartShortcut(ByVal Usrs() As User, ByVal GUID As Long, ByRef NowClosing As Boolean)
        Try
            Dim MyShortcut As Settings.ShortcutInfo = FindIndexCore.FindShortcuts(GUID)
            If Not IsNothing(MyShortcut) Then
                Select Case MyShortcut.ShortcutType
                    Case Settings.ShortcutInfo.ShortcutTypeInfo.ShellCommandOnClient
                        For Each Usr As User In Usrs
                            If MyShortcut.Command.Trim.ToLower.StartsWith("https://") Or MyShortcut.Command.Trim.ToLower.StartsWith("http://") Then
                                System.Diagnostics.Process.Start(ProcessTelnetTags(Usr, MyShortcut.Command))
                            Else
                                Shell(ProcessTelnetTags(Usr, MyShortcut.Command), AppWinStyle.NormalFocus)
                            End If
                        Next
                    Case Settings.ShortcutInfo.ShortcutTypeInfo.ShellCommandWithIntegratedFile
                        If MyShortcut.LinkedObject > -1 Then
                            If MyShortcut.LinkedObject > -1 Then
                                Dim MyFileName As String = MyShortcut.CRC & "_" & MyShortcut.FileName
                                If Not Directory.Exists(Environ("allusersprofile") & "\MikroREMOTE\QuickCommands") Then
                                    MkDir(Environ("allusersprofile") & "\MikroREMOTE\QuickCommands")
                                End If
                                Dim ObjFullPath As String = Environ("allusersprofile") & "\MikroREMOTE\QuickCommands\" & MyFileName

                                If File.Exists(ObjFullPath) Then
                                    For Each Usr As User In Usrs
                                        System.Diagnostics.Process.Start(ObjFullPath, ProcessTelnetTags(Usr, MyShortcut.Command))
                                    Next
                                Else

                                    Dim myCrypto As New Crypto
                                    myCrypto.Key = Convert.FromBase64String(MyParams.DB_Key)
                                    myCrypto.IV = Convert.FromBase64String(MyParams.DB_IV)

                                    Dim mySQL As SQL = GetNewSQLConnection(False, Nothing, NowClosing, True, False)

                                    If Not mySQL.isConnected Then
                                        GetYesOrNo(Strings(770), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                                        Return
                                    End If

                                    Try
                                    Dim Objects As List(Of Object()) = mySQL.ReadSQLQuery("SELECT `object_data`, `file_size`, `object_name` FROM `objects` WHERE `id`=" & MyShortcut.LinkedObject & ";", False)


                                    If Not IsNothing(Objects) Then
                                        If Objects.Count > 0 Then
                                            If Objects(0).Length > 1 Then
                                                Dim ObjData() As Byte = myCrypto.DecryptBinary2(Objects(0)(0))
                                                Try
                                                    If Not Objects(0)(1) = ObjData.Length Then
                                                        ReDim Preserve ObjData(Objects(0)(1) - 1)
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                                File.WriteAllBytes(ObjFullPath, ObjData)

                                                For Each Usr As User In Usrs
                                                    System.Diagnostics.Process.Start(ObjFullPath, ProcessTelnetTags(Usr, MyShortcut.Command))
                                                Next
                                            End If
                                        End If
                                    End If
                                    Finally
                                    Try
                                        If Not IsNothing(mySQL) Then
                                            mySQL.ConnectionClose()
                                            mySQL = Nothing
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    End Try
                                End If
                            End If
                        End If
                    Case Else
                        For Each Usr As User In Usrs
                            SVC_Connector.CMD_Stack.Add("START_SHORTCUT" & Chr(1) & GUID & Chr(1) & Usr.Autorize.ShortGUID)
                        Next
                End Select
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Friend Sub EncodeFieldValue(ByVal MyField As User.PersonalInfo2.FieldsAndValues, ByVal Value As String, Optional ByVal UpdateInMikroBILL As Boolean = False, Optional ByVal Usr As User = Nothing)
        Try

            Dim NewValue As Object = ""
            Select Case MyField.FieldType
                Case FieldTypeInfo.ListValue, FieldTypeInfo.TextValue, FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                    NewValue = Value
                Case FieldTypeInfo.NumValue
                    Value = Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    NewValue = If(IsNumeric(Value), CDec(Value), 0@)

                Case FieldTypeInfo.DateValue
                    If IsNumeric(Value) Then
                        NewValue = DateFromBinary(CLng(Value))
                    Else
                        Value = Value.Replace("T", "-")
                        Value = Value.Replace(":", "-")
                        If Value.Length < 10 Then
                            Return
                        End If
                        Try
                            Dim Dates() As String = Value.Split("-"c)
                            If Dates.Length >= 5 Then
                                NewValue = New Date(CInt(Dates(0)), CInt(Dates(1)), CInt(Dates(2)), CInt(Dates(3)), CInt(Dates(4)), 0)
                            ElseIf Dates.Length = 3 Then
                                NewValue = New Date(CInt(Dates(0)), CInt(Dates(1)), CInt(Dates(2)))
                            Else
                                Return
                            End If
                        Catch ex As Exception
                            Return
                        End Try
                    End If
                Case FieldTypeInfo.FlagValue
                    NewValue = If(Value = "on" Or Value = "1", 1, 0)
                Case FieldTypeInfo.File, FieldTypeInfo.Stock
                    Dim Objects() As String = Split(Value, "||")
                    If Objects.Length = 2 Then
                        If IsNumeric(Objects(1)) Then
                            NewValue = {Objects(0), Objects(1)}
                        End If
                    ElseIf Objects.Length = 3 Then
                        If IsNumeric(Objects(1)) And IsNumeric(Objects(2)) Then
                            NewValue = {Objects(0), Objects(1), Objects(2)}
                        End If
                    End If
                Case FieldTypeInfo.Master
                    Dim Objects() As String = Split(Value, "||")
                    If Objects.Length > 1 Then
                        If IsNumeric(Objects(0)) Then
                            NewValue = {Objects(0), Objects(1)}
                        End If
                    End If

            End Select
            If UpdateInMikroBILL Then
                Try
                    Dim MyValue As New Text.StringBuilder
                    For i As Integer = 0 To NewValue.Length - 1
                        If i > 0 Then
                            MyValue.Append("||")
                        End If
                        MyValue.Append(NewValue(i))
                    Next
                    If MyField.FieldValue.Length = NewValue.Length Then
                        For i As Integer = 0 To NewValue.Length - 1
                            If Not MyField.FieldValue(i) = NewValue(i) Then
                                GoTo SendToBILL
                            End If
                        Next
                        'NoSendToBILL
                        Exit Try
SendToBILL:
                    End If

                    SVC_Connector.CMD_Stack.Add("SET_FIELD_VALUE" & Chr(1) & Usr.Autorize.ShortGUID & Chr(1) & MyField.FieldGUID & Chr(1) & MyValue.ToString & Chr(1) & MyField.FieldType)
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False)
                End Try
            End If

            MyField.FieldValue = NewValue

        Catch ex3 As Exception
            ErrorToLog(ex3, "", True, False)
        End Try
    End Sub

    Friend Sub AddFieldValue(ByVal Usr As User, ByVal FieldGUID As Long, ByVal Value As String, Optional ByVal UpdateInMikroBILL As Boolean = False)
        Try
            Dim MyField As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInUser(Usr, FieldGUID)
            If Not IsNothing(MyField) Then
                'Exist field
                EncodeFieldValue(MyField, Value, UpdateInMikroBILL, Usr)
            Else
                Dim ExFields As Settings.Fields = FindIndexCore.FindFields(FieldGUID, -1)
                If Not IsNothing(ExFields) Then
                    MyField = New User.PersonalInfo2.FieldsAndValues(FieldGUID, "", ExFields.FieldType)
                    If Not IsNothing(MyField) Then
                        EncodeFieldValue(MyField, Value, UpdateInMikroBILL, Usr)
                        Usr.PersonalInfo.Fields.Add(MyField)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Friend Sub AddFieldValue(ByVal StockItem As Settings.StockItemInfo, ByVal FieldGUID As Long, ByVal Value As String)
        Try

            Dim MyField As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInList(StockItem.Fields, FieldGUID)

            If Not IsNothing(MyField) Then
                'Exist field
                EncodeFieldValue(MyField, Value)
            Else
                Dim ExFields As Settings.Fields = FindIndexCore.FindFieldsInStock(FieldGUID, StockItem.StockType)
                If Not IsNothing(ExFields) Then
                    MyField = New User.PersonalInfo2.FieldsAndValues(FieldGUID, "", ExFields.FieldType)
                    If Not IsNothing(MyField) Then
                        EncodeFieldValue(MyField, Value)
                        StockItem.Fields.Add(MyField)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub AddFieldValue2(ByVal StockItem As Settings.StockItemInfo, ByVal FieldGUID As Long, ByVal Value As Object)
        Try

            Dim MyField As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInList(StockItem.Fields, FieldGUID)

            If Not IsNothing(MyField) Then
                'Exist field
                EncodeFieldValue2(MyField, Value)
            Else
                Dim ExFields As Settings.Fields = FindIndexCore.FindFieldsInStock(FieldGUID, StockItem.StockType)
                If Not IsNothing(ExFields) Then
                    MyField = New User.PersonalInfo2.FieldsAndValues(FieldGUID, "", ExFields.FieldType)
                    If Not IsNothing(MyField) Then
                        EncodeFieldValue2(MyField, Value)
                        StockItem.Fields.Add(MyField)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub EncodeFieldValue2(ByVal MyField As User.PersonalInfo2.FieldsAndValues, ByVal Value As Object)
        Try
            Dim NewValue As Object = ""
            Select Case MyField.FieldType
                Case FieldTypeInfo.ListValue, FieldTypeInfo.TextValue, FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                    NewValue = Value
                Case FieldTypeInfo.NumValue
                    Value = Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    NewValue = If(IsNumeric(Value), CDec(Value), 0@)

                Case FieldTypeInfo.DateValue

                    If IsNumeric(Value) Then
                        NewValue = DateFromBinary(CLng(Value))
                    ElseIf IsDate(Value) Then
                        NewValue = CDate(Value)
                    Else
                        Value = Value.Replace("T", "-")
                        Value = Value.Replace(":", "-")
                        If Value.Length < 10 Then
                            NewValue = Date.MinValue
                        Else
                            Try
                                Dim Dates() As String = Value.Split("-"c)
                                If Dates.Length >= 5 Then
                                    NewValue = New Date(CInt(Dates(0)), CInt(Dates(1)), CInt(Dates(2)), CInt(Dates(3)), CInt(Dates(4)), 0)
                                ElseIf Dates.Length = 3 Then
                                    NewValue = New Date(CInt(Dates(0)), CInt(Dates(1)), CInt(Dates(2)))
                                Else
                                    NewValue = Date.MinValue
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                Case FieldTypeInfo.FlagValue
                    NewValue = If(Value = "on" Or Value = "1", 1, 0)

                Case FieldTypeInfo.Master
                    If Not IsNothing(Value) Then
                        If TypeOf Value Is Settings.MasterInfo Then
                            Dim MyMaster As Settings.MasterInfo = Value
                            NewValue = New Object() {MyMaster.GUID, MyMaster.FIO2}
                        End If
                    End If
            End Select

            MyField.FieldValue = NewValue

        Catch ex3 As Exception
            ErrorToLog(ex3, "", True, False)
        End Try
    End Sub

    Friend Function GetFieldValue2(ByVal MyField As User.PersonalInfo2.FieldsAndValues) As String
        Try
            If IsNothing(MyField) Then
                Return ""
            End If
            GetFieldValue2 = ""
            Select Case MyField.FieldType
                Case FieldTypeInfo.ListValue, FieldTypeInfo.TextValue, FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                    GetFieldValue2 = MyField.FieldValue
                Case FieldTypeInfo.DateValue
                    If IsDate(MyField.FieldValue) Then
                        GetFieldValue2 = CDate(MyField.FieldValue).ToString("yyyy-MM-dd HH:mm:ss")
                    End If
                Case FieldTypeInfo.NumValue, FieldTypeInfo.FlagValue
                    GetFieldValue2 = If(IsNumeric(MyField.FieldValue), MyField.FieldValue, 0)
                Case FieldTypeInfo.Master
                    If IsArray(MyField.FieldValue) Then
                        If MyField.FieldValue.Length > 1 Then
                            If IsNumeric(MyField.FieldValue(0)) Then
                                Dim MyMaster As Settings.MasterInfo = FindIndexCore.FindMasterFromGUID(MyField.FieldValue(0))
                                If Not IsNothing(MyMaster) Then
                                    GetFieldValue2 = MyMaster.FIO2
                                    Exit Select
                                End If
                            End If
                            GetFieldValue2 = MyField.FieldValue(1)
                        Else
                            GetFieldValue2 = MyField.FieldValue(0)
                        End If
                    End If
            End Select
        Catch ex3 As Exception
            ErrorToLog(ex3, "", False, False)
        End Try
    End Function

    Friend Function GetJsonForStockItem(ByVal StockItem As Settings.StockItemInfo) As String
        Dim MyString As New Text.StringBuilder()
        Try
            For Each MyField As User.PersonalInfo2.FieldsAndValues In StockItem.Fields
                Dim ThisValue As String = ""

                If MyField.FieldType = FieldTypeInfo.DateValue Then
                    If IsDate(MyField.FieldValue) Then
                        ThisValue = DateToBinary(CDate(MyField.FieldValue))
                    Else
                        ThisValue = DateToBinary(Now)
                    End If
                ElseIf MyField.FieldType = FieldTypeInfo.File Then
                    If IsArray(MyField.FieldValue) Then
                        If MyField.FieldValue.Length = 2 Then
                            ThisValue = MyField.FieldValue(0) & "||" & MyField.FieldValue(1)
                        End If
                    End If
                ElseIf MyField.FieldType = FieldTypeInfo.Master Then
                    If IsArray(MyField.FieldValue) Then
                        If MyField.FieldValue.Length = 2 Then
                            ThisValue = MyField.FieldValue(0) & "||" & MyField.FieldValue(1)
                        End If
                    End If
                ElseIf MyField.FieldType = FieldTypeInfo.NumValue Then
                    ThisValue = MyField.FieldValue.ToString.Replace(",", ".")
                Else
                    ThisValue = MyField.FieldValue
                End If

                MyString.Append("""" & MyField.FieldGUID & """:""" & ThisValue.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t") & """,")

            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        Return "{" & MyString.ToString.TrimEnd(","c) & "}"
    End Function

End Module
