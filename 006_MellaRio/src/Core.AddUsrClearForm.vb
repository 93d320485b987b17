' Resets the add-user form so a new user can be entered. It blanks the input boxes, then either
' generates fresh credentials or puts the cursor in the name box, and empties the lists of
' additional entries. Address state and the OK button are restored last.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports CoreAudioApi
Imports MessagingToolkit.QRCode.Codec
Imports Microsoft.Win32
Imports MySqlConnector
Imports Newtonsoft.Json.Linq

Partial Module Core



    Friend Sub AddUsr_ClearForm(ByVal sender As AddUsr, ByVal U As User)
        Try

            sender.MacText.Text = ""
            sender.NameText.Text = ""
            sender.LoginText.Text = ""
            sender.PassText.Text = ""
            sender.IpText.Text = ""
            sender.DOG.Text = ""

            ' With credential generation on, new credentials fill the cleared fields and the group
            ' handler runs again to reapply group-dependent values.
            If MyParams.BillParams.GenCrendals Then
                MainFRM.GenNewCrendals(sender, sender.NumOfLogin, U)
                sender.GroupsBOX_SelectedIndexChanged(sender, Nothing)
            Else
                sender.NameText.Select()
            End If

            sender.AddintionalIP.Clear()
            sender.AddintionalMAC.Clear()
            sender.AddintionalComments.Clear()
            sender.AddintionalCreationDate.Clear()
            sender.AddintionalLogins.Clear()
            sender.AddintionalPasss.Clear()

            LastCreatedUserTime = Now

            sender.ShowPersonalInfo()

            sender.AddressComponents = New List(Of String)(3) {}
            sender.ADR_LBL.Text = Strings(1584)


            ' All seven ids kept in the tag go back to -1.
            sender.ADR_LBL.Tag = New Long() {-1, -1, -1, -1, -1, -1, -1}
            sender.OkButtonMain.Enabled = True
            Application.DoEvents()
            sender.IPIndex = 0

        Catch ex As Exception
            ' Errors are logged and swallowed, so a failure can leave the form partly cleared.
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Module
