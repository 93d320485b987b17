Namespace ZentaLia
' The server's part of the settings: the USB devices of the routers it is connected to. The remote
' console (006_MellaRio) links the other pieces of Settings and holds no router connections.
Partial Class Settings

    Friend Sub RefillDevices()
        Try
            ' MTikObjects is read by the same index as ConnectParams, so both lists must stay in
            ' the same order and MTikObjects must be at least as long.
            For z = 0 To MyParams.ConnectParams.Count - 1
                Try
                    Dim DeviceObject As MikroTikObjects = MyParams.MTikObjects(z)
                    If DeviceObject.MTik.LogedIn = True Then
                        ' Each logged-in device gets a separate short-lived connection for the USB
                        ' query. A failed login skips only that device.
                        Using TikConn As New MikroTik(MyParams.ConnectParams(z).GUID)
                            TikConn.ParentGUID = MyParams.ConnectParams(z).GUID

                            If IsNothing(TikConn.ConnectToMikroTik) = False Then
                                If TikConn.Login(MyParams.ConnectParams(z).Login, MyParams.ConnectParams(z).Pass, False) = False Then
                                    TikConn.Close()
                                    Continue For
                                End If
                            End If
                            ' API logging is off only for the USB print, so the routine query does
                            ' not fill the API log.
                            TikConn.TemporaryNoWriteAPIlogs = True
                            SyncLock TikConn.NetworkLock
                                TikConn.Send("/system/resource/usb/print", True)
                            End SyncLock
                            TikConn.TemporaryNoWriteAPIlogs = False
                            Dim MTRIArr As List(Of MTRI) = MTstackF.GetMTRI(TikConn.ReadToEnd)
                            If TikConn.Connected = True Then
                                ' The USB lists are cleared and refilled only while the connection
                                ' is still open. Otherwise the previous serials stay.
                                MyParams.ConnectParams(z).USB_Tick_Validated = True
                                TikConn.USB_IDs.Clear()
                                TikConn.USB_IDs_Names.Clear()
                                For Each MTRIItem As MTRI In MTRIArr
                                    Dim CLine As String = MTRIItem.Name.ToUpper
                                    Dim VENDOR As String = MTRIItem.Vendor.ToUpper
                                    ' Virtual, emulated and host-controller devices are skipped.
                                    ' After that, a device counts if it has a serial longer than
                                    ' 13 characters or looks like a flash or mass-storage drive.
                                    ' Its serial must also be longer than 5 characters.
                                    If VENDOR.Contains("LINUX") = False And MTRIItem.Name.Contains("Controller") = False And VENDOR.Contains("VIRTUAL") = False And VENDOR.Contains("QEMU") = False And VENDOR.Contains("VMWARE") = False And VENDOR.Contains("BOCHS") = False And VENDOR.Contains("XEN ") = False Then
                                        If MTRIItem.serial_number.Length > 13 Or CLine.Contains("USB FLASH") Or VENDOR.Contains("KING") Or CLine.Contains("MASS STORAGE") Then
                                            If CLine.Contains("EHCI") = False And CLine.Contains("UHCI") = False And CLine.Contains("XHCI-") = False And CLine.Contains("-HCD") = False Then
                                                If MTRIItem.serial_number.Length > 5 Then
                                                    TikConn.USB_IDs.Add(MTRIItem.serial_number)
                                                    TikConn.USB_IDs_Names.Add(MTRIItem.Vendor)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            ' The drive list is rebuilt after all devices, even if some of them failed.
            DevEngine.GetAllHDDs()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
