''' <summary>
''' Each test starts the program through frmMain's own Sub Main and drives it on its UI thread,
''' with a <see cref="Microphone"/> on standard input, where the recognizer listens.
''' </summary>
Public Class frmMainTests

    <Fact>
    Public Sub StartComesUpListening()
        RunProgram(Sub(form, microphone)
                       Assert.True(form.Visible)
                       ' The button caption names the next action, so "End Listening" shows that
                       ' dictation is already on when the window appears.
                       Assert.Equal("End Listening", form.btnBeginEndRecognition.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DictationAppendsThePhraseAndListsItsAlternates()
        RunProgram(Sub(form, microphone)
                       microphone.Say("hello there|hollow there|hello their")
                       Assert.Equal("hello there ", form.txtInput.Text)
                       ' 12 is the length of "hello there " with its trailing space, so the caret
                       ' ends up after the appended text.
                       Assert.Equal(12, form.txtInput.SelectionStart)
                       Assert.Equal({"hollow there", "hello their"}, form.lstVRAlternates.Items.Cast(Of String)())

                       microphone.Say("dog")
                       Assert.Equal("hello there dog ", form.txtInput.Text)
                       Assert.Equal(16, form.txtInput.SelectionStart)
                       ' A line with no "|" has no alternates, so the earlier ones must be
                       ' cleared.
                       Assert.Empty(form.lstVRAlternates.Items)
                       ' Context is listed only in verbose mode, so this relies on verboseMode
                       ' being on at startup.
                       Assert.Equal({"animal", "pet", "bark", "bone", "tail"}, form.lstOMContext.Items.Cast(Of String)())
                   End Sub)
    End Sub

    <Fact>
    Public Sub BeginEndListeningTurnsDictationOffAndOn()
        RunProgram(Sub(form, microphone)
                       form.btnBeginEndRecognition.PerformClick()
                       Assert.Equal("Begin Listening", form.btnBeginEndRecognition.Text)
                       microphone.Say("unheard")
                       Assert.Equal("", form.txtInput.Text)

                       form.btnBeginEndRecognition.PerformClick()
                       Assert.Equal("End Listening", form.btnBeginEndRecognition.Text)
                       microphone.Say("heard")
                       Assert.Equal("heard ", form.txtInput.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub FileExitEndsTheProgram()
        RunProgram(Sub(form, microphone)
                       form.mnuExit.PerformClick()
                       Assert.True(form.IsDisposed)
                   End Sub)
    End Sub

    <Fact>
    Public Sub TypedWordsListTheirOpenMindContext()
        RunProgram(Sub(form, microphone)
                       form.txtInput.Text = "xyzzy"
                       Assert.Empty(form.lstOMContext.Items)
                       ' The whole text box content is the lookup key, so only an exact single
                       ' word finds an entry.
                       form.txtInput.Text = "dog"
                       Assert.Equal({"animal", "pet", "bark", "bone", "tail"}, form.lstOMContext.Items.Cast(Of String)())
                       ' Each change clears the previous context first, so the words for dog do
                       ' not linger.
                       form.txtInput.Text = "cat"
                       Assert.Equal({"animal", "pet", "meow", "mouse", "fur"}, form.lstOMContext.Items.Cast(Of String)())
                   End Sub)
    End Sub

End Class
