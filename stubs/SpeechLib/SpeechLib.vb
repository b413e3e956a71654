' Stand-in for SAPI's speech recognizer and microphone (the SpeechLib COM interop), which these
' machines lack. It hears the program's standard input, one utterance a line: the recognized
' phrase, then its alternates, each after a "|" (for example "dog|dug|dock").

Public Enum SpeechLoadOption
    SLOStatic = 0
End Enum

Public Enum SpeechRuleState
    SGDSInactive = 0
    SGDSActive = 1
End Enum

Public Enum SpeechRecognitionType
    SRTStandard = 0
End Enum

Public Class SpSharedRecoContext
    Public Event Recognition(ByVal StreamNumber As Integer, ByVal StreamPosition As Object, ByVal RecognitionType As SpeechRecognitionType, ByVal Result As ISpeechRecoResult)

    Private ReadOnly grammars As New List(Of ISpeechRecoGrammar)
    ' Recognition is raised on the thread that made the context, the form's UI thread.
    Private ReadOnly creatorContext As SynchronizationContext = SynchronizationContext.Current

    Public Sub New()
        Dim input As TextReader = Console.In
        Dim listener As New Thread(Sub() Listen(input))
        listener.IsBackground = True
        listener.Start()
    End Sub

    Public Function CreateGrammar(ByVal GrammarId As Object) As ISpeechRecoGrammar
        Dim grammar As New ISpeechRecoGrammar
        grammars.Add(grammar)
        Return grammar
    End Function

    Private Sub Listen(ByVal input As TextReader)
        Dim line As String = input.ReadLine()
        Do Until line Is Nothing
            Dim heard As String = line
            creatorContext.Post(Sub(state) Hear(heard), Nothing)
            line = input.ReadLine()
        Loop
    End Sub

    ' Speech that comes while no grammar takes dictation is dropped.
    Private Sub Hear(ByVal line As String)
        If grammars.Exists(Function(grammar) grammar.Dictating) Then
            RaiseEvent Recognition(1, 0, SpeechRecognitionType.SRTStandard, New ISpeechRecoResult(line.Split("|"c)))
        End If
    End Sub
End Class

Public Class ISpeechRecoGrammar
    Private dictationLoaded As Boolean
    Private dictationState As SpeechRuleState

    Friend ReadOnly Property Dictating As Boolean
        Get
            Return dictationLoaded AndAlso dictationState = SpeechRuleState.SGDSActive
        End Get
    End Property

    Public Sub DictationLoad(ByVal TopicName As String, ByVal LoadOption As SpeechLoadOption)
        dictationLoaded = True
    End Sub

    Public Sub DictationSetState(ByVal State As SpeechRuleState)
        dictationState = State
    End Sub
End Class

Public Class ISpeechPhraseInfo
    Private ReadOnly words() As String

    Friend Sub New(ByVal text As String)
        words = text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    End Sub

    ' Elements are the phrase's words; -1 takes them all from StartElement on.
    Public Function GetText(ByVal StartElement As Integer, ByVal Elements As Integer, ByVal UseReplacements As Boolean) As String
        If Elements < 0 Then Elements = words.Length - StartElement
        Return String.Join(" ", words, StartElement, Elements)
    End Function
End Class

Public Class ISpeechPhraseAlternate
    Public ReadOnly Property PhraseInfo As ISpeechPhraseInfo

    Friend Sub New(ByVal text As String)
        PhraseInfo = New ISpeechPhraseInfo(text)
    End Sub
End Class

Public Class ISpeechPhraseAlternates
    Inherits List(Of ISpeechPhraseAlternate)
End Class

Public Class ISpeechRecoResult
    Inherits ISpeechPhraseAlternate

    Private ReadOnly alternateTexts As IEnumerable(Of String)

    ''' <param name="heard">The recognized phrase, then its alternates.</param>
    Friend Sub New(ByVal heard() As String)
        MyBase.New(heard(0))
        alternateTexts = heard.Skip(1)
    End Sub

    ' The stand-in's alternates always cover the whole phrase, so StartElement and Elements
    ' change nothing.
    Public Function Alternates(ByVal RequestCount As Integer, ByVal StartElement As Integer, ByVal Elements As Integer) As ISpeechPhraseAlternates
        Dim found As New ISpeechPhraseAlternates
        found.AddRange(alternateTexts.Take(RequestCount).Select(Function(text) New ISpeechPhraseAlternate(text)))
        Return found
    End Function
End Class
