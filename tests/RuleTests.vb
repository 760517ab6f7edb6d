Imports System.Reflection
Imports OPM500.Tests.Desktop

<Collection("window")>
Public Class RuleTests

    <Fact>
    Public Sub Numbers_are_read_with_a_comma_or_a_point_whatever_the_culture()
        OnScreen(Sub()
                     Dim culture = Threading.Thread.CurrentThread.CurrentCulture
                     Try
                         For Each name In {"en-US", "de-DE"}
                             Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
                             ' Both separators are read as decimals in either culture: "1,5" is
                             ' 1.5 even under en-US, where a comma would normally group thousands.
                             Assert.Equal(1.5, Main.double_parser("1,5"))
                             Assert.Equal(2.25, Main.double_parser("2.25"))
                         Next
                         ' Text that is no number ends in an InvalidCastException or a type
                         ' derived from it.
                         Assert.ThrowsAny(Of InvalidCastException)(Function() Main.double_parser("x"))
                     Finally
                         Threading.Thread.CurrentThread.CurrentCulture = culture
                     End Try
                 End Sub)
    End Sub

    <Fact>
    Public Sub StringCount_counts_overlapping_matches_and_refuses_an_empty_search()
        ' StringCount is a private instance method, so it is reached by reflection and invoked on
        ' Main.
        Dim count = GetType(FRM_Main).GetMethod("StringCount", BindingFlags.Instance Or BindingFlags.NonPublic)
        OnScreen(Sub()
                     Assert.Equal(3, count.Invoke(Main, {"1;2;3;", ";", StringComparison.Ordinal}))
                     ' Matches may overlap: "aa" is found at positions 0 and 1 of "aaa", so the
                     ' count is 2; an empty search gives -1.
                     Assert.Equal(2, count.Invoke(Main, {"aaa", "aa", StringComparison.Ordinal}))
                     Assert.Equal(0, count.Invoke(Main, {"123", ";", StringComparison.Ordinal}))
                     Assert.Equal(-1, count.Invoke(Main, {"1;2", "", StringComparison.Ordinal}))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Readings_are_scaled_to_nW_uW_mW_and_W_or_given_in_dBm()
        OnScreen(Sub()
                     ' At 950 nm the correction factor is exactly 1, so each raw value reaches the
                     ' label unchanged.
                     Wavelength("0950")
                     Assert.Equal(1.0, Correction_factor)
                     Main.ToolStripButton6.PerformClick()
                     ' With timer_active false and a short pause, the label changes only through
                     ' the frames fed to Return_Measure below.
                     timer_active = False
                     Pause(0.3)
                     ' Each frame is "I", a value and a unit, ended by LF then CR.
                     Dim frame = vbLf & vbCr
                     ' Values are shown with two decimals in the best unit, with u turned into µ:
                     ' 12.344 µW shows as 12.34µW, 1234.5 µW as 1.23mW, and 2345.6 mW as 2.35W.
                     For Each sample In {("I500.5nW", "500.5nW"), ("I12.344uW", "12.34µW"), ("I-12.344uW", "-12.34µW"),
                                          ("I1234.5uW", "1.23mW"), ("I2345.6mW", "2.35W")}
                         Return_Measure(sample.Item1 & frame)
                         Assert.Equal(sample.Item2, Main.lbl_powerdisplay.Text)
                     Next
                     Main.Units = 1
                     ' dBm is 10·log10 of the power in mW: 1000 µW = 1 mW gives 0, 1 µW gives -30,
                     ' and zero power shows as minus infinity.
                     For Each sample In {("I1000uW", "0dBm"), ("I1uW", "-30dBm"), ("I0nW", "- ∞ dBm")}
                         Return_Measure(sample.Item1 & frame)
                         Assert.Equal(sample.Item2, Main.lbl_powerdisplay.Text)
                     Next
                     Main.Units = 0
                     Main.ToolStripButton5.PerformClick()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Wavelength_range_is_the_overlap_of_the_detector_and_the_active_filters()
        OnScreen(Sub()
                     Wavelength("0600")
                     ' Columns 1 and 2 of a filter row hold its lower and upper limit, and column
                     ' 0 marks it active.
                     For Each slot In {(1, 500, 900), (2, 450, 800), (3, 380, 1000)}
                         Main.Filter_array(slot.Item1, 1) = slot.Item2
                         Main.Filter_array(slot.Item1, 2) = slot.Item3
                     Next
                     Main.Filter_array(1, 0) = 1
                     Main.Filter_array(2, 0) = 1
                     ' The range is the highest minimum and the lowest maximum over the detector
                     ' (350 to 1100) and the active filters: 500 to 900 and 450 to 800 leave 500
                     ' to 800.
                     Main.check_minmax_wavelenth()
                     Assert.Equal({500, 800}, {Main.min_wavelength, Main.max_wavelength})
                     Main.Filter_array(1, 0) = 0
                     Main.Filter_array(2, 0) = 0
                     Main.check_minmax_wavelenth()
                     ' With no filter marked, the range falls back to the detector's own 350 to
                     ' 1100.
                     Assert.Equal({350, 1100}, {Main.min_wavelength, Main.max_wavelength})
                 End Sub)
    End Sub

    <Fact>
    Public Sub Input_buffer_alarms_hold_the_redraw_and_a_full_buffer_stops_the_acquisition()
        OnScreen(Sub()
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     Pause(0.3)
                     ' Alarm 1 holds the redraw, so the axis stays below 4000 despite light of
                     ' 5000; alarm 2 lets it catch up to at least 5000; alarm 3 shows the detector
                     ' error and stops acquiring.
                     Main.buffer_error(1)
                     Light(5000)
                     Pause(0.5)
                     Assert.InRange(Main.zg1.GraphPane.YAxis.Scale.Max, 1000, 4000)
                     Main.buffer_error(2)
                     Assert.True(WaitFor(Function() Main.zg1.GraphPane.YAxis.Scale.Max >= 5000))
                     Using answers As New Answers()
                         Main.buffer_error(3)
                         Assert.Equal({"Detector error: please check the detector and its connection."}, answers.Messages)
                     End Using
                     Assert.False(timer_active)
                     Light(1000)
                 End Sub)
    End Sub

End Class
