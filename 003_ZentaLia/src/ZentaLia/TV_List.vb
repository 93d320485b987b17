' Fills a tree with one top-level node per item of Out_TV, which the caller sets before showing
' the form. Each top-level node gets child nodes built from that channel's JSON name and image
' entries.
Namespace ZentaLia
Public Class TV_List

    Public Out_TV As List(Of Object)

    Private Sub TV_List_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout

    End Sub

    Private Sub TV_List_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub TV_List_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Dim Name As String
            Dim Logo As String

            EnableDoubleBuffer(TVTree)
            TVTree.BeginUpdate()
            TVTree.Nodes.Clear()

            ' Each item is indexed late-bound: element 1 is the node key and text, and element 2
            ' is the list of BG_Class.JSON entries.
            For Each TV_channel In Out_TV
                TVTree.Nodes.Add(CStr(TV_channel(1)), CStr(TV_channel(1)), 999)

                Name = ""
                Logo = ""

                For Each TV_Params In TV_channel(2)
                    Select Case DirectCast(TV_Params, BG_Class.JSON).Param_Name.ToLower
                        Case "name"
                            Name = DirectCast(TV_Params, BG_Class.JSON).Param_Value
                        Case "image"
                            Logo = DirectCast(TV_Params, BG_Class.JSON).Param_Value
                    End Select

                    ' A child node is added only once both a name and an image have been seen, in
                    ' either order. For example, name A, image x, name B adds only A, and B is
                    ' dropped when the next channel begins.
                    If Name.Length > 0 And Logo.Length > 0 Then
                        TVTree.Nodes(TVTree.Nodes.Count - 1).Nodes.Add(Name)
                        Name = ""
                        Logo = ""
                    End If
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        Finally
            ' Runs even after a logged exception, such as Out_TV being Nothing, so every
            ' BeginUpdate is matched.
            TVTree.EndUpdate()
        End Try
    End Sub

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub
End Class
End Namespace
