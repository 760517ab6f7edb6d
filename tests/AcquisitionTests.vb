Imports OPM500.Tests.Desktop

''' <summary>
''' The "window" collection shares one Desktop fixture, so every test here drives the same open main
''' window and must leave its preferences as it found them.
''' </summary>
<Collection("window")>
Public Class AcquisitionTests

    <Fact>
    Public Sub Logger_mode_plots_the_light_with_the_correction_divided_out()
        OnScreen(Sub()
                     Wavelength("0600")
                     ' At 600 nm the correction factor must lie between 0.53 and 0.54, yet the
                     ' readings below must still come out near the 1000 nW of light, so the curve
                     ' shows the light with this factor divided out.
                     Assert.InRange(Correction_factor, 0.53, 0.54)
                     ' The curve is emptied first so that Acquire's wait for more than three
                     ' points really waits for new readings.
                     Main.LöschenToolStripMenuItem.PerformClick()
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     ' Reading waits for six new points and averages the last five; 1000 nW passes
                     ' within ±10.
                     Assert.InRange(Reading(), 990, 1010)
                     [Stop]()
                     ' The same check is then repeated through a second pair of toolbar buttons.
                     Main.ToolStripButton3.PerformClick()
                     Acquire(Main.ToolStripButton1)
                     Assert.InRange(Reading(), 990, 1010)
                     [Stop]()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Repeat_mode_restarts_the_curve_after_the_graph_width()
        OnScreen(Sub()
                     ' A repeat width of 20 points must become the X axis maximum once acquisition
                     ' starts.
                     Prefer(Sub(p) p.Txt_repeat_xwidth.Text = "20")
                     Acquire(Main.WiederholuToolStripMenuItem)
                     Assert.Equal(20, Main.zg1.GraphPane.XAxis.Scale.Max)
                     ' most keeps the largest point count seen over all polls, because the count
                     ' is only sampled between message pumps.
                     Dim most = 0
                     Assert.True(WaitFor(Function()
                                             most = Math.Max(most, Points.Count)
                                             ' The wait ends once the curve has held at least 19
                                             ' points and later falls below 5, that is, it has
                                             ' started again from the left.
                                             Return most >= 19 AndAlso Points.Count < 5
                                         End Function))
                     ' No poll may have seen more than 20 points, so the curve never grew past the
                     ' width.
                     Assert.True(most <= 20)
                     [Stop]()
                     ' The width goes back to 100 so later tests on the shared window are not left
                     ' with 20.
                     Prefer(Sub(p) p.Txt_repeat_xwidth.Text = "100")
                 End Sub)
    End Sub

    <Fact>
    Public Sub Scroll_mode_shows_the_last_samples()
        OnScreen(Sub()
                     Prefer(Sub(p) p.Txt_repeat_xwidth.Text = "20")
                     Acquire(Main.ScrollModeToolStripMenuItem)
                     ' More than 40 points is over twice the width, so the view must already have
                     ' scrolled.
                     Assert.True(WaitFor(Function() Points.Count > 40))
                     [Stop]()
                     Dim scale = Main.zg1.GraphPane.XAxis.Scale
                     Assert.Equal(20, scale.Max - scale.Min)
                     ' With 45 points, for example, Max is 44 and Min is 24: a span of 20 ending
                     ' at the last point's index.
                     Assert.Equal(Points.Count - 1, scale.Max)
                     ' After this button the curve must hold between one and nine points, so
                     ' acquisition has started over from an empty curve.
                     Main.ToolStripButton7.PerformClick()
                     Assert.True(WaitFor(Function() Points.Count > 0 AndAlso Points.Count < 10))
                     [Stop]()
                     Prefer(Sub(p) p.Txt_repeat_xwidth.Text = "100")
                 End Sub)
    End Sub

    <Fact>
    Public Sub Stop_ends_the_readings()
        OnScreen(Sub()
                     Acquire(Main.ToolStripButton1)
                     Main.ToolStripButton4.PerformClick()
                     ' The pause lets a reading already under way land before the count is taken;
                     ' half a second more must add no point.
                     Pause(0.2)
                     Dim count = Points.Count
                     Pause(0.5)
                     Assert.Equal(count, Points.Count)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Clear_graph_empties_the_curve()
        OnScreen(Sub()
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     [Stop]()
                     Main.LöschenToolStripMenuItem.PerformClick()
                     Assert.Equal(0, Points.Count)
                     ' An emptied graph leaves its X axis at a maximum of 1.
                     Assert.Equal(1, Main.zg1.GraphPane.XAxis.Scale.Max)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Display_mode_shows_the_reading_as_a_number_with_its_unit()
        OnScreen(Sub()
                     Main.ToolStripButton6.PerformClick()
                     Assert.False(Main.zg1.Visible)
                     Assert.True(Main.ToolStripButton5.Enabled)
                     ' The label holds a number followed by its unit; 1000 nW must be shown as
                     ' about 1 µW.
                     Assert.True(WaitFor(Function() Main.lbl_powerdisplay.Text.EndsWith("µW")))
                     ' Val reads only the leading number and ignores the unit that follows it.
                     Assert.InRange(Val(Main.lbl_powerdisplay.Text), 0.98, 1.02)
                     Light(50)
                     Assert.True(WaitFor(Function() Main.lbl_powerdisplay.Text.EndsWith("nW")))
                     Assert.InRange(Val(Main.lbl_powerdisplay.Text), 49, 51)
                     ' Back to 1000 nW for the dBm check: 1000 nW is 0.001 mW, and 10·log10(0.001)
                     ' gives −30 dBm.
                     Light(1000)
                     ' Display mode is left before the unit is changed in Preferences and entered
                     ' again afterwards.
                     Main.ToolStripButton5.PerformClick()
                     Prefer(Sub(p) p.Pref_Radio_unit_dBm.Checked = True)
                     Main.ToolStripButton6.PerformClick()
                     Assert.True(WaitFor(Function() Main.lbl_powerdisplay.Text.EndsWith("dBm")))
                     Assert.InRange(Val(Main.lbl_powerdisplay.Text), -30.1, -29.9)
                     Main.ToolStripButton5.PerformClick()
                     Assert.True(Main.zg1.Visible)
                     Assert.False(Main.lbl_powerdisplay.Visible)
                     ' Leaving display mode must show the graph again, hide the label and clear
                     ' timer_active.
                     Assert.False(timer_active)
                     ' Restores watts so later tests read their values in the same units as
                     ' before.
                     Prefer(Sub(p) p.Pref_Radio_unit_W.Checked = True)
                 End Sub)
    End Sub

End Class
