' Turns Newtonsoft JSON objects and arrays into plain nested dictionaries and object arrays. It
' also holds helpers that hash text, re-check SMS service fees for each user, write runtime
' settings to an XML file and capture the current stack trace. In the JSON part, ToDictionary and
' ToArray hand nested JObject and JArray values back to each other until only CLR values remain.
' The last three helpers read shared state such as MyParams, UsersArray and CREATE_DB_Q, and they
' log failures through ErrorToLog instead of throwing.
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports ZentaLia.Settings

Namespace ZentaLia
Module JsonConversionExtensions

    ''' <summary>
    ''' Newtonsoft's ToObject into Object values leaves nested objects as JObject and arrays as
    ''' JArray, so the two passes below replace them in place. For example, {"a":{"b":[1,{"c":2}]}}
    ''' becomes a dictionary whose "a" is a dictionary whose "b" is an Object() holding 1 (a Long)
    ''' and a dictionary with "c" = 2.
    ''' </summary>
    Public Function ToDictionary(json As JObject) As IDictionary(Of String, Object)
        Dim propertyValuePairs = json.ToObject(Of Dictionary(Of String, Object))()

        ProcessJObjectProperties(propertyValuePairs)
        ProcessJArrayProperties(propertyValuePairs)

        Return propertyValuePairs
    End Function

    Private Sub ProcessJObjectProperties(propertyValuePairs As IDictionary(Of String, Object))
        ' This query is deferred over the dictionary itself, so it is made into a list with ToList
        ' before any value is replaced; assigning to the dictionary while enumerating it would
        ' throw InvalidOperationException.
        Dim convertablePropertyNames = From [property] In propertyValuePairs
                                       Let propertyName = [property].Key
                                       Let value = [property].Value
                                       Where TypeOf value Is JObject
                                       Select propertyName

        convertablePropertyNames.ToList.
            ForEach(Sub(propertyName) propertyValuePairs(propertyName) = ToDictionary(propertyValuePairs(propertyName)))
    End Sub

    ''' <summary>
    ''' This follows the same pattern for array values. The two passes touch different keys, so
    ''' their order does not change the result.
    ''' </summary>
    Private Sub ProcessJArrayProperties(propertyValuePairs As IDictionary(Of String, Object))
        Dim convertablePropertyNames = From [property] In propertyValuePairs
                                       Let propertyName = [property].Key
                                       Let value = [property].Value
                                       Where TypeOf value Is JArray
                                       Select propertyName

        convertablePropertyNames.ToList.
            ForEach(Sub(propertyName) propertyValuePairs(propertyName) = ToArray(propertyValuePairs(propertyName)))
    End Sub

    ''' <summary>
    ''' Elements come back as CLR values or, for nested containers, as JObject or JArray.
    ''' ProcessArrayEntry converts each one, so nesting of any depth is handled and element order is
    ''' kept.
    ''' </summary>
    Public Function ToArray(array As JArray) As Object()
        Return (From value As Object In array.ToObject(Of Object())
                Select (ProcessArrayEntry(value))).ToArray()
    End Function

    Private Function ProcessArrayEntry(value As Object) As Object
        If TypeOf value Is JObject Then
            Return ToDictionary(DirectCast(value, JObject))
        End If

        If TypeOf value Is JArray Then
            Return ToArray(DirectCast(value, JArray))
        End If

        ' Primitives and nulls pass through unchanged.
        Return value
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the text with SHA-1 and returns GetHEHstringFromByteArray of the
    ''' 20-byte digest in lower case.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Friend Function SHA1(Text As String) As String
        Dim SHA1CryptoServiceProvider As Security.Cryptography.SHA1Managed = New Security.Cryptography.SHA1Managed
        Return GetHEHstringFromByteArray(SHA1CryptoServiceProvider.ComputeHash(Encoding.UTF8.GetBytes(Text))).ToLower()
    End Function

    Friend Sub UpdateSMSservicePayment(Optional Usrs As List(Of User) = Nothing)
        Try
            Dim SelectedSMSservices As New List(Of CustomServiceInfo)

            ' Only entries whose ServiceType is SMSservice are kept. Walking backwards leaves
            ' SelectedSMSservices in the reverse of their ClientServices order.
            For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim curServ = MyParams.ClientServices(i)
                If curServ.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                    SelectedSMSservices.Add(curServ)
                End If
            Next

            ' When no list is given, every user in UsersArray is processed through a copy of that
            ' array.
            If IsNothing(Usrs) Then
                Usrs = New List(Of User)
                Usrs.AddRange(UsersArray)
            End If


            For i = Usrs.Count - 1 To 0 Step -1
                Dim thisUser = Usrs(i)

                ' Fresh lists of the last month's negative- and positive-balance days are built
                ' for each user and shared by all of that user's fee checks.
                Dim day_of_month_blocklist As New List(Of Date)
                Dim startblocklist As New List(Of Date)

                day_of_month_blocklist.AddRange(thisUser.Billing.DaysInLastMonthWithNegativeBallance2)
                startblocklist.AddRange(thisUser.Billing.DaysInLastMonthWithPositiveBallance2)

                For Each SelectedSMSservice In SelectedSMSservices

                    ' CheckServiceFeeExist runs once for each current service entry whose DstGUID
                    ' matches an SMS service GUID, so two matching entries give two calls.
                    For u = thisUser.Billing.CurServices.Count - 1 To 0 Step -1
                        Dim thisCurService = thisUser.Billing.CurServices(u)

                        If thisCurService.DstGUID = SelectedSMSservice.GUID Then
                            BG_Fee.CheckServiceFeeExist(thisUser, SelectedSMSservice, day_of_month_blocklist, startblocklist)
                        End If
                    Next
                Next
            Next
        Catch ex As Exception
            ' Any exception stops the remaining users and is only logged.
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the document in memory, then writes it to a fixed file name in the temp folder,
    ''' replacing any earlier file. The path is returned even when writing failed, so the return
    ''' value does not show success.
    ''' </summary>
    Friend Function WriteUpdateParamsXML() As String
        Dim tmpfl As String = System.IO.Path.GetTempPath & "MikroBILL_Update.xml"
        Try
            Dim stream = New System.IO.MemoryStream()
            ' False means no byte order mark is written.
            Dim encoding = New UTF8Encoding(False)

            Dim xtw As New System.Xml.XmlTextWriter(stream, encoding)
            xtw.WriteStartDocument()
            xtw.Formatting = System.Xml.Formatting.Indented
            xtw.Indentation = 2
            xtw.WriteStartElement("SelriVioConfig")

            xtw.WriteAttributeString("Language", MyParams.Language)
            ' Flags go through Int before being written as attribute text, and Magic_Date is
            ' stored through DateToBinary.
            xtw.WriteAttributeString("QUIET_START", Int(QUIET_START))
            xtw.WriteAttributeString("CustomConfDir", Int(CustomConfDir))
            xtw.WriteAttributeString("ConfPath", ConfPath)
            xtw.WriteAttributeString("ConfFile", MyParams.ConfFile)
            xtw.WriteAttributeString("ExecutablePath", ExecutablePath)
            xtw.WriteAttributeString("CurBadRemote", Int(CurBadRemote))
            xtw.WriteAttributeString("ThisIsFirstStart", Int(ThisIsFirstStart))
            xtw.WriteAttributeString("WEB_CapPort", MyParams.WEB_CapPort)
            xtw.WriteAttributeString("WEB_CapPort2", MyParams.WEB_CapPort2)

            xtw.WriteAttributeString("NO_SAVE_ON_THIS_EXIT", Int(NO_SAVE_ON_THIS_EXIT))
            xtw.WriteAttributeString("INSTAL_SVC_ONLY", Int(INSTAL_SVC_ONLY))
            xtw.WriteAttributeString("Magic_Date", DateToBinary(MyParams.Magic_Date))
            xtw.WriteAttributeString("AutoUpdateWEB", Int(MyParams.AutoUpdateWEB))
            xtw.WriteAttributeString("ConfigPathType", MyParams.ConfigPathType)
            xtw.WriteAttributeString("WEB_FTP_Login", MyParams.WEB_FTP_Login)
            xtw.WriteAttributeString("WEB_FTP_Pass", MyParams.WEB_FTP_Pass)
            xtw.WriteAttributeString("WEB_FTP_PassiveMode", Int(MyParams.WEB_FTP_PassiveMode))
            xtw.WriteAttributeString("SFTP_Path", MyParams.SFTP_Path)

            ' CREATE_DB_Q is read only after Make_Create_DB_Array runs. Its entries are joined
            ' with line breaks into the single InitDBSchema attribute.
            Make_Create_DB_Array()
            xtw.WriteAttributeString("InitDBSchema", Join(CREATE_DB_Q, vbNewLine))

            xtw.WriteEndElement()
            xtw.WriteEndDocument()
            ' Flush pushes the writer's buffered output into the memory stream before it is copied
            ' to the file.
            xtw.Flush()

            stream.Flush()
            stream.Position = 0

            Dim filestream = New System.IO.FileStream(tmpfl, System.IO.FileMode.Create)
            stream.WriteTo(filestream)
            filestream.Flush()
            filestream.Close()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return tmpfl
    End Function

    Friend Function GetStackTrace() As String
        Try
            Dim tmpLst As New List(Of String)
            tmpLst.AddRange(Split(Environment.StackTrace, Environment.NewLine))
            ' The first two lines of Environment.StackTrace are dropped so the trace starts nearer
            ' the caller. If there are fewer than two lines, RemoveRange throws, which is logged
            ' and yields an empty string.
            tmpLst.RemoveRange(0, 2)
            Return Join(tmpLst.ToArray, Environment.NewLine)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

End Module
End Namespace
