Imports OPM500.Tests.Desktop

''' <summary>
''' Being in the "window" collection means xUnit runs these tests one after another with the other
''' classes in that collection, never in parallel with them on the same main window.
''' </summary>
<Collection("window")>
Public Class GraphTests

    ''' <summary>Opens the graph's context menu, as a right click does.</summary>
    Friend Shared Function GraphMenu() As ContextMenuStrip
        ' The graph's own menu is shown at a fixed point inside the graph, so Items are read after
        ' Show; callers must Close it themselves, as Choose does.
        Dim menu = Main.zg1.ContextMenuStrip
        menu.Show(Main.zg1, New Point(100, 100))
        Return menu
    End Function

    ''' <summary>
    ''' Clicks a menu entry by position, so it relies on the item order asserted at the start of the
    ''' test: for example, 8 is Autoscale, 9 Manual Scale... and 10 Begin at Zero.
    ''' </summary>
    Private Shared Sub Choose(index As Integer)
        Dim menu = GraphMenu()
        menu.Items(index).PerformClick()
        menu.Close()
    End Sub

    <Fact>
    Public Sub Context_menu_holds_the_graphs_items_and_each_does_its_work()
        OnScreen(Sub()
                     Dim menu = GraphMenu()
                     ' This order fixes every index passed to Choose below; a renamed or moved
                     ' entry breaks them all.
                     Assert.Equal({"Copy", "Page Setup...", "Print...", "Save Image As...", "Set Scale to Default", "Show Point Values",
                                   "Undo All Zoom/Pan", "Un-Zoom", "Autoscale", "Manual Scale...", "Begin at Zero"}, menu.Items.Cast(Of ToolStripItem).Select(Function(item) item.Text))
                     ' At the start, only Show Point Values (5) and Autoscale (8) are checked.
                     Assert.Equal({5, 8}, Enumerable.Range(0, 11).Where(Function(i) CType(menu.Items(i), ToolStripMenuItem).Checked))
                     menu.Close()

                     ' Each click flips point values, so two clicks bring back the checked state
                     ' asserted above.
                     Choose(5)
                     Assert.False(Main.zg1.IsShowPointValues)
                     Choose(5)
                     Assert.True(Main.zg1.IsShowPointValues)

                     ' Manual Scale opens a dialog that disables the main window until OK is
                     ' clicked.
                     Choose(9)
                     Assert.False(Main.Enabled)
                     Dim scale = Application.OpenForms.OfType(Of FRM_MScale).Single()
                     ' Min and max are typed reversed and unit index 1 is chosen; the axis still
                     ' ends as 2 to 5 times 1000, 2000 to 5000, so the dialog orders the limits.
                     scale.Txt_MScale_Min.Text = "5"
                     scale.Txt_MScale_Max.Text = "2"
                     scale.Combo_MScale.SelectedIndex = 1
                     scale.Btn_OK.PerformClick()
                     Assert.True(Main.Enabled)
                     Assert.Equal({2000.0, 5000.0}, {Main.zg1.GraphPane.YAxis.Scale.Min, Main.zg1.GraphPane.YAxis.Scale.Max})
                     ' A lone dot is no number and leaves the scale; under a decimal comma the typed dot still marks the
                     ' decimals, and typing into the unit box keeps the chosen unit.
                     Choose(9)
                     scale = Application.OpenForms.OfType(Of FRM_MScale).Single()
                     Type(scale.Txt_MScale_Max, ".")
                     Type(scale.Txt_MScale_Min, "1")
                     scale.Btn_OK.PerformClick()
                     Assert.Equal({2000.0, 5000.0}, {Main.zg1.GraphPane.YAxis.Scale.Min, Main.zg1.GraphPane.YAxis.Scale.Max})
                     ' The culture changes only around this dialog; Finally sets en-US again even
                     ' if an assertion fails, so later tests parse as before.
                     Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("de-DE")
                     Try
                         Choose(9)
                         scale = Application.OpenForms.OfType(Of FRM_MScale).Single()
                         Type(scale.Txt_MScale_Max, "2.5")
                         Type(scale.Txt_MScale_Min, "1")
                         scale.Combo_MScale.SelectedIndex = 1
                         ' The unit box rejects the typed "x" and keeps the µW chosen by index.
                         Type(scale.Combo_MScale, "x")
                         Assert.Equal("µW", scale.Combo_MScale.Text)
                         scale.Btn_OK.PerformClick()
                     Finally
                         Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("en-US")
                     End Try
                     ' "2.5" is read as 2.5 although the German decimal sign is a comma: 1 and 2.5
                     ' in µW become 1000 and 2500 on the axis.
                     Assert.Equal({1000.0, 2500.0}, {Main.zg1.GraphPane.YAxis.Scale.Min, Main.zg1.GraphPane.YAxis.Scale.Max})
                     menu = GraphMenu()
                     ' Confirming a manual scale moves the check from Autoscale (8) to Manual
                     ' Scale (9).
                     Assert.Equal({5, 9}, Enumerable.Range(0, 11).Where(Function(i) CType(menu.Items(i), ToolStripMenuItem).Checked))
                     menu.Close()
                     ' Item 8 switches between the automatic and the manual scale flags; the third
                     ' click leaves the scale mode toggled once more for the steps below.
                     Choose(8)
                     Assert.True(Main.context_menue_autoscale)
                     Assert.True(Main.zg1.GraphPane.YAxis.Scale.MaxAuto)
                     Choose(8)
                     Assert.True(Main.context_menue_manuellscale)
                     Choose(8)

                     ' Begin at Zero pins the Y minimum to 0; a second click clears the flag
                     ' again.
                     Choose(10)
                     Assert.True(Main.begin_zero)
                     Assert.Equal(0, Main.zg1.GraphPane.YAxis.Scale.Min)
                     Choose(10)
                     Assert.False(Main.begin_zero)

                     Dim pane = Main.zg1.GraphPane
                     ' For Undo All Zoom/Pan (6) and Un-Zoom (7), a zoom state is pushed first, so
                     ' the click has a state to go back to: a maximum of 100 raised to 150 must
                     ' return to 100.
                     For Each item In {6, 7}
                         pane.ZoomStack.Push(pane, ZedGraph.ZoomState.StateType.Zoom)
                         Dim before = pane.XAxis.Scale.Max
                         pane.XAxis.Scale.Max = before + 50
                         Choose(item)
                         Assert.Equal(before, pane.XAxis.Scale.Max)
                     Next
                     ' After a fixed X maximum, Set Scale to Default (4) turns the maximum back to
                     ' automatic.
                     pane.XAxis.Scale.Max = 77
                     Choose(4)
                     Assert.True(pane.XAxis.Scale.MaxAuto)

                     ' The clipboard is cleared first, so the image found afterwards can only come
                     ' from Copy.
                     Clipboard.Clear()
                     Choose(0)
                     Assert.NotNull(ClipboardImage())
                     Dim image = Path.Combine(Folder, "menu.png")
                     File.Delete(image)
                     ' Answers supplies the file name to the save dialog; the image file is
                     ' deleted beforehand, so its existence proves the save.
                     Using answers As New Answers(image, 2)
                         Choose(3)
                     End Using
                     Assert.True(File.Exists(image))
                     ' Page Setup and Print only have to bring up a window; disposing Answers ends
                     ' each dialog before the next.
                     For Each item In {1, 2}
                         Using answers As New Answers()
                             Choose(item)
                             Assert.True(WaitFor(Function() answers.Windows.Count > 0))
                             Pause(0.5)
                         End Using
                     Next

                     ' With Units set to 1 the menu has ten entries instead of eleven; Units goes
                     ' back to 0 so other tests see the eleven-entry layout.
                     Main.Units = 1
                     menu = GraphMenu()
                     Assert.Equal(10, menu.Items.Count)
                     menu.Close()
                     Main.Units = 0
                 End Sub)
    End Sub

End Class
