Imports OPM500.Tests.Desktop

<Collection("window")>
Public Class WindowTests

    <Fact>
    Public Sub Preferences_are_stored_and_applied_and_invalid_entries_fall_back()
        OnScreen(Sub()
                     ' The preferences dialog disables the main window while it is open.
                     Main.EinstellungenToolStripMenuItem.PerformClick()
                     Assert.False(Main.Enabled)
                     Dim p = Application.OpenForms.OfType(Of FRM_Preferences).Single()
                     Assert.Equal("English - EN", p.Combo_Language.Text)
                     Assert.Equal(Main.repeat_xwidth.ToString(), p.Txt_repeat_xwidth.Text)
                     Assert.True(p.Pref_Radio_unit_W.Checked)
                     ' Each invalid entry falls back when the box loses focus: a time delay below
                     ' 30 becomes 30, a non-number display delay 100, a width of 5 becomes 10, and
                     ' averaging or zero counts that are empty, dots or 1 become 2.
                     For Each entry In {(p.txt_set_timedelay, "10", "30"), (p.txt_set_displaydelay, "x", "100"), (p.Txt_repeat_xwidth, "5", "10"),
                                        (p.txt_set_average, "1", "2"), (p.txt_set_zero, "", "2"), (p.txt_set_average, ".", "2"), (p.txt_set_zero, "..", "2")}
                         entry.Item1.Text = entry.Item2
                         Raise(entry.Item1, "OnLostFocus", EventArgs.Empty)
                         Assert.Equal(entry.Item3, entry.Item1.Text)
                     Next
                     ' The time delay is stored as soon as its box loses focus, before OK is
                     ' clicked.
                     Assert.Equal("30", My.Computer.Registry.GetValue(Key, "time_delay", ""))
                     p.Txt_repeat_xwidth.Text = "50"
                     p.txt_set_timedelay.Text = "40"
                     p.txt_set_displaydelay.Text = "600"
                     p.txt_set_average.Text = "5"
                     p.txt_set_zero.Text = "4"
                     p.CHK_set_beginzero.Checked = True
                     p.BTN_set_OK.PerformClick()
                     Assert.True(Main.Enabled)
                     ' OK applies all five values, turns on begin at zero, mirrors the time delay
                     ' into the toolbar box and pins the Y minimum to 0.
                     Assert.Equal({50, 40, 600, 5, 4}, {Main.repeat_xwidth, Main.time_delay, Main.delay_display, Main.average_samples, Main.Zero_samples})
                     Assert.True(Main.begin_zero)
                     Assert.Equal("40", Main.ToolStripTextBox2.Text)
                     Assert.Equal(0, Main.zg1.GraphPane.YAxis.Scale.Min)
                     ' The registry gets every value as text; Units stays "0" because the watt
                     ' option stays selected.
                     Assert.Equal({"50", "40", "600", "5", "4", "True", "0"},
                                  {"X_repeat_width", "time_delay", "delay_display", "averaging_samples", "zero_samples", "beginn_zero", "Units"}.Select(Function(name) My.Computer.Registry.GetValue(Key, name, "").ToString()))
                     ' The reopened dialog shows the stored values, and the checks after it show
                     ' that Prefer applies its changes.
                     Prefer(Sub(again)
                                Assert.Equal("600", again.txt_set_displaydelay.Text)
                                Assert.True(again.CHK_set_beginzero.Checked)
                                again.Txt_repeat_xwidth.Text = "100"
                                again.txt_set_timedelay.Text = "30"
                                again.txt_set_displaydelay.Text = "500"
                                again.txt_set_average.Text = "10"
                                again.txt_set_zero.Text = "10"
                                again.CHK_set_beginzero.Checked = False
                            End Sub)
                     Assert.False(Main.begin_zero)
                     Assert.Equal(30, Main.time_delay)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Help_windows_show_the_program_and_the_meter_and_give_the_main_window_back()
        OnScreen(Sub()
                     ' The About dialog disables the main window until OK is clicked.
                     Main.InfoToolStripMenuItem.PerformClick()
                     Dim about = Application.OpenForms.OfType(Of FRM_About).Single()
                     Assert.False(Main.Enabled)
                     Assert.Equal("OPM500", about.Lbl_Title.Text)
                     Assert.Equal("Version 1.0.0.0", about.Lbl_Version.Text)
                     Assert.Contains("Dortetor Engineering", about.Lbl_Copyright.Text)
                     about.Btn_OK.PerformClick()
                     Assert.True(Main.Enabled)
                     ' Info is opened twice, so a second dialog must work after the first is
                     ' closed and disposed; the detector range fills in with a delay, hence
                     ' WaitFor.
                     For Each time In {1, 2}
                         Main.TZAInfoToolStripMenuItem1.PerformClick()
                         Dim info = Application.OpenForms.OfType(Of FRM_Info).Single()
                         Assert.False(Main.Enabled)
                         Assert.Equal("OPM Info", info.Text)
                         Assert.True(WaitFor(Function() info.Lbl_Info_Det.Text = "350nm - 1100nm"))
                         ' The device name may end in line breaks, which are trimmed before
                         ' comparing; the device and serial labels must not overlap.
                         Assert.Equal({"OPM500", "12345", "2024-03-15"}, {info.Lbl_Info_Device.Text.TrimEnd(ChrW(10), ChrW(13)), info.Lbl_Info_Serial.Text, info.Lbl_Info_DOF.Text})
                         Assert.False(info.Lbl_Info_Device.Bounds.IntersectsWith(info.Lbl_Info_Serial.Bounds))
                         info.Btn_Close.PerformClick()
                         Assert.True(info.IsDisposed)
                         Assert.True(Main.Enabled)
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub Unplugging_the_meter_or_the_detector_greys_the_window_until_it_is_back()
        OnScreen(Sub()
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     ' While the Unplugged file exists, the status reads "OPM500 not found" and
                     ' acquisition is disabled; deleting it reconnects and readings resume near
                     ' 1000.
                     File.WriteAllText(Unplugged, "")
                     Assert.True(WaitFor(Function() Main.ToolStripStatusLabel1.Text = "OPM500 not found" AndAlso Not Main.EinzelsequenzToolStripMenuItem.Enabled))
                     File.Delete(Unplugged)
                     Assert.True(WaitFor(Function() Main.ToolStripStatusLabel1.Text = "OPM500 connected" AndAlso Main.EinzelsequenzToolStripMenuItem.Enabled))
                     Pause(0.5)
                     Assert.InRange(Reading(), 990, 1010)
                     Using answers As New Answers()
                         ' While DetectorOff exists, DET_ERR is set and an error message appears;
                         ' deleting the file clears it, re-enables acquisition and ends with a
                         ' recovery message.
                         File.WriteAllText(DetectorOff, "")
                         Assert.True(WaitFor(Function() DET_ERR AndAlso Not Main.EinzelsequenzToolStripMenuItem.Enabled))
                         Assert.True(WaitFor(Function() answers.Messages.Count > 0))
                         Assert.Equal("Detector error: please check the detector and its connection.", answers.Messages.First())
                         File.Delete(DetectorOff)
                         Assert.True(WaitFor(Function() Not DET_ERR AndAlso Main.EinzelsequenzToolStripMenuItem.Enabled))
                         Assert.Equal("The detector works again.", answers.Messages.Last())
                     End Using
                     ' Readings are checked only once break is false again.
                     Assert.True(WaitFor(Function() Not break))
                     Assert.InRange(Reading(), 990, 1010)
                     [Stop]()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Languages_reach_the_main_window_and_the_dialogs()
        OnScreen(Sub()
                     ' Each tuple holds the language code, its index in the language box, and the
                     ' expected menu, gain, status, axis, preferences and scale texts; English
                     ' comes last, so the window ends in English.
                     For Each language In {("DE", 0, "&Datei", "Verstärkung:  x 1000", "OPM500 verbunden", "Messpunkte", "Einstellungen", "Y-Achse"),
                                           ("CN", 2, "文件(&F)", "增益:  x 1000", "OPM500 已连接", "采样点", "首选项", "Y 轴"),
                                           ("EN", 1, "&File", "Gain:  x 1000", "OPM500 connected", "Samples", "Preferences", "Y-Axis")}
                         ' Choosing a language stores its code in Main.language and in the
                         ' registry.
                         Prefer(Sub(p) p.Combo_Language.SelectedIndex = language.Item2)
                         Assert.Equal(language.Item1, Main.language)
                         Assert.Equal(language.Item1, My.Computer.Registry.GetValue(Key, "language", ""))
                         Assert.Equal(language.Item3, Main.DateiToolStripMenuItem.Text)
                         Assert.Equal(language.Item4, Main.ToolStripStatusLabel2.Text)
                         Assert.Equal(language.Item5, Main.ToolStripStatusLabel1.Text)
                         Assert.Equal(language.Item6, Main.zg1.GraphPane.XAxis.Title.Text)
                         Main.EinstellungenToolStripMenuItem.PerformClick()
                         Dim preferences = Application.OpenForms.OfType(Of FRM_Preferences).Single()
                         Assert.Equal(language.Item7, preferences.Text)
                         preferences.BTN_Set_Cancel.PerformClick()
                         ' The graph menu is reused from GraphTests; item 9 opens the manual scale
                         ' dialog, whose title must also be translated.
                         Dim menu = GraphTests.GraphMenu()
                         menu.Items(9).PerformClick()
                         menu.Close()
                         Dim scale = Application.OpenForms.OfType(Of FRM_MScale).Single()
                         Assert.Equal(language.Item8, scale.Text)
                         scale.Btn_OK.PerformClick()
                         Assert.True(Main.Enabled)
                     Next
                 End Sub)
    End Sub

End Class
