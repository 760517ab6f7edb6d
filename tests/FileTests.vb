Imports OPM500.Tests.Desktop

<Collection("window")>
Public Class FileTests

    ''' <summary>
    ''' Writes a measurement file in the form Open reads: four header lines for date, wavelength,
    ''' filter and unit, then the values on one line, each followed by a semicolon.
    ''' </summary>
    Private Shared Function Measurement(name As String, values As String) As String
        Dim path = IO.Path.Combine(Folder, name)
        File.WriteAllText(path, "Date and time :1" & vbCrLf & "Wavelength: 0600nm" & vbCrLf & "Filter: No Filter; " & vbCrLf & "Unit: nW" & vbCrLf & values)
        Return path
    End Function

    Private Shared Function Open(path As String) As List(Of String)
        ' Answers fills in and confirms the file dialog from its timer, which keeps ticking while
        ' PerformClick waits on the modal dialog; the message list stays readable after Dispose,
        ' which only disposes the timer.
        Using answers As New Answers(path)
            Main.ÖffnenToolStripMenuItem.PerformClick()
            Return answers.Messages
        End Using
    End Function

    Private Shared Function SaveAs(path As String, type As Integer) As List(Of String)
        ' The old file is deleted so the checks read what this save wrote; type is the 1-based
        ' entry in the dialog's file type list.
        File.Delete(path)
        Using answers As New Answers(path, type)
            Main.SpeichernunterToolStripMenuItem.PerformClick()
            Return answers.Windows
        End Using
    End Function

    <Fact>
    Public Sub Open_plots_a_saved_measurement_and_refuses_a_broken_one()
        OnScreen(Sub()
                     ' "1,5" must read as 1.5, so Open takes a comma as a decimal sign, and no
                     ' message box may appear.
                     Assert.Empty(Open(Measurement("three.TZA", "1,5;2.5;3;")))
                     Assert.Equal({1.5, 2.5, 3.0}, Enumerable.Range(0, Points.Count).Select(Function(i) Points(i).Y))
                     ' Each value is plotted at its index: 0, 1 and 2.
                     Assert.Equal({0.0, 1.0, 2.0}, Enumerable.Range(0, Points.Count).Select(Function(i) Points(i).X))
                     Assert.EndsWith("nW", Main.zg1.GraphPane.YAxis.Title.Text)
                     ' "7;x;9;" is refused with a message, yet 7, read before the bad value, stays
                     ' on the curve.
                     Assert.Equal({"The file could not be read."}, Open(Measurement("broken.TZA", "7;x;9;")))
                     Assert.Equal({7.0}, Enumerable.Range(0, Points.Count).Select(Function(i) Points(i).Y))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Save_writes_the_header_and_the_values_as_TZA_or_CSV()
        OnScreen(Sub()
                     Wavelength("0600")
                     Open(Measurement("three.TZA", "1,5;2.5;3.257;"))
                     Dim saved = Path.Combine(Folder, "saved.TZA")
                     Assert.Contains("DialogForm", SaveAs(saved, 1))
                     Dim lines = File.ReadAllLines(saved)
                     Assert.StartsWith("Date and time :", lines(0))
                     ' The header is written back after a fresh date line, and the values come out
                     ' with two decimals and a point: 3.257 becomes 3.26.
                     Assert.Equal({"Wavelength: 0600nm", "Filter: No Filter; ", "Unit: nW", "1.5;2.5;3.26;"}, lines.Skip(1))
                     Open(Measurement("two.TZA", "4;5;"))
                     Using answers As New Answers()
                         ' Save without a dialog must reuse the last saved path: the values of
                         ' two.TZA end up in saved.TZA, not in the file just opened.
                         Main.SpeichernToolStripMenuItem.PerformClick()
                         Pause(0.2)
                         Assert.Empty(answers.Windows)
                     End Using
                     Assert.Equal("4;5;", File.ReadAllLines(saved).Last())
                     Dim csv = Path.Combine(Folder, "saved.CSV")
                     Assert.Contains("DialogForm", SaveAs(csv, 3))
                     ' Skip(3) passes the date, wavelength and filter lines; a CSV then holds
                     ' "index;value" lines under the unit.
                     Assert.Equal({"Unit: nW", "0;4", "1;5"}, File.ReadAllLines(csv).Skip(3))
                     Open(Measurement("three.TZA", "6;7;8;"))
                     Main.SpeichernToolStripMenuItem.PerformClick()
                     ' A plain Save after the CSV save writes CSV again, now with three points.
                     Assert.Equal({"Unit: nW", "0;6", "1;7", "2;8"}, File.ReadAllLines(csv).Skip(3))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Export_and_copy_give_the_graph_image_and_printing_opens_its_windows()
        OnScreen(Sub()
                     Open(Measurement("three.TZA", "1;2;3;"))
                     Dim image = Path.Combine(Folder, "graph.png")
                     File.Delete(image)
                     ' File type 2 is chosen for the image export.
                     Using answers As New Answers(image, 2)
                         Main.ExportierenToolStripMenuItem.PerformClick()
                     End Using
                     ' 0x89 is the first byte of the PNG signature.
                     Assert.Equal(&H89, File.ReadAllBytes(image)(0))
                     Clipboard.Clear()
                     Main.KopierenToolStripMenuItem.PerformClick()
                     ' ClipboardImage reads the image through reflection; its width must match the
                     ' graph pane's rectangle.
                     Assert.Equal(Main.zg1.GraphPane.Rect.Width, ClipboardImage().Width)
                     Clipboard.Clear()
                     Main.KopierenToolStripButton.PerformClick()
                     Assert.NotNull(ClipboardImage())
                     ' This machine has no printer: Print opens the print dialog, Preview and Page setup say so.
                     For Each item As ToolStripItem In {Main.DruckenToolStripMenuItem, Main.DruckenToolStripButton, Main.SeitenansichtToolStripMenuItem, Main.DruckvorschauToolStripMenuItem}
                         Using answers As New Answers()
                             item.PerformClick()
                             ' Each item must open at least one window within five seconds; the
                             ' half second after lets Answers close whatever follows before it is
                             ' disposed.
                             Assert.True(WaitFor(Function() answers.Windows.Count > 0))
                             Pause(0.5)
                         End Using
                     Next
                 End Sub)
    End Sub

End Class
