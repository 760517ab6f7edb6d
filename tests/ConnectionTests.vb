Imports OPM500.Tests.Desktop

''' <summary>
''' Shares the window fixture with the other test classes, so the connection checked here is the one
''' made once at start-up.
''' </summary>
<Collection("window")>
Public Class ConnectionTests

    <Fact>
    Public Sub Start_connects_and_shows_the_meters_settings()
        OnScreen(Sub()
                     Assert.Equal("OPM500", Main.Text)
                     ' The status bar must report the connection with an icon, and the menus for
                     ' acquiring and saving must be usable.
                     Assert.Equal("OPM500 connected", Main.ToolStripStatusLabel1.Text)
                     Assert.NotNull(Main.ToolStripStatusLabel1.Image)
                     Assert.True(Main.EinzelsequenzToolStripMenuItem.Enabled)
                     Assert.True(Main.SpeichernToolStripMenuItem.Enabled)
                     ' WaitFor allows up to five seconds for gain level 4 to be checked; its label
                     ' must then read x 1000.
                     Assert.True(WaitFor(Function() Main.Level4ToolStripMenuItem.Checked))
                     Assert.Equal("Gain:  x 1000", Main.ToolStripStatusLabel2.Text)
                     Assert.True(Main.KHzToolStripMenuItem.Checked)
                     Assert.Equal("Bandwidth: 10KHz", Main.ToolStripStatusLabel3.Text)
                     ' Exactly one polarity is checked: non-inverting.
                     Assert.True(Main.NoninvertingToolStripMenuItem.Checked)
                     Assert.False(Main.InvertingToolStripMenuItem.Checked)
                 End Sub)
    End Sub

End Class
