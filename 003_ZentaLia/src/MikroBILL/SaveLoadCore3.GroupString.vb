' Serialises one group's settings into a single delimited string wrapped as an XML attribute, and
' separately flattens the stored contacts list into a delimited string. GetGroupString2 appends
' every group field in a fixed order with DvD between fields. Nested lists use their own inner
' separators, and one block of values comes from Core_Base.SLC.GetGroupString. Both functions log
' any exception and return an empty string instead of throwing.
Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore3

    ''' <summary>
    ''' Fields carry no names, only their position, so inserting, removing or reordering an Append
    ''' shifts every later field. New values belong at the end, after LinkedPayKeeper.
    ''' </summary>
    Friend Function GetGroupString2(Grp As Settings.GroupInfo) As String
        Try
            Dim SB As New System.Text.StringBuilder

            SB.Append(Grp.Name)
            SB.Append(DvD)
            SB.Append(Grp.GUID)
            SB.Append(DvD)
            ' Flag-like values are written through Int so each one lands as a number rather than
            ' as text such as True or False.
            SB.Append(Int(Grp.UseGroupAccount))
            SB.Append(DvD)
            SB.Append(Grp.Balance)
            SB.Append(DvD)
            SB.Append(Grp.ParentSMSCard)
            SB.Append(DvD)
            SB.Append(Grp.ParentTelegramCard)
            SB.Append(DvD)
            SB.Append(Int(Grp.NoDHCPandARPForPPP))
            SB.Append(DvD)
            SB.Append(Grp.ContractPreffix)
            SB.Append(DvD)
            SB.Append(Grp.DHCP_Server)
            SB.Append(DvD)
            SB.Append(Grp.DefInterface)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPoolGUID)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPoolGUID2)
            SB.Append(DvD)
            SB.Append(Int(Grp.AutoAdd))
            SB.Append(DvD)
            SB.Append(Int(Grp.AddOnlyOnCreate))
            SB.Append(DvD)
            SB.Append(Int(Grp.SyncToUserManager))
            SB.Append(DvD)
            SB.Append(Grp.UserManagerCustomer)
            SB.Append(DvD)
            SB.Append(Grp.UserManagerProfile)
            SB.Append(DvD)
            SB.Append(Grp.UserManagerChangeUserState)
            SB.Append(DvD)
            SB.Append(Grp.LinkedLiqpay)
            SB.Append(DvD)
            SB.Append(Grp.LinkedYandex)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPayeer)
            SB.Append(DvD)
            SB.Append(Grp.LinkedOnpay)
            SB.Append(DvD)
            SB.Append(Grp.LinkedVivaWallet)
            SB.Append(DvD)
            SB.Append(Grp.LinkedYaKassa)
            SB.Append(DvD)
            SB.Append(Grp.LinkedSberbank)
            SB.Append(DvD)
            SB.Append(Grp.LinkedClickUZ)
            SB.Append(DvD)
            SB.Append(Grp.LinkediPayUA)
            SB.Append(DvD)
            SB.Append(Grp.LinkedTinkoff)
            SB.Append(DvD)
            SB.Append(Grp.LinkedQiwiBOX)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPayPlug)
            SB.Append(DvD)
            SB.Append(Grp.LinkedROBOKASSA)
            SB.Append(DvD)
            SB.Append(Grp.LinkedProdamus)
            SB.Append(DvD)
            SB.Append(Grp.LinkedBusinessRU)
            SB.Append(DvD)
            SB.Append(Grp.LinkedInitPRO)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPayMe)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPayHUB)
            SB.Append(DvD)
            SB.Append(Int(Grp.UseInterfaceSpeedLimit))
            SB.Append(DvD)
            ' SB2 is a scratch builder reused for the three list fields. It is cleared before the
            ' second and third lists so earlier entries do not leak into them.
            Dim SB2 As New System.Text.StringBuilder
            For Each I In Grp.LinkedTiks
                ' Every tik is followed by "||", including the last. Two entries x and y give
                ' "x||y||", and an empty list gives an empty field.
                SB2.Append(I & "||")
            Next
            SB.Append(SB2)
            SB.Append(DvD)
            SB.Append(Int(Grp.NoWriteGetway))
            SB.Append(DvD)
            SB.Append(Int(Grp.ChangePortStatus))
            SB.Append(DvD)
            SB2.Clear()
            For Each IP As IPRange In Grp.AutoAddRanges
                ' Each range is written as start, stop and GUID joined by "||" and closed by "**".
                SB2.Append(IP.StartIP & "||" & IP.StopIP & "||" & IP.GUID & "**")
            Next
            ' Trimming the trailing asterisks removes the closing "**" of the last range. Two
            ' ranges give "a||b||g1**c||d||g2", and no ranges give an empty field.
            SB.Append(SB2.ToString.TrimEnd("*"c))
            SB.Append(DvD)
            SB.Append(Grp.OutInterface2)
            SB.Append(DvD)
            SB.Append(Int(Grp.BlockWithoutAgent))
            SB.Append(DvD)
            SB.Append(Grp.PPPprofile)
            SB.Append(DvD)
            SB.Append(Grp.PPPprofile2)
            SB.Append(DvD)
            SB.Append(Int(Grp.InputTrafWithOutput))
            SB.Append(DvD)
            SB.Append(Int(Grp.GetUsersFirstMAC))
            SB.Append(DvD)
            SB.Append(Int(Grp.PersonalWebAuth))
            SB.Append(DvD)
            SB.Append(Grp.SQkind)
            SB.Append(DvD)
            SB.Append(Int(Grp.WriteToACL))
            SB.Append(DvD)
            SB.Append(Int(Grp.InfineteAdrList))
            SB.Append(DvD)
            SB.Append(Grp.Information)
            SB.Append(DvD)
            SB.Append(Int(Grp.UseClientID))
            SB.Append(DvD)
            SB.Append(Int(Grp.UseTelnet))
            SB.Append(DvD)
            SB.Append(Grp.TelnetConnection)
            SB.Append(DvD)
            SB.Append(Grp.TelnetOnCommands)
            SB.Append(DvD)
            SB.Append(Grp.TelnetOffCommands)
            SB.Append(DvD)
            SB.Append(Int(Grp.UseScript))
            SB.Append(DvD)
            SB.Append(Grp.LinkedOnScriptGUID)
            SB.Append(DvD)
            SB.Append(Grp.LinkedOffScriptGUID)
            SB.Append(DvD)
            SB.Append(Grp.AbsoluteSpeed)
            SB.Append(DvD)
            SB.Append(Grp.AbsoluteSpeedProz)
            SB.Append(DvD)
            SB.Append(Grp.AbsoluteSpeedType)
            SB.Append(DvD)
            SB.Append(Int(Grp.TotalSpeed))
            SB.Append(DvD)
            SB.Append(Grp.TotalSpeedProz)
            SB.Append(DvD)
            SB.Append(Grp.TotalQueueType)
            SB.Append(DvD)
            SB.Append(Int(Grp.LimitsOnOFF))
            SB.Append(DvD)
            SB.Append(Grp.TopRx)
            SB.Append(DvD)
            SB.Append(Grp.TopTx)
            SB.Append(DvD)
            SB.Append(Int(Grp.UseTimeBilling))
            SB.Append(DvD)
            SB2.Clear()
            For Each I In Grp.RADIUS_Attributes
                ' Attributes use the same GUID||Name||Value** layout as the ranges. This builder
                ' is appended without trimming, so the last attribute keeps its trailing "**".
                SB2.Append(I.GUID & "||" & I.Name & "||" & I.Value & "**")
            Next
            SB.Append(SB2)
            SB.Append(DvD)
            ' The monthly limits, daily limits and time-billing data are taken from the object
            ' returned here, not from Grp.
            Dim D = Core_Base.SLC.GetGroupString(Grp)
            ' A missing TimeBillingData is replaced with an empty string on that object before it
            ' is appended.
            If IsNothing(D.TimeBillingData) Then D.TimeBillingData = ""
            SB.Append(D.MonthTrafLimits)
            SB.Append(DvD)
            SB.Append(D.DayTrafLimits)
            SB.Append(DvD)
            SB.Append(D.TimeBillingData)
            SB.Append(DvD)
            SB.Append(Int(Grp.OnlySMS))
            SB.Append(DvD)
            SB.Append(Grp.LinkedModulbank)
            SB.Append(DvD)
            SB.Append(Grp.DefaultMaster)
            SB.Append(DvD)
            SB.Append(Grp.LinkedKITonline)
            SB.Append(DvD)
            SB.Append(Int(Grp.SetInterfaceIP))
            SB.Append(DvD)
            SB.Append(Grp.LinkedRNKB)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPSB)
            SB.Append(DvD)
            SB.Append(Grp.LinkedAlphabank)
            SB.Append(DvD)
            SB.Append(Grp.LinkedPayAnyWay)
            SB.Append(DvD)
            ' LinkedPayKeeper is the last field and gets no trailing DvD.
            SB.Append(Grp.LinkedPayKeeper)

            Dim MS As New System.IO.MemoryStream
            ' Storing the text as an attribute lets XmlTextWriter escape quotes, angle brackets
            ' and ampersands in the joined string. No indentation is used, so the output is the
            ' single GroupItem element.
            Dim XMLW As New XmlTextWriter(MS, Core_Base.Enc)
            XMLW.Formatting = Formatting.None
            XMLW.Indentation = 0
            XMLW.WriteStartElement("GroupItem")
            XMLW.WriteAttributeString("Group", SB.ToString)
            XMLW.WriteEndElement()
            XMLW.Flush()
            ' The reader uses the same Core_Base.Enc as the writer so the bytes decode back to the
            ' same text.
            Dim R As New System.IO.StreamReader(MS, Core_Base.Enc)
            ' Flush leaves the stream positioned at its end, so the position is reset to zero
            ' before reading. Without that reset, ReadToEnd would return nothing.
            MS.Position = 0
            Dim S = R.ReadToEnd()
            R.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return S
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Reads Core_Base.MyParams.Contacts in index order and needs no arguments.
    ''' </summary>
    Public Function GetContactsString() As String
        Try
            Dim SB As New System.Text.StringBuilder
            For I = 0 To Core_Base.MyParams.Contacts.Count - 1
                Dim CCC = Core_Base.MyParams.Contacts(I)
                SB.Append(CCC.ContactName & "/*\" & CCC.ContactValue & "/*\")
            Next
            Return SB.ToString
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
End Class
End Namespace
