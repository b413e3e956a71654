' Runs a dictation window on the shared speech recognizer and shows each recognized phrase
' together with the recognizer's alternate readings. On load, the engine and grammar are created
' first. The word-to-context table is then read from a tab-separated file, and dictation is
' switched on. Each Recognition event passes through speechRecognized to UpdateDisplay, which
' appends the text, refreshes the alternates and hands the phrase to UpdateOMCSNetContext. The
' button and the Exit menu item change the dictation state through the one speechGrammar object,
' so that object must exist before either is used.
Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic.FileIO
Imports System.IO.Stream
Imports System.Drawing.Imaging
Imports System.IO
Imports SpeechLib

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	Friend WithEvents txtInput As System.Windows.Forms.RichTextBox
	Friend WithEvents btnBeginEndRecognition As System.Windows.Forms.Button
	Friend WithEvents mnuMainMenu As System.Windows.Forms.MainMenu
	Friend WithEvents mnuFileMenu As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
	Friend WithEvents txtDebug As System.Windows.Forms.TextBox
	Friend WithEvents grpVRAlts As System.Windows.Forms.GroupBox
	Friend WithEvents grpOpenMind As System.Windows.Forms.GroupBox
	Friend WithEvents lstOMContext As System.Windows.Forms.ListBox
	Friend WithEvents grpAlternates As System.Windows.Forms.GroupBox
	Friend WithEvents lstAlternates As System.Windows.Forms.ListBox
	Friend WithEvents lstVRAlternates As System.Windows.Forms.ListBox
	''' <summary>
	''' Runs the form's message loop on a single-threaded apartment thread, where the COM speech
	''' objects are later created in the Load handler.
	''' </summary>
	<STAThread()> Public Shared Sub Main()
		System.Windows.Forms.Application.Run(New frmMain)
	End Sub
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call
	End Sub
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
       <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
           Me.txtInput = New System.Windows.Forms.RichTextBox
           Me.btnBeginEndRecognition = New System.Windows.Forms.Button
           Me.grpVRAlts = New System.Windows.Forms.GroupBox
           Me.lstVRAlternates = New System.Windows.Forms.ListBox
           Me.mnuMainMenu = New System.Windows.Forms.MainMenu
           Me.mnuFileMenu = New System.Windows.Forms.MenuItem
           Me.mnuExit = New System.Windows.Forms.MenuItem
           Me.txtDebug = New System.Windows.Forms.TextBox
           Me.grpOpenMind = New System.Windows.Forms.GroupBox
           Me.lstOMContext = New System.Windows.Forms.ListBox
           Me.grpAlternates = New System.Windows.Forms.GroupBox
           Me.lstAlternates = New System.Windows.Forms.ListBox
           Me.grpVRAlts.SuspendLayout()
           Me.grpOpenMind.SuspendLayout()
           Me.grpAlternates.SuspendLayout()
           Me.SuspendLayout()
           '
           'txtInput
           '
           Me.txtInput.Location = New System.Drawing.Point(8, 8)
           Me.txtInput.Name = "txtInput"
           Me.txtInput.Size = New System.Drawing.Size(552, 272)
           Me.txtInput.TabIndex = 0
           Me.txtInput.Text = ""
           '
           'btnBeginEndRecognition
           '
           Me.btnBeginEndRecognition.Location = New System.Drawing.Point(8, 288)
           Me.btnBeginEndRecognition.Name = "btnBeginEndRecognition"
           Me.btnBeginEndRecognition.Size = New System.Drawing.Size(552, 24)
           Me.btnBeginEndRecognition.TabIndex = 1
           Me.btnBeginEndRecognition.Text = "Begin Recognition"
           '
           'grpVRAlts
           '
           Me.grpVRAlts.Controls.Add(Me.lstVRAlternates)
           Me.grpVRAlts.Location = New System.Drawing.Point(8, 320)
           Me.grpVRAlts.Name = "grpVRAlts"
           Me.grpVRAlts.Size = New System.Drawing.Size(272, 168)
           Me.grpVRAlts.TabIndex = 2
           Me.grpVRAlts.TabStop = False
           Me.grpVRAlts.Text = "Voice Recognition Alternates"
           '
           'lstVRAlternates
           '
           Me.lstVRAlternates.Location = New System.Drawing.Point(8, 16)
           Me.lstVRAlternates.Name = "lstVRAlternates"
           Me.lstVRAlternates.Size = New System.Drawing.Size(256, 147)
           Me.lstVRAlternates.TabIndex = 0
           '
           'mnuMainMenu
           '
           Me.mnuMainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileMenu})
           '
           'mnuFileMenu
           '
           Me.mnuFileMenu.Index = 0
           Me.mnuFileMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExit})
           Me.mnuFileMenu.Text = "&File"
           '
           'mnuExit
           '
           Me.mnuExit.Index = 0
           Me.mnuExit.Text = "E&xit"
           '
           'txtDebug
           '
           Me.txtDebug.Location = New System.Drawing.Point(568, 288)
           Me.txtDebug.Multiline = True
           Me.txtDebug.Name = "txtDebug"
           Me.txtDebug.Size = New System.Drawing.Size(192, 200)
           Me.txtDebug.TabIndex = 3
           Me.txtDebug.Text = "Debug output:"
           '
           'grpOpenMind
           '
           Me.grpOpenMind.Controls.Add(Me.lstOMContext)
           Me.grpOpenMind.Location = New System.Drawing.Point(288, 320)
           Me.grpOpenMind.Name = "grpOpenMind"
           Me.grpOpenMind.Size = New System.Drawing.Size(272, 168)
           Me.grpOpenMind.TabIndex = 2
           Me.grpOpenMind.TabStop = False
           Me.grpOpenMind.Text = "OpenMind Context-Related Words"
           '
           'lstOMContext
           '
           Me.lstOMContext.Location = New System.Drawing.Point(8, 16)
           Me.lstOMContext.Name = "lstOMContext"
           Me.lstOMContext.Size = New System.Drawing.Size(256, 147)
           Me.lstOMContext.TabIndex = 0
           '
           'grpAlternates
           '
           Me.grpAlternates.Controls.Add(Me.lstAlternates)
           Me.grpAlternates.Location = New System.Drawing.Point(568, 8)
           Me.grpAlternates.Name = "grpAlternates"
           Me.grpAlternates.Size = New System.Drawing.Size(192, 272)
           Me.grpAlternates.TabIndex = 2
           Me.grpAlternates.TabStop = False
           Me.grpAlternates.Text = "Alternates"
           '
           'lstAlternates
           '
           Me.lstAlternates.Location = New System.Drawing.Point(8, 16)
           Me.lstAlternates.Name = "lstAlternates"
           Me.lstAlternates.Size = New System.Drawing.Size(176, 251)
           Me.lstAlternates.TabIndex = 0
           '
           'frmMain
           '
           Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
           Me.ClientSize = New System.Drawing.Size(768, 489)
           Me.Controls.Add(Me.txtDebug)
           Me.Controls.Add(Me.grpVRAlts)
           Me.Controls.Add(Me.btnBeginEndRecognition)
           Me.Controls.Add(Me.txtInput)
           Me.Controls.Add(Me.grpOpenMind)
           Me.Controls.Add(Me.grpAlternates)
           Me.Menu = Me.mnuMainMenu
           Me.Name = "frmMain"
           Me.Text = "Common Sense Voice Recognition Correction"
           Me.grpVRAlts.ResumeLayout(False)
           Me.grpOpenMind.ResumeLayout(False)
           Me.grpAlternates.ResumeLayout(False)
           Me.ResumeLayout(False)

       End Sub

