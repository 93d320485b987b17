' Shows a payment site page for one user in a browser window, keeps the window size in MyParams
' between sessions, and redraws the page after resizing. ResizeEnd freezes painting with
' LockWindowUpdate and refreshes; once loading completes, ProgressChanged starts Timer1, whose
' tick unfreezes painting. Timer2 replays that resize path when the window state changes. In cash
' or ticket mode, finished pages are checked and the browser may be sent back to the user's page.
Option Explicit On
Imports System.Threading
Imports System
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Management
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Reflection.Assembly

Namespace ZentaLia
Public Class BrowseTec
    Friend AdrNavigate As String = ""
    Friend Usr As String = ""
    Friend PrintCash As Boolean = False
    Friend PrintTicket As Boolean = False
    Private PrevWND As Integer = 0
    Private Sub BrowseTec_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while Locked is set, rechecked on each activation.
        Me.Enabled = Not (Locked)
    End Sub
    Private Sub BrowseTec_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        ' These sizes are read back by the constructor when the next window opens.
        MyParams.MapSizeWidth = Me.Width
        MyParams.MapSizeHeight = Me.Height
    End Sub
    Private Sub BrowseTec_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        EnableDoubleBuffer(WebBrowser1)
    End Sub
    Public Sub New()
        On Error Resume Next
        Me.InitializeComponent()
        Me.Size = New Size(MyParams.MapSizeWidth, MyParams.MapSizeHeight)
    End Sub
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Me.Close()
    End Sub
    Private Sub BrowseTec_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        On Error Resume Next
        If WebBrowser1.Document.Url.ToString.StartsWith("res://") Then
            Exit Sub
        End If
        Dim aa As IntPtr = WebBrowser1.Handle
        ' Painting stays frozen until Timer1_Tick calls LockWindowUpdate(0), which happens 777 ms
        ' after loading completes.
        LockWindowUpdate(aa.ToInt32)
        WebBrowser1.Refresh()
    End Sub
    Private Sub WebBrowser1_ProgressChanged(sender As System.Object, e As System.Windows.Forms.WebBrowserProgressChangedEventArgs) Handles WebBrowser1.ProgressChanged
        On Error Resume Next
        If WebBrowser1.ReadyState = WebBrowserReadyState.Complete Then
            Timer1.Interval = 777 : Timer1.Enabled = True
            Panel1.Visible = WebBrowser1.Document.Url.ToString().StartsWith("res://")
            If PrintCash Then
                ' A page holding an empty commentdiv element sends the browser to PaySite plus
                ' Usr; TrimEnd drops every trailing slash, so "site//" and "site" both give "site"
                ' followed by Usr.
                If WebBrowser1.DocumentText.Contains("<div id=" & Chr(34) & "commentdiv" & Chr(34) & " name=" & Chr(34) & "commentdiv" & Chr(34) & "></div>") Then
                    WebBrowser1.Navigate(MyParams.PaySite.TrimEnd(CChar("/")) & Usr)
                End If
            ElseIf PrintTicket Then
                ' In ticket mode, any other loaded page without window.print() sends the browser
                ' back to the subscriber's page.
                If Not WebBrowser1.DocumentText.Contains("window.print();") AndAlso Not WebBrowser1.Url.Equals(New System.Uri(MyParams.PaySite.TrimEnd(CChar("/")) & Usr)) Then
                    WebBrowser1.Navigate(MyParams.PaySite.TrimEnd(CChar("/")) & Usr)
                End If
            End If
        End If
    End Sub
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        LockWindowUpdate(0) : Timer1.Enabled = False
    End Sub
    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        ' Maximize and restore do not raise ResizeEnd, so polling the window state gives them the
        ' same refresh.
        If PrevWND <> CInt(Me.WindowState) Then
            PrevWND = CInt(Me.WindowState)
            BrowseTec_ResizeEnd(Me, Nothing)
        End If
    End Sub
    Private Sub Label7_Click(sender As System.Object, e As System.EventArgs) Handles Label7.Click
        On Error Resume Next
        Dim CF As New MyConfig
        Application.DoEvents() : CF.TabControl1.SelectTab(1)
        Application.DoEvents() : CF.TabControl3.SelectTab(3)
        Application.DoEvents() : CF.Show() : AppActivate(CF.Text)
        CF.PaySite.SelectAll() : Application.DoEvents() : CF.PaySite.Focus()
        ' Show is not modal, so this loop keeps messages flowing and waits until the config form
        ' hides.
        Do : Application.DoEvents() : Thread.Sleep(11) : Loop While CF.Visible
        If CF.DialogResult = Windows.Forms.DialogResult.OK Then
            AdrNavigate = MyParams.PaySite.TrimEnd(CChar("/"))
            Dim src_uri As System.Uri
            ' Under On Error Resume Next, clearing the description first lets the check below
            ' catch only a failure to build the URI.
            Err.Description = ""
            src_uri = New System.Uri(MyParams.PaySite.TrimEnd(CChar("/")) & Usr)
            If Err.Description.Length > 0 Then
                Exit Sub
            End If
            WebBrowser1.Navigate(src_uri)
        End If
    End Sub
End Class
End Namespace
