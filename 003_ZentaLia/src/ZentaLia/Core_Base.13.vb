Imports ZedGraph

' The bar chart of the statistics windows.
Partial Module Core
    Friend Sub FillGraphBar(ZG As ZedGraphControl, ArrList() As Decimal, Col As Color, Cap As String, Dev As Integer, Lables2() As String, ByVal BackLink As Object, Title As String)
        Try
            ' BackLink is late-bound and must expose a writable myPane.
            BackLink.myPane = ZG.GraphPane

            ZG.GraphPane.CurveList.Clear()
            ZG.GraphPane.GraphObjList.Clear()

            BackLink.myPane.YAxis.IsVisible = False
            BackLink.myPane.Y2Axis.IsVisible = False
            BackLink.myPane.X2Axis.IsVisible = False
            BackLink.myPane.XAxis.IsVisible = True
            BackLink.myPane.XAxis.Title.Text = Cap
            BackLink.myPane.YAxis.MajorTic.IsBetweenLabels = True
            BackLink.myPane.YAxis.Type = AxisType.[Ordinal]
            BackLink.myPane.XAxis.MajorGrid.IsZeroLine = True
            BackLink.myPane.BarSettings.Base = ZedGraph.BarBase.Y
            BackLink.myPane.BarSettings.MinClusterGap = 0.1

            Dim MainBar As New PointPairList
            For i As Integer = 0 To Lables2.Length - 1
                ' Bars lie along X at Y = 1..n. ArrList needs at least as many entries as Lables2.
                ' If Dev is 0, this throws and the error is logged.
                MainBar.Add(Decimal.Divide(ArrList(i), Dev), i + 1)
            Next

            Dim BC As BarItem = BackLink.myPane.AddBar("", MainBar, Col)
            BC.Bar.Fill = New Fill(Col, Color.White, Col, 90.0F)

            BackLink.myPane.BarSettings.Base = BarBase.[Y]
            BackLink.myPane.Title.text = Title
            BackLink.myPane.Title.IsVisible = Title.Length > 0

            BackLink.myPane.Chart.Fill = New Fill(Color.White, Color.FromArgb(255, 255, 166), 45.0F)
            Dim Sz As Integer
            ' Integer division binds before the minus. For example, 100 points give 12 - 5 = 7,
            ' and 160 points give 4, which is raised to 5.
            Sz = 12 - BC.Points.Count \ 20
            If Sz < 5 Then Sz = 5

            For I As Integer = 0 To BC.Points.Count - 1
                ' Each label starts at the end of its bar.
                Dim marker As TextObj = New TextObj(Lables2(I), BC.Points(I).X, BC.Points(I).Y)
                marker.Location.CoordinateFrame = CoordType.AxisXYScale
                marker.FontSpec.Size = Sz
                marker.FontSpec.FontColor = Color.Black
                marker.FontSpec.Angle = 0
                marker.Location.AlignH = AlignH.Left
                marker.Location.AlignV = AlignV.Center
                marker.FontSpec.Border.IsVisible = False
                marker.FontSpec.Fill.IsVisible = False
                BackLink.myPane.GraphObjList.Add(marker)
            Next

            BC.Label.IsVisible = True

            ZG.AxisChange()
            ZG.Invalidate()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
