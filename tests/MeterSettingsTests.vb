Imports OPM500.Tests.Desktop

''' <summary>
''' Runs in the same "window" collection, so it never overlaps the graph, rule or window tests.
''' </summary>
<Collection("window")>
Public Class MeterSettingsTests

    <Fact>
    Public Sub Wavelength_box_rounds_pads_sends_and_stores_and_clamps_to_the_detector()
        OnScreen(Sub()
                     ' 853 is rounded to the nearest 50 and padded to four digits: both the box
                     ' and the Lambda registry value become "0850", and the correction factor
                     ' follows the new wavelength.
                     Wavelength("853")
                     Assert.Equal("0850", Main.ToolStripTextBox1.Text)
                     Assert.Equal("0850", My.Computer.Registry.GetValue(Key, "Lambda", ""))
                     Assert.InRange(Correction_factor, 0.866, 0.867)
                     Using answers As New Answers()
                         ' 200 nm is below the detector range and is clamped to its minimum 350;
                         ' 1200 nm is clamped to the maximum 1100, and the correction factor is
                         ' about 0.2 at both ends.
                         Wavelength("200")
                         Assert.Equal("0350", Main.ToolStripTextBox1.Text)
                         Assert.InRange(Correction_factor, 0.199, 0.201)
                         Type(Main.ToolStripTextBox1.TextBox, "1200")
                         Assert.Equal("1100", Main.ToolStripTextBox1.Text)
                         ' Both messages must arrive, below-range first, and break must be false
                         ' again before the final checks run.
                         Assert.True(WaitFor(Function() answers.Messages.Count >= 2 AndAlso Not break))
                         Assert.Equal("The wavelength was below the allowed range and was set to the minimum.", answers.Messages.First())
                         Assert.Equal("The wavelength was above the allowed range and was set to the maximum.", answers.Messages.Last())
                     End Using
                     ' Only the clamped value is stored, never the typed 1200.
                     Assert.Equal("1100", My.Computer.Registry.GetValue(Key, "Lambda", ""))
                     Assert.InRange(Correction_factor, 0.199, 0.201)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Sampling_period_box_sets_the_time_delay_and_raises_it_to_30_ms()
        OnScreen(Sub()
                     ' One valid entry updates time_delay, the timer interval and the registry
                     ' together.
                     Type(Main.ToolStripTextBox2.TextBox, "120")
                     Assert.Equal(120, Main.time_delay)
                     Assert.Equal(120, MOD_Timer.Interval)
                     Assert.Equal("120", My.Computer.Registry.GetValue(Key, "time_delay", ""))
                     ' Non-digits are dropped as they are typed, so "1x0" becomes "10"; the raise
                     ' to the 30 ms floor only happens when the box is left.
                     Type(Main.ToolStripTextBox2.TextBox, "1x0")
                     Assert.Equal("10", Main.ToolStripTextBox2.Text)
                     Raise(Main.ToolStripTextBox2.TextBox, "OnLeave", EventArgs.Empty)
                     ' After Leave, the raised value reaches the box, time_delay and the registry
                     ' alike.
                     Assert.Equal("30", Main.ToolStripTextBox2.Text)
                     Assert.Equal(30, Main.time_delay)
                     Assert.Equal("30", My.Computer.Registry.GetValue(Key, "time_delay", ""))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Gain_levels_are_set_and_auto_gain_steps_into_the_bar()
        OnScreen(Sub()
                     ' The six level entries stand for gains 1 to 6; the status text writes the
                     ' factors with a dot as the thousands separator, such as "10.000".
                     Dim levels = {Main.Level1ToolStripMenuItem, Main.Level2ToolStripMenuItem, Main.Level3ToolStripMenuItem,
                                   Main.Level4ToolStripMenuItem, Main.Level5ToolStripMenuItem, Main.Level6ToolStripMenuItem}
                     Dim factors = {"1", "10", "100", "1000", "10.000", "100.000"}
                     For level = 1 To 6
                         levels(level - 1).PerformClick()
                         Dim shown = level
                         ' The gain reaches the meter with a delay, hence WaitFor; after each
                         ' click exactly one level is checked.
                         Assert.True(WaitFor(Function() Main.gain = shown))
                         Assert.Equal("Gain:  x " & factors(level - 1), Main.ToolStripStatusLabel2.Text)
                         Assert.Equal(1, levels.Count(Function(item) item.Checked))
                         Assert.True(levels(level - 1).Checked)
                     Next
                     ' Starting from level 1 at 600 nm, autogain steps the gain up during
                     ' acquisition until the progress bar lies between the two thresholds, here at
                     ' level 5.
                     Wavelength("0600")
                     Main.Level1ToolStripMenuItem.PerformClick()
                     Main.AutogainToolStripMenuItem.PerformClick()
                     Assert.True(Main.AutogainToolStripMenuItem.Checked)
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     Assert.True(WaitFor(Function() Main.gain = 5))
                     Pause(0.5)
                     [Stop]()
                     Assert.Equal(5, Main.gain)
                     Assert.InRange(Main.ToolStripProgressBar1.Value, Main.Autogain_down_threshold, Main.Autogain_up_threshold)
                     ' Choosing a level by hand turns autogain off, and the chosen gain 4 takes
                     ' effect.
                     Main.Level4ToolStripMenuItem.PerformClick()
                     Assert.False(Main.AutogainToolStripMenuItem.Checked)
                     Assert.True(WaitFor(Function() Main.gain = 4))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Bandwidth_menu_sets_the_meter_and_the_status_bar()
        OnScreen(Sub()
                     ' The entries run from 10 kHz down to 10 Hz, and Bandwidth is the position
                     ' plus one, so 10 Hz is 4; clicking them in reverse makes every click change
                     ' the value.
                     Dim items = {Main.KHzToolStripMenuItem, Main.KHzToolStripMenuItem1, Main.HzToolStripMenuItem, Main.HzToolStripMenuItem1}
                     Dim names = {"10KHz", "1KHz", "100Hz", "10Hz"}
                     For Each index In {3, 2, 1, 0}
                         items(index).PerformClick()
                         Dim shown = index + 1
                         Assert.True(WaitFor(Function() Main.Bandwidth = shown))
                         Assert.Equal("Bandwidth: " & names(index), Main.ToolStripStatusLabel3.Text)
                         ' After each click only the clicked entry stays checked.
                         Assert.Equal({index}, Enumerable.Range(0, 4).Where(Function(i) items(i).Checked))
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub Autonull_subtracts_the_dark_offset_and_inverting_turns_the_sign()
        OnScreen(Sub()
                     ' The dark offset of 300 shows in the reading divided by the correction
                     ' factor: with a factor of 0.5 it would add 600 to the 1000 of light.
                     Light(1000, 300)
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     Dim dark = 300 / Correction_factor
                     Assert.InRange(Reading(), 990 + dark, 1010 + dark)
                     ' Autonull and its reset are exclusive checks; while autonull is on, gain is
                     ' limited to 5, level 6 is disabled, and the offset is gone from the reading.
                     Main.AutonullToolStripMenuItem.PerformClick()
                     Assert.True(WaitFor(Function() Main.AutonullToolStripMenuItem.Checked AndAlso Not Main.AutonullResetToolStripMenuItem.Checked))
                     Assert.True(WaitFor(Function() Main.LastAllowedGain = 5))
                     Assert.False(Main.Level6ToolStripMenuItem.Enabled)
                     Pause(0.2)
                     Assert.InRange(Reading(), 990, 1010)
                     ' Resetting enables level 6 again, and the dark offset comes back in the
                     ' reading.
                     Main.AutonullResetToolStripMenuItem.PerformClick()
                     Assert.True(WaitFor(Function() Main.AutonullResetToolStripMenuItem.Checked AndAlso Not Main.AutonullToolStripMenuItem.Checked))
                     Assert.True(Main.Level6ToolStripMenuItem.Enabled)
                     Pause(0.2)
                     Assert.InRange(Reading(), 990 + dark, 1010 + dark)
                     Light(1000)
                     ' With plain light of 1000, Inverting flips the reading to about -1000, and
                     ' Noninverting flips it back.
                     Main.InvertingToolStripMenuItem.PerformClick()
                     Assert.True(WaitFor(Function() Main.InvertingToolStripMenuItem.Checked AndAlso Not Main.NoninvertingToolStripMenuItem.Checked))
                     Pause(0.2)
                     Assert.InRange(Reading(), -1010, -990)
                     Main.NoninvertingToolStripMenuItem.PerformClick()
                     Assert.True(WaitFor(Function() Main.NoninvertingToolStripMenuItem.Checked AndAlso Not Main.InvertingToolStripMenuItem.Checked))
                     Pause(0.2)
                     Assert.InRange(Reading(), 990, 1010)
                     [Stop]()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Averaging_smooths_a_step_of_the_light()
        OnScreen(Sub()
                     ' ToolStripButton8 toggles averaging on each click.
                     Main.ToolStripButton8.PerformClick()
                     Assert.True(Main.averaging_mode)
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     Assert.InRange(Reading(20), 990, 1010)
                     Dim start = Points.Count
                     ' After a step from 1000 to 2000, averaging yields points strictly between
                     ' 1100 and 1900; without averaging, a step back to 1000 must produce none.
                     Light(2000)
                     Assert.True(WaitFor(Function() Points.Count > start + 10))
                     Dim values = Enumerable.Range(start, Points.Count - start).Select(Function(i) Points(i).Y)
                     Assert.Contains(values, Function(y) y > 1100 AndAlso y < 1900)
                     Main.ToolStripButton8.PerformClick()
                     Assert.False(Main.averaging_mode)
                     start = Points.Count
                     Light(1000)
                     Assert.True(WaitFor(Function() Points.Count > start + 10))
                     ' This second range starts one point after start, so the point at start is
                     ' not checked.
                     values = Enumerable.Range(start + 1, Points.Count - start - 1).Select(Function(i) Points(i).Y)
                     Assert.DoesNotContain(values, Function(y) y > 1100 AndAlso y < 1900)
                     [Stop]()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Zero_function_subtracts_the_mean_of_the_first_samples()
        OnScreen(Sub()
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     ' ToolStripButton9 starts the zero function; AutoZeroCounter counts down to 0
                     ' as samples are taken, and AutoZeroValue then holds their mean, about 1000.
                     Main.ToolStripButton9.PerformClick()
                     Assert.True(Main.AutoZero)
                     Assert.True(WaitFor(Function() Main.AutoZeroCounter = 0))
                     Assert.InRange(Main.AutoZeroValue, 990, 1010)
                     Assert.InRange(Reading(), -10, 10)
                     ' The stored zero stays fixed: raising the light to 1500 reads 500, and
                     ' switching zero off reads the full 1500.
                     Light(1500)
                     Pause(0.2)
                     Assert.InRange(Reading(), 490, 510)
                     Main.ToolStripButton9.PerformClick()
                     Assert.False(Main.AutoZero)
                     Pause(0.2)
                     Assert.InRange(Reading(), 1490, 1510)
                     [Stop]()
                     ' Light goes back to 1000, the level that the other tests' ranges around 1000
                     ' expect.
                     Light(1000)
                 End Sub)
    End Sub

End Class
