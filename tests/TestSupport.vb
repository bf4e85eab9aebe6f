Imports System.IO
Imports System.Reflection

''' <summary>
''' Runs the program as a user does: the stand-in's settings, the main window, its clicks, and
''' the message boxes that answer them.
''' </summary>
Public Module TestSupport
    ''' <summary>Texts of the message boxes closed by AnswerMessageBoxes, oldest first.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private WithEvents answerTimer As New Timer With {.Interval = 50}

    ''' <summary>Writes a new stand-in settings file (one line a string) and points ADIS_STANDIN at it.</summary>
    Public Sub UseStandIn(ByVal ParamArray lines As String())
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "adis_" & Guid.NewGuid().ToString() & ".standin")
        File.WriteAllLines(fileName, lines)
        Environment.SetEnvironmentVariable("ADIS_STANDIN", fileName)
    End Sub

    Public ReadOnly Property Main As FormMain
        Get
            Return Vibration_Evaluation.My.MyProject.Forms.FormMain
        End Get
    End Property

    ''' <summary>Chooses the device in the main window and presses Connect, answering any message box.</summary>
    Public Function Connect(ByVal device As ControlType) As FormMain
        Messages.Clear()
        Main.Show()
        Main.cbxDevice.SelectedIndex = device
        AnswerMessageBoxes()
        Main.ButtonConnect.PerformClick()
        Return Main
    End Function

    ''' <summary>From now on, each message box that opens is read and closed with OK.</summary>
    Public Sub AnswerMessageBoxes()
        answerTimer.Start()
    End Sub

    Private Sub answerTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerTimer.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If form.GetType().Name.Contains("MessageBox") AndAlso form.Visible Then
                Dim textField As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(CStr(textField.GetValue(form)))
                form.DialogResult = DialogResult.OK
            ElseIf form.Text = "ADIS16000 Network" AndAlso form.Visible Then
                ' FormNetwork's own message box.
                Messages.Add(form.Controls.OfType(Of Label)().First().Text)
                form.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    ''' <summary>Runs the script on the form of type T once it is shown (as a modal dialog, for example).</summary>
    Public Sub OnceShown(Of T As Form)(ByVal script As Action(Of T))
        Dim watch As New Timer With {.Interval = 50}
        AddHandler watch.Tick, Sub()
                                   Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If shown Is Nothing Then Exit Sub
                                   watch.Stop()
                                   script(shown)
                               End Sub
        watch.Start()
    End Sub

    ''' <summary>Records the time (s) of each new plot that the main window draws, while watching.</summary>
    Public Class PlotWatcher
        Public ReadOnly Times As New List(Of Double)
        Private ReadOnly clock As Stopwatch = Stopwatch.StartNew()
        Private lastPlot As Double()() = Main.plotSeries

        Public Sub New()
            AddHandler Main.plotArea.Paint, AddressOf Painted
        End Sub

        Private Sub Painted(ByVal sender As Object, ByVal e As PaintEventArgs)
            If Main.plotSeries IsNot lastPlot Then Times.Add(clock.Elapsed.TotalSeconds)
            lastPlot = Main.plotSeries
        End Sub

        Public Sub StopWatching()
            RemoveHandler Main.plotArea.Paint, AddressOf Painted
        End Sub
    End Class

    ''' <summary>Reads a register of the connected device through the program's own register access.</summary>
    Public Function DeviceRegister(ByVal label As String) As UInteger
        Return Dut.ReadUnsigned(Reg(label))
    End Function
End Module

''' <summary>The tests share the main window, one at a time.</summary>
<CollectionDefinition("Main window")>
Public Class MainWindowCollection
    Implements ICollectionFixture(Of MainWindowFixture)
End Class

''' <summary>
''' Disposes the windows while they can still be laid out: Mono's finalizers cannot dispose an
''' owned window once the fonts are gone, which fails the run's end.
''' </summary>
Public Class MainWindowFixture
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Vibration_Evaluation.My.MyProject.Forms.FormNetworkChannel.Dispose()
        Vibration_Evaluation.My.MyProject.Forms.FormNetworkSearch.Dispose()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
End Class
