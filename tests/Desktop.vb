Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shows the program's main window, its My.Forms default instance, on a thread of its own that pumps its
''' messages, and runs each test's steps on that thread. The window stays open for all tests and is closed
''' when they are done, which ends the program's threads.
''' </summary>
Public Class Desktop
    Implements IDisposable

    Friend Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "opm500-tests")
    Friend Shared ReadOnly Unplugged As String = Path.Combine(Folder, "unplugged")
    Friend Shared ReadOnly DetectorOff As String = Path.Combine(Folder, "detector-off")
    Friend Const Key As String = "HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500"
    Private Shared ReadOnly work As New BlockingCollection(Of Action)
    Private Shared window As Thread

    Friend Shared ReadOnly Property Main As FRM_Main
        Get
            Return Global.OPM500.My.MyProject.Forms.FRM_Main
        End Get
    End Property

    Friend Shared Sub OnScreen(steps As Action)
        SyncLock work
            If window Is Nothing Then
                Directory.CreateDirectory(Folder)
                File.Delete(Unplugged)
                File.Delete(DetectorOff)
                Environment.SetEnvironmentVariable("OPM500_UNPLUG_FILE", Unplugged)
                Environment.SetEnvironmentVariable("OPM500_DETECTOR_OFF_FILE", DetectorOff)
                Light(1000)
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Dortetor Engineering\OPM500", False)
                window = New Thread(AddressOf Pump) With {.IsBackground = True}
                window.SetApartmentState(ApartmentState.STA)
                window.Start()
                OnScreen(Sub()
                             Main.Show()
                             Assert.True(WaitFor(Function() Main.ToolStripStatusLabel1.Text = "OPM500 connected" AndAlso
                                                     Main.max_wavelength_Detector > 0 AndAlso Correction_factor > 0 AndAlso Not break))
                         End Sub)
            End If
        End SyncLock
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim done As New ManualResetEventSlim
        work.Add(Sub()
                     Try
                         steps()
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     End Try
                     done.Set()
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("the window does not answer")
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    Private Shared Sub Pump()
        Dim steps As Action = Nothing
        Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("en-US")
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture
        Do
            If work.TryTake(steps, 5) Then
                steps()
            Else
                Application.DoEvents()
            End If
        Loop
    End Sub

    ''' <summary>Pumps the window's messages until the condition holds or the seconds pass.</summary>
    Friend Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Double = 5) As Boolean
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(2)
        Loop
        Return True
    End Function

    Friend Shared Sub Pause(seconds As Double)
        WaitFor(Function() False, seconds)
    End Sub

    ''' <summary>The light on the stand-in meter's detector, in nW.</summary>
    Friend Shared Sub Light(nW As Double, Optional dark As Double = 0)
        Environment.SetEnvironmentVariable("OPM500_LIGHT_NW", nW.ToString(Globalization.CultureInfo.InvariantCulture))
        Environment.SetEnvironmentVariable("OPM500_DARK_NW", dark.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>The points of the graph's curve.</summary>
    Friend Shared ReadOnly Property Points As ZedGraph.IPointList
        Get
            Return Main.zg1.GraphPane.CurveList(0).Points
        End Get
    End Property

    ''' <summary>Waits for a few new points and gives the mean of their values.</summary>
    Friend Shared Function Reading(Optional count As Integer = 5) As Double
        Dim start = Points.Count
        Assert.True(WaitFor(Function() Points.Count >= start + count + 1), "no readings")
        Return Enumerable.Range(Points.Count - count, count).Average(Function(i) Points(i).Y)
    End Function

    ''' <summary>Types text into a box, key by key, as the keyboard does.</summary>
    Friend Shared Sub Type(box As Control, text As String)
        box.Text = ""
        For Each character In text
            Dim press As New KeyPressEventArgs(character)
            Raise(box, "OnKeyPress", press)
            If Not press.Handled Then box.Text &= character
        Next
    End Sub

    ''' <summary>Types a wavelength into its box, presses Enter and waits for the meter's correction.</summary>
    Friend Shared Sub Wavelength(nm As String)
        Type(Main.ToolStripTextBox1.TextBox, nm)
        Raise(Main.ToolStripTextBox1.TextBox, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Pause(0.3)
        Assert.True(WaitFor(Function() Not break))
    End Sub

    ''' <summary>The image on the clipboard: Mono keeps it in its X11 layer and gives no image back through Clipboard.</summary>
    Friend Shared Function ClipboardImage() As Image
        Dim x11 = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim clip = x11.GetField("Clipboard", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        Return clip.GetType().GetField("image_source", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(clip)
    End Function

    Friend Shared Sub Raise(box As Control, handler As String, e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {e})
    End Sub

    ''' <summary>Opens the Preferences from the Edit menu, lets the test fill them in and presses OK.</summary>
    Friend Shared Sub Prefer(fill As Action(Of FRM_Preferences))
        Main.EinstellungenToolStripMenuItem.PerformClick()
        Dim preferences = Application.OpenForms.OfType(Of FRM_Preferences).Single()
        fill(preferences)
        preferences.BTN_set_OK.PerformClick()
        Assert.True(Main.Enabled)
    End Sub

    Friend Shared Sub Acquire(mode As ToolStripItem)
        mode.PerformClick()
        Assert.True(WaitFor(Function() Points.Count > 3), "no readings")
    End Sub

    Friend Shared Sub [Stop]()
        Main.StopToolStripMenuItem.PerformClick()
        Pause(0.2)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If window IsNot Nothing Then OnScreen(Sub() Main.Close())
        Finally
            MOD_Communication.termination = True
            MOD_Timer.termination = True
            Thread.Sleep(1500)
        End Try
    End Sub
End Class

<CollectionDefinition("window")>
Public Class WindowCollection
    Implements ICollectionFixture(Of Desktop)
End Class

''' <summary>
''' Answers the modal windows that open while it lives: a message box is closed and its text kept, a file
''' dialog gets the file name and, where given, the file type, and is confirmed; other windows are closed.
''' </summary>
Friend Class Answers
    Implements IDisposable

    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Windows As New List(Of String)
    Friend File As String
    Friend FileType As Integer
    Private ReadOnly timer As New System.Windows.Forms.Timer With {.Interval = 50}

    Friend Sub New(Optional file As String = Nothing, Optional fileType As Integer = 0)
        Me.File = file
        Me.FileType = fileType
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each open In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal OrElse TypeOf f Is PrintPreviewDialog).ToList()
            Dim kind = open.GetType()
            Windows.Add(kind.Name)
            If kind.Name = "MessageBoxForm" Then
                Messages.Add(kind.GetField("msgbox_text", Hidden).GetValue(open))
                open.Close()
            ElseIf kind.Name = "DialogForm" AndAlso File IsNot Nothing Then
                Dim dialog = kind.GetField("owner", Hidden).GetValue(open)
                If FileType > 0 Then Part(Of ComboBox)(dialog, "fileTypeComboBox").SelectedIndex = FileType - 1
                Part(Of ComboBox)(dialog, "fileNameComboBox").Text = File
                Part(Of Button)(dialog, "openSaveButton").PerformClick()
            Else
                open.Close()
            End If
        Next
    End Sub

    Private Function Part(Of T)(dialog As Object, name As String) As T
        Return GetType(FileDialog).GetField(name, Hidden).GetValue(dialog)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
