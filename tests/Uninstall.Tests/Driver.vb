Imports System.Windows.Forms

''' <summary>
''' Runs Form1's removal in a process of its own, since the "Удалить" handler ends the program with
''' End: checks all three boxes, clicks the button and answers each MsgBox OK. For each box it prints
''' the progress bar's value at that moment.
''' </summary>
Public Module Driver

    Sub Main()
        Dim f As New Uninstall.Form1()
        Dim Answered As Form = Nothing
        Dim Answer As New Timer With {.Interval = 100}
        AddHandler Answer.Tick,
            Sub()
                Dim Box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o IsNot f AndAlso o IsNot Answered AndAlso o.Visible)
                If Box Is Nothing Then Return
                Answered = Box
                Console.WriteLine("box " & CType(f.Controls("ProgressBar1"), ProgressBar).Value)
                Box.DialogResult = DialogResult.OK
            End Sub
        f.Show()
        For Each Name As String In {"ApacheRemove", "MySQLRemove", "MikroBILLremove"}
            CType(f.Controls(Name), CheckBox).Checked = True
        Next
        Answer.Start()
        CType(f.Controls("Button1"), Button).PerformClick()
    End Sub

End Module
