' Looks up the typed text in the vocabulary, splits its comma-separated context entry, and stores
' the pieces in currentContextList, showing them in lstOMContext. Lookups run on each text change,
' but only in verbose mode.
Imports SpeechLib

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function GetContextForWord(ByVal word As String) As Collection
        Dim contexts As New Collection

        If (vocabulary.ContainsKey(word)) Then
            Dim contextList As String = vocabulary.Item(word)
            Dim contextArray() As String
            ' A stored entry such as "food,kitchen" yields two contexts, "food" and "kitchen", in
            ' that order.
            contextArray = contextList.Split(","c)
            Dim context As String
            For Each context In contextArray
                contexts.Add(context)
            Next
        End If
        Return contexts
    End Function

    ' Recupera il contesto (attivazioni) relativo all'ultima parola parsata
    Private Sub UpdateOMCSNetContext(ByVal userText As String)

        Dim contexts As Collection
        ' The whole input is lowercased before lookup, so vocabulary keys must match in lowercase.
        contexts = GetContextForWord(LCase(userText))

        Dim i As Integer
        ' Clearing first means a word with no match leaves an empty list rather than the previous
        ' word's contexts.
        currentContextList.Clear()

        If (contexts.Count > 0) Then
            ' Collection indexes start at 1, while currentContextList is read from 0 below.
            For i = 1 To contexts.Count()
                currentContextList.Add(contexts.Item(i))
            Next
        End If

        If (verboseMode) Then
            lstOMContext.Items.Clear()
            For i = 0 To currentContextList.Count - 1
                lstOMContext.Items.Add(currentContextList.Item(i))
            Next
        End If

    End Sub

    Private Sub txtInput_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInput.TextChanged
        If verboseMode Then
            UpdateOMCSNetContext(txtInput.Text)
        End If
    End Sub
End Class
