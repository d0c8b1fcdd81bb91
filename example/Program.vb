' Plays the host application's part: it creates AcolDrawings in a window, names the drawing from
' the first argument, hands it the application and, when the window closes, unloads it.

Module Program

    ''' <summary>
    ''' WPF needs the single-threaded apartment on the thread that creates its controls and runs its
    ''' message loop. Without this attribute, creating the drawing or the window fails.
    ''' </summary>
    <STAThread>
    Sub Main(ByVal Args() As String)
        Dim drawing As New ATVAcolDrawings.AcolDrawings
        ' Only the first argument is used. With no arguments the default name "ACOL_Setting Plan"
        ' applies, and any further arguments are ignored.
        drawing.DrawingName = If(Args.Length > 0, Args(0), "ACOL_Setting Plan")
        drawing.SetApp(SampleApplication())
        ' The title reuses the name chosen above, so the window shows which drawing it holds.
        ' Width and height are in WPF device-independent units.
        Dim window As New Window With {.Title = drawing.DrawingName, .Content = drawing, .Width = 900, .Height = 700}
        ' The lambda captures the drawing, so the handler still reaches it after Main has handed
        ' control to Run. Unloading comes before Dispose.
        AddHandler window.Closed, Sub()
                                      drawing.UnloadControl()
                                      drawing.Dispose()
                                  End Sub
        ' Call is needed because a Visual Basic statement cannot begin with New. Run blocks in the
        ' message loop until shutdown, which by WPF's default happens when this, the only window,
        ' closes.
        Call New Application().Run(window)
    End Sub

    ' A few input and result values in SI units, enough for each drawing name to draw.
    Private Function SampleApplication() As HostApplication
        Dim app As New HostApplication With {.HasResults = True, .UomSet = ATVUOM.atvUOMMetric, .EnableExcel = True}
        ' Scalars creates the scalar on first read and keeps it, so the value set here stays.
        ' HostScalar.SetValue parses with Val and ignores the index, so 0 is only a placeholder.
        app.Scalars("TubeLng").SetValue("9.144", 0)
        app.Scalars("TubePitRD").SetValue("0.0549", 0)
        app.Scalars("TubePitFR").SetValue("0.0635", 0)
        app.Scalars("TubePassPerBund").SetValue("2", 0)
        app.Scalars("RowsPerPass").SetValue("2", 0)
        app.Scalars("TubeRowDeep").SetValue("4", 0)
        app.Scalars("MaxTubesPerRowPerPass").SetValue("20", 0)
        ' 160 tubes per bundle is 4 rows deep times 40 tubes per row. The 40 is also 20 tubes per
        ' row per pass times 2 passes.
        app.Scalars("TubePerBund").SetValue("160", 0)
        app.Scalars("BundPar").SetValue("2", 0)
        app.Scalars("BayPar").SetValue("2", 0)
        app.Scalars("FanPerBay").SetValue("2", 0)
        app.Scalars("FanOD").SetValue("3.66", 0)
        ' HostArray is read from index 1, so these two entries sit at indexes 1 and 2. Any other
        ' index reads as "" and 0.
        app.Arrays("NozActualIDTS") = New HostArray("0.154", "0.154")
        app.Arrays("NozActualODTS") = New HostArray("0.168", "0.168")
        app.Arrays("heading") = New HostArray("Air-cooled exchanger", "Setting plan", "Example")
        app.Arrays("Notes") = New HostArray("Dimensions in mm", "Not to scale")
        ' GetLabel gives "" for every name not set here.
        app.Labels("SimplifyDrawing") = "Simplify drawing"

        ' Results: the first case of the optimisation path.
        app.ResultScalars("OptPathItemNum").SetValue("1", 0)
        ' These results repeat the input pitches and the fan diameter (3.66), so the results agree
        ' with the inputs.
        app.ResultScalars("TubeRowsDpPerBundle").SetValue("4", 0)
        app.ResultScalars("TubePitRD").SetValue("0.0549", 0)
        app.ResultScalars("TubePitFR").SetValue("0.0635", 0)
        app.ResultScalars("FansPerBay").SetValue("2", 0)
        app.ResultScalars("FanDiam").SetValue("3.66", 0)
        app.ResultScalars("NumInletNoz").SetValue("2", 0)
        app.ResultScalars("NumOutletNoz").SetValue("2", 0)
        app.ResultScalars("NozIDInlet").SetValue("0.154", 0)
        app.ResultScalars("NozIDOutlet").SetValue("0.154", 0)
        app.ResultScalars("TubesPerRowPerBundle").SetValue("40", 0)
        ' Each result array holds a single element at index 1.
        app.ResultArrays("arTubeLen") = New HostArray("9.144")
        app.ResultArrays("arTubePass") = New HostArray("2")
        app.ResultArrays("arTubesInBundle") = New HostArray("160")
        app.ResultArrays("arRowsDeep") = New HostArray("4")
        app.ResultArrays("arBundlP") = New HostArray("2")
        app.ResultArrays("arBayP") = New HostArray("2")
        Return app
    End Function

End Module
