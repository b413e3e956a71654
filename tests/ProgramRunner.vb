''' <summary>
''' Runs every form of the tests on one STA thread that lives for the whole run: Mono's WinForms
''' corrupts its heap when forms are made on more than one thread.
''' </summary>
Public Module ProgramRunner
    Private ReadOnly jobs As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly uiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim thread As New Thread(Sub()
                                     For Each job As Action In jobs.GetConsumingEnumerable()
                                         job()
                                     Next
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.IsBackground = True
        thread.Start()
        Return thread
    End Function

    ''' <summary>
    ''' Starts the program as it starts itself, runs the script once the main window is up, then
    ''' closes that window unless the script ended the program. Message boxes are closed as
    ''' they open.
    ''' </summary>
    Public Sub RunProgram(ByVal script As Action(Of frmMain, Microphone))
        Dim failure As Exception = Nothing
        Dim finished As New ManualResetEventSlim
        jobs.Add(Sub()
                     Dim microphone As New Microphone
                     Console.SetIn(microphone)
                     Dim scriptTimer As New Windows.Forms.Timer With {.Interval = 10}
                     Dim boxCloser As New Windows.Forms.Timer With {.Interval = 50}
                     AddHandler scriptTimer.Tick,
                         Sub()
                             Dim form As frmMain = Application.OpenForms.OfType(Of frmMain)().FirstOrDefault()
                             If form Is Nothing Then Return
                             scriptTimer.Stop()
                             Try
                                 script(form, microphone)
                             Catch ex As Exception
                                 failure = ex
                             End Try
                             If Not form.IsDisposed Then form.Close()
                         End Sub
                     AddHandler boxCloser.Tick,
                         Sub()
                             For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(open) TypeOf open IsNot frmMain).ToList()
                                 box.Close()
                             Next
                         End Sub
                     Try
                         scriptTimer.Start()
                         boxCloser.Start()
                         frmMain.Main()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         scriptTimer.Dispose()
                         boxCloser.Dispose()
                         finished.Set()
                     End Try
                 End Sub)
        Assert.True(finished.Wait(TimeSpan.FromSeconds(60)), "the program did not end")
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub
End Module

''' <summary>
''' Standard input for the recognizer: the lines that the test says.
''' </summary>
Public Class Microphone
    Inherits IO.TextReader

    Private ReadOnly lines As New Concurrent.BlockingCollection(Of String)
    Private linesAsked As Integer
    Private linesSaid As Integer

    Public Overrides Function ReadLine() As String
        Interlocked.Increment(linesAsked)
        Return lines.Take()
    End Function

    ''' <summary>
    ''' Says a line and lets the form handle what the recognizer makes of it. Not after File >
    ''' Exit: pumping messages then takes the program's quit message from its loop.
    ''' </summary>
    Public Sub Say(ByVal line As String)
        linesSaid += 1
        lines.Add(line)
        ' The recognizer asks for the next line only after it has handed this one to the form.
        Assert.True(SpinWait.SpinUntil(Function() Volatile.Read(linesAsked) > linesSaid, 10000), "the recognizer did not take the line")
        Application.DoEvents()
    End Sub
End Class
