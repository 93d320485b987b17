' Serializes the settings held in MyParams into an indented JSON object, built in memory by a
' Newtonsoft JsonTextWriter over a StringWriter and StringBuilder. Properties are written in a
' fixed order: feature flags, then each save option paired with its interval, then a Drives array.
' Any exception is passed to ErrorToLog instead of being raised to the caller.
Imports System.Net.Sockets
Imports System.Text

Namespace ZentaLia
Partial Class NewWeb

    Public Sub MakeConfig()
        Try
            ' The StringWriter on the next line writes into this builder, so the finished JSON
            ' text ends up in JsonBuilder.
            Dim JsonBuilder As New Text.StringBuilder
            Dim writerx As New IO.StringWriter(JsonBuilder)
            With MyParams
                Using writer As New Newtonsoft.Json.JsonTextWriter(writerx)
                    ' Indented output puts each property on its own line; the property names and
                    ' values are not affected.
                    writer.Formatting = Newtonsoft.Json.Formatting.Indented


                    ' Every WritePropertyName below must be followed by exactly one value or
                    ' container, or the writer throws and the Catch block takes over.
                    writer.WriteStartObject()

                    writer.WritePropertyName("UserCanChangePassword")
                    ' Int turns each flag into a whole number, so flags are written as JSON
                    ' numbers rather than true or false.
                    writer.WriteValue(Int(.UserCanChangePassword))
                    writer.WritePropertyName("ClientCanChangeMAC")
                    writer.WriteValue(Int(.ClientCanChangeMAC))
                    writer.WritePropertyName("UserCanChangeTarif")
                    writer.WriteValue(Int(.UserCanChangeTarif))
                    writer.WritePropertyName("EnablePayCards")
                    writer.WriteValue(Int(.EnablePayCards))
                    writer.WritePropertyName("UseTicketsForUsers")
                    writer.WriteValue(Int(.UseTicketsForUsers))
                    writer.WritePropertyName("EnableUseServices")
                    writer.WriteValue(Int(.EnableUseServices))
                    writer.WritePropertyName("HideServicesList")
                    writer.WriteValue(Int(.HideServicesList))
                    writer.WritePropertyName("CanSendMoney")
                    writer.WriteValue(Int(.CanSendMoney))
                    writer.WritePropertyName("CanSendMoney2")
                    writer.WriteValue(Int(.CanSendMoney2))

                    writer.WritePropertyName("SMS_Registr")
                    writer.WriteValue(Int(.SMS_Registr))
                    writer.WritePropertyName("Email_Registr")
                    writer.WriteValue(Int(.Email_Registr))
                    writer.WritePropertyName("UseSpeedTest")
                    writer.WriteValue(Int(.UseSpeedTest))

                    writer.WritePropertyName("WEB_Pass_Restore")
                    writer.WriteValue(Int(.WEB_Pass_Restore))
                    writer.WritePropertyName("WEB_Pass_Restore_Email")
                    writer.WriteValue(Int(.WEB_Pass_Restore_Email))
                    writer.WritePropertyName("SMS_RestoreWithoutLogin")
                    writer.WriteValue(Int(.SMS_RestoreWithoutLogin))

                    writer.WritePropertyName("SaveSpeeds")
                    writer.WriteValue(Int(.SaveSpeeds))
                    writer.WritePropertyName("SaveSpeedsInterval")
                    ' Interval values skip Int and are written with whatever numeric type MyParams
                    ' holds for them.
                    writer.WriteValue(.SaveSpeedsInterval)
                    writer.WritePropertyName("SaveChangeOnOfflineStatus")
                    writer.WriteValue(Int(.SaveChangeOnOfflineStatus))
                    writer.WritePropertyName("SaveChangeOnOfflineStatusInterval")
                    writer.WriteValue(.SaveChangeOnOfflineStatusInterval)
                    writer.WritePropertyName("SavePPP_IPs")
                    writer.WriteValue(Int(.SavePPP_IPs))
                    writer.WritePropertyName("SavePPP_IPsInterval")
                    writer.WriteValue(.SavePPP_IPsInterval)
                    writer.WritePropertyName("SaveTrafOfDay")
                    writer.WriteValue(Int(.SaveTrafOfDay))
                    writer.WritePropertyName("SaveTrafOfDayInterval")
                    writer.WriteValue(.SaveTrafOfDayInterval)
                    writer.WritePropertyName("ActionsLog")
                    writer.WriteValue(Int(.ActionsLog))
                    writer.WritePropertyName("ActionsLogInterval")
                    writer.WriteValue(.ActionsLogInterval)

                    writer.WritePropertyName("UseCallerIDlogin")
                    writer.WriteValue(Int(.UseCallerIDlogin))
                    writer.WritePropertyName("UseCallerIDloginInterval")
                    writer.WriteValue(.UseCallerIDloginInterval)

                    ' Unlike the properties above, this array holds literal strings and does not
                    ' read anything from MyParams.
                    writer.WritePropertyName("Drives")
                    writer.WriteStartArray()
                    writer.WriteValue("DVD read/writer")
                    writer.WriteValue("500 gigabyte hard drive")
                    writer.WriteValue("200 gigabyte hard drive")

                    ' WriteEnd closes the innermost open container, here the Drives array, so it
                    ' must come before WriteEndObject closes the root object.
                    writer.WriteEnd()
                    writer.WriteEndObject()

                End Using
            End With

            Dim FullJSON = ""
        Catch ex As Exception
            ' The error is logged and not rethrown, so a caller cannot tell a failed run from a
            ' successful one.
            ErrorToLog(ex)
        End Try
    End Sub


End Class
End Namespace