#End Region

#Region " Member vars, consts, and properties "
	''' <summary>
	''' Declared WithEvents so that speechRecognized can handle its Recognition event; it is created
	''' only once, in speechInitializeEngine.
	''' </summary>
	Private WithEvents speechRecognitionContext As SpSharedRecoContext
	Private speechGrammar As ISpeechRecoGrammar
	''' <summary>
	''' Changed only through SetListening, so the button caption always matches the last dictation
	''' state requested.
	''' </summary>
	Private currentlyListening As Boolean
	''' <summary>
	''' Stays False until the Load handler has finished, and while False the alternates are
	''' collected but not listed.
	''' </summary>
	Private verboseMode As Boolean
	''' <summary>
	''' Maps a word to its whole comma-joined context string as read, not split.
	''' </summary>
	Private vocabulary As Hashtable = New Hashtable
	Private currentContextList As New ArrayList
	''' <summary>
	''' Holds every alternate text from the most recent recognition and is cleared at the start of
	''' each one.
	''' </summary>
	Private currentVoiceAlternates As New ArrayList

	Private Sub SetListening(ByVal areWeListening As Boolean)
		currentlyListening = areWeListening
		If currentlyListening Then
			btnBeginEndRecognition.Text = "End Listening"
		Else
			btnBeginEndRecognition.Text = "Begin Listening"
		End If
	End Sub
#End Region

#Region "Program Start"
	Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'start the voice recognition engine
		speechInitializeEngine()
		' The engine is started first because the DictationSetState call below needs speechGrammar
		' to be set.
		InitializeOMCSNet()
		'show
		Me.SetListening(True)
		speechGrammar.DictationSetState(SpeechRuleState.SGDSActive) 'start recognizing input
		verboseMode = True
	End Sub

	Private Sub speechInitializeEngine()
		' This guard keeps the existing context and grammar if the method is called again.
		If speechRecognitionContext Is Nothing Then
			'initialize the speech engine
			speechRecognitionContext = New SpSharedRecoContext
			speechGrammar = speechRecognitionContext.CreateGrammar(0)
			speechGrammar.DictationLoad("", SpeechLoadOption.SLOStatic)
		End If
	End Sub

	''' <summary>
	''' Fills the vocabulary from omcsnet.txt beside the program: a line a word, in lower case, then
	''' a tab and its context words joined by commas.
	''' </summary>
	Private Sub InitializeOMCSNet()
		Using parser As New TextFieldParser(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "omcsnet.txt"))
			parser.SetDelimiters(vbTab)
			Do Until parser.EndOfData
				Dim fields() As String = parser.ReadFields()
				' Assigning through Item instead of Add means a repeated word replaces the earlier
				' line rather than throwing.
				vocabulary.Item(fields(0)) = fields(1)
			Loop
		End Using
	End Sub

#End Region

#Region "Begin/End Recognition"

	Private Sub btnBeginEndRecognition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBeginEndRecognition.Click
		' The flag is toggled first, and the grammar then follows its new value.
		Me.SetListening(Not currentlyListening)
		If currentlyListening Then
			speechGrammar.DictationSetState(SpeechRuleState.SGDSActive) 'start recognizing voice input
		Else
			speechGrammar.DictationSetState(SpeechRuleState.SGDSInactive) 'stop recognizing voice input
		End If
	End Sub

	''' <summary>
	''' GetText(0, -1, True) takes every element of the phrase with replacements applied, and
	''' Alternates(10, 0, -1) asks for up to ten alternates covering the whole phrase.
	''' </summary>
	Private Sub speechRecognized(ByVal StreamNumber As Integer, ByVal StreamPosition As Object, ByVal RecognitionType As SpeechLib.SpeechRecognitionType, ByVal Result As SpeechLib.ISpeechRecoResult) Handles speechRecognitionContext.Recognition
		'this function handles the Recognition event of the speech recognition context .. which is executed when speech is advanced enough to be recognized
		'update the display and find our alternates
		UpdateDisplay(Result.PhraseInfo.GetText(0, -1, True), Result.Alternates(10, 0, -1))
	End Sub

	Private Sub UpdateDisplay(ByVal strUserInput As String, ByVal speechAlternates As SpeechLib.ISpeechPhraseAlternates)

		Dim previousTextLength As Integer = Len(txtInput.Text)

		txtInput.Text += strUserInput + " "
		' Moves the caret forward by the recognized text plus its trailing space, counted from
		' the end of the text before the append. For example, 5 characters of text and "hello"
		' give 5 + 5 + 1 = 11.
		txtInput.SelectionStart = previousTextLength + Len(strUserInput) + 1

		Dim count As Integer
		Dim currStr As String
		currentVoiceAlternates.Clear()
		If verboseMode Then lstVRAlternates.Items.Clear()
		' When no alternates come back, Count is 0, the loop is skipped and both lists stay empty.
		For count = 0 To speechAlternates.Count - 1
			currStr = speechAlternates.Item(count).PhraseInfo.GetText(0, -1, True)
			currentVoiceAlternates.Add(currStr)
			' Only the first ten alternates are shown, although all of them are kept in
			' currentVoiceAlternates.
			If (verboseMode And (count < 10)) Then lstVRAlternates.Items.Add(currStr)
		Next

           MsgBox("wowza")

		' Runs after the alternates are refreshed, so currentVoiceAlternates already holds this
		' phrase's alternates.
		UpdateOMCSNetContext(strUserInput)

	End Sub
#End Region

#Region "Exit Application"
	Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
		' Dictation is turned off before the application exits.
		speechGrammar.DictationSetState(SpeechRuleState.SGDSInactive) 'stop listening before leaving
		Application.Exit()
	End Sub

#End Region

End Class
