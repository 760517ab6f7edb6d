Imports OPM500.Tests.Desktop

<Collection("window")>
Public Class FilterTests

    ''' <summary>A filter file: its name, its first and last wavelength, and a transmission of nm / 1000 every 10 nm.</summary>
    Private Shared Function FilterFile(name As String, first As Integer, last As Integer, Optional missing As Integer = 0) As String
        ' Blue from 400 to 700 gives its name, "400", "700" and then 31 transmissions from 0.4 to
        ' 0.7; missing drops that many values from the end, so missing:=1 leaves 30.
        Dim lines As New List(Of String) From {name, first.ToString(), last.ToString()}
        For nm = first To last Step 10
            lines.Add((nm / 1000).ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Dim path = IO.Path.Combine(Folder, name & ".FLT")
        File.WriteAllLines(path, lines.Take(lines.Count - missing))
        Return path
    End Function

    Private Shared Function Load(path As String) As List(Of String)
        ' Answers confirms the file dialog, and any message box it closes returns as the load's
        ' messages.
        Using answers As New Answers(path)
            Main.LoadFilterToolStripMenuItem.PerformClick()
            Return answers.Messages
        End Using
    End Function

    <Fact>
    Public Sub Filter_divides_the_reading_by_its_transmission_and_narrows_the_wavelengths()
        OnScreen(Sub()
                     Wavelength("0600")
                     ' Acquisition keeps running while the filter loads, so the readings must
                     ' change on the fly.
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     ' No message may appear; the filter fills the first slot, becomes the checked
                     ' filter and gives its name to both of that slot's menu entries.
                     Assert.Empty(Load(FilterFile("Blue", 400, 700)))
                     Assert.True(Main.Filter1ToolStripMenuItem.Available)
                     Assert.True(Main.Filter1ToolStripMenuItem.Checked)
                     Assert.Equal("Blue", Main.Filter1ToolStripMenuItem.Text)
                     Assert.Equal("Blue", Main.Filter1ToolStripMenuItem1.Text)
                     Assert.False(Main.NoFilterToolStripMenuItem.Checked)
                     ' The allowed wavelengths narrow to the filter's own 400 to 700 nm.
                     Assert.Equal({400, 700}, {Main.min_wavelength, Main.max_wavelength})
                     ' The pause lets readings taken before the change go by before Reading starts
                     ' counting.
                     Pause(0.2)
                     ' At 600 nm the transmission is 600 / 1000 = 0.6, so 1000 nW reads as about
                     ' 1666.7.
                     Assert.InRange(Reading(), 1000 / 0.6 - 10, 1000 / 0.6 + 10)
                     Using answers As New Answers()
                         Wavelength("800")
                         ' 800 nm lies above the filter's 700, so a message reports it and the box
                         ' is set to the maximum, written with four digits.
                         Assert.Equal({"The wavelength was above the allowed range and was set to the maximum."}, answers.Messages)
                     End Using
                     Assert.Equal("0700", Main.ToolStripTextBox1.Text)
                     Pause(0.2)
                     ' At 700 nm the transmission is 0.7: 1000 / 0.7 is about 1428.6.
                     Assert.InRange(Reading(), 1000 / 0.7 - 10, 1000 / 0.7 + 10)

                     ' Clicking the checked filter turns it off: No filter is checked, the range
                     ' widens back to 350–1100 and the reading returns to about 1000.
                     Main.Filter1ToolStripMenuItem.PerformClick()
                     Assert.False(Main.Filter1ToolStripMenuItem.Checked)
                     Assert.True(Main.NoFilterToolStripMenuItem.Checked)
                     Assert.Equal({350, 1100}, {Main.min_wavelength, Main.max_wavelength})
                     Pause(0.2)
                     Assert.InRange(Reading(), 990, 1010)
                     Main.Filter1ToolStripMenuItem.PerformClick()
                     Assert.True(Main.Filter1ToolStripMenuItem.Checked)
                     Assert.False(Main.NoFilterToolStripMenuItem.Checked)
                     Assert.Equal({400, 700}, {Main.min_wavelength, Main.max_wavelength})
                     Main.NoFilterToolStripMenuItem.PerformClick()
                     Assert.False(Main.Filter1ToolStripMenuItem.Checked)
                     Assert.True(Main.NoFilterToolStripMenuItem.Checked)
                     Assert.Equal({350, 1100}, {Main.min_wavelength, Main.max_wavelength})
                     ' The slot's second entry deletes the filter and hides both of its entries;
                     ' the reading stays at about 1000.
                     Main.Filter1ToolStripMenuItem1.PerformClick()
                     Assert.False(Main.Filter1ToolStripMenuItem.Available)
                     Assert.False(Main.Filter1ToolStripMenuItem1.Available)
                     Pause(0.2)
                     Assert.InRange(Reading(), 990, 1010)
                     [Stop]()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Filter_file_of_the_wrong_length_and_a_sixth_filter_are_refused()
        OnScreen(Sub()
                     Wavelength("0600")
                     ' A file one value short of its wavelength range is refused, and No filter
                     ' stays checked with the reading unchanged.
                     Assert.Equal({"The file could not be read."}, Load(FilterFile("Short", 400, 700, missing:=1)))
                     Assert.True(Main.NoFilterToolStripMenuItem.Checked)
                     Acquire(Main.EinzelsequenzToolStripMenuItem)
                     Assert.InRange(Reading(), 990, 1010)
                     [Stop]()
                     Dim filters = {Main.Filter1ToolStripMenuItem1, Main.Filter2ToolStripMenuItem1, Main.Filter3ToolStripMenuItem1,
                                    Main.Filter4ToolStripMenuItem1, Main.Filter5ToolStripMenuItem1}
                     For Each slot In Enumerable.Range(1, 5)
                         ' Slot n starts at 400 + 10·n nm and ends at 900, and the slot it lands
                         ' in takes its name.
                         Assert.Empty(Load(FilterFile("Slot" & slot, 400 + slot * 10, 900)))
                         Assert.Equal("Slot" & slot, filters(slot - 1).Text)
                     Next
                     ' 450 to 900 matches the range of Slot5, the last one loaded: 400 + 5·10 =
                     ' 450.
                     Assert.Equal({450, 900}, {Main.min_wavelength, Main.max_wavelength})
                     ' With every slot full, a sixth filter is refused with a message.
                     Assert.Equal({"All five filter slots are in use. Please delete a filter first."}, Load(FilterFile("Sixth", 400, 700)))
                     For Each delete In filters
                         ' Each filter is deleted through its second entry, so later tests find
                         ' all slots free.
                         delete.PerformClick()
                     Next
                     Assert.True(Main.NoFilterToolStripMenuItem.Checked)
                     ' Once No filter is clicked, the range must be back at 350–1100.
                     Main.NoFilterToolStripMenuItem.PerformClick()
                     Assert.Equal({350, 1100}, {Main.min_wavelength, Main.max_wavelength})
                 End Sub)
    End Sub

End Class
