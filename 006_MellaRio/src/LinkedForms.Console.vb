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

End Namespace
