' The console's pieces of forms it takes from 003_ZentaLia by link: members its own callers use that
' the linked forms do not have.
Namespace ZentaLia

    Partial Friend Class CelendarFRM

        ''' <summary>
        ''' Shows this date; ShowTime tells whether the hour and minute boxes take its time too.
        ''' </summary>
        Friend Sub SetTime(ByVal MyTime As Date, ByVal ShowTime As Boolean)
            Me.ShowTime = ShowTime
            SetTime(CStr(MyTime))
        End Sub

    End Class

    Partial Friend Class ProgressForm

        ''' <summary>
        ''' In the console the window only shows the progress of the caller's own job (ShowMe): it copies no files.
        ''' </summary>
        Friend Property NoCopyFiles As Boolean = True

    End Class

    ''' <summary>
    ''' The console's time ranges carry a day of the week (ComboBox1: the days Monday to Sunday, then
    ''' every day) and whether the range allows or denies access (AccessPanel); the hours other ranges
    ''' of the same day in TimeList already take are marked (CheckUsedTime), ExcludeInd being the range
    ''' being edited.
    ''' </summary>
    Partial Class TimeAndSpeed

        Friend WithEvents ComboBox1 As ComboBox = NewDaysBox()
        Friend WithEvents AccessPanel As New Panel With {.Size = New Size(200, 26)}
        Friend WithEvents AccessYes As New RadioButton With {.Checked = True, .Location = New Point(0, 2), .Size = New Size(95, 22), .BackColor = Color.FromArgb(192, 255, 192)}
        Friend WithEvents AccessNo As New RadioButton With {.Location = New Point(100, 2), .Size = New Size(95, 22), .BackColor = Color.FromArgb(255, 192, 192)}
        Friend TimeList As ListView
        Friend ExcludeInd As Integer = -1

        Private Shared Function NewDaysBox() As ComboBox
            Dim Box As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Size = New Size(150, 21)}
            Dim Names() As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
            Dim ShortNames() As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedDayNames
            For i As Integer = 1 To 7
                Box.Items.Add(Names(i Mod 7))
            Next
            Box.Items.Add(ShortNames(1) & " - " & ShortNames(0))
            Return Box
        End Function

        Private Sub DaysAndAccess_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Try
                Height += 34
                For Each C As Control In Controls
                    If (C.Anchor And AnchorStyles.Bottom) = 0 Then C.Top += 34
                Next
                ComboBox1.Location = New Point(12, 8)
                AccessPanel.Location = New Point(ComboBox1.Right + 12, 6)
                AccessPanel.Controls.AddRange(New Control() {AccessYes, AccessNo})
                Controls.AddRange(New Control() {ComboBox1, AccessPanel})
                If ComboBox1.SelectedIndex = -1 Then ComboBox1.SelectedIndex = 0
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
            Try
                If IsNothing(TimeList) Then Return
                CheckUsedTime(Me, TimeList, If(ComboBox1.SelectedIndex < 7, ComboBox1.SelectedIndex, -1), ExcludeInd)
                If Visible Then WriteTimeGrid()
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

    End Class

    Partial Public Class ActivationFinal

        ''' <summary>
        ''' The activation the request is for, as StartActivation was called.
        ''' </summary>
        Friend ActivationNumber As Integer

        ''' <summary>
        ''' The device ID the request names.
        ''' </summary>
        Friend DevID As String = ""

    End Class

End Namespace
