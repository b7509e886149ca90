' Stand-in for System.Speech's recogniser: it hears text, not sound. EmulateRecognize (which
' Windows' engine has too) is its input, and, once listening on the default audio device, each
' line added to the file /tmp/wincontrol-microphone.txt. A phrase is heard as the grammar's
' nearest item, with the likeness of the two as its confidence; one unlike every item is rejected.
Imports System.Threading

Namespace Recognition

    Public Enum RecognizeMode
        [Single]
        Multiple
    End Enum

    Public Class Grammar
        Friend ReadOnly Items As List(Of String)

        ''' <summary>Loads a W3C speech grammar (SRGS) file: its items are the phrases.</summary>
        Public Sub New(ByVal Path As String)
            Items = XDocument.Load(Path).Descendants.Where(Function(E) E.Name.LocalName = "item").Select(Function(E) E.Value.Trim).ToList
        End Sub
    End Class

    Public Class RecognitionResult
        Public ReadOnly Property Text As String
        Public ReadOnly Property Confidence As Single

        Friend Sub New(ByVal Text As String, ByVal Confidence As Single)
            Me.Text = Text
            Me.Confidence = Confidence
        End Sub
    End Class

    Public Class SpeechRecognizedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Result As RecognitionResult

        Friend Sub New(ByVal Result As RecognitionResult)
            Me.Result = Result
        End Sub
    End Class

    Public Class SpeechRecognitionEngine
        Implements IDisposable

        Public Const Microphone As String = "/tmp/wincontrol-microphone.txt"
        Public Event SpeechRecognized As EventHandler(Of SpeechRecognizedEventArgs)
        Private ReadOnly Grammars As New List(Of Grammar)
        ' Events come on the thread that made the engine, as Windows' engine sends them.
        Private ReadOnly Context As SynchronizationContext = If(SynchronizationContext.Current, New SynchronizationContext)
        Private Listener As Timer
        Private Heard As Long

        Public Sub New(ByVal Culture As Globalization.CultureInfo)
        End Sub

        Public Sub SetInputToDefaultAudioDevice()
            Heard = If(IO.File.Exists(Microphone), New IO.FileInfo(Microphone).Length, 0)
        End Sub

        Public Sub LoadGrammar(ByVal Grammar As Grammar)
            SyncLock Grammars
                Grammars.Add(Grammar)
            End SyncLock
        End Sub

        Public Sub UnloadAllGrammars()
            SyncLock Grammars
                Grammars.Clear()
            End SyncLock
        End Sub

        Public Sub RecognizeAsync(ByVal Mode As RecognizeMode)
            Listener = New Timer(AddressOf Listen, Nothing, 200, 200)
        End Sub

        Private Sub Listen(ByVal State As Object)
            If Not IO.File.Exists(Microphone) Then Exit Sub
            Using Input As New IO.FileStream(Microphone, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                If Input.Length <= Heard Then Exit Sub
                Input.Position = Heard
                Dim Lines As String() = New IO.StreamReader(Input).ReadToEnd.Split(ControlChars.Lf)
                Heard = Input.Length
                For Each Line As String In Lines.Where(Function(L) L.Trim <> "")
                    Context.Post(Sub() EmulateRecognize(Line.Trim), Nothing)
                Next
            End Using
        End Sub

        Public Function EmulateRecognize(ByVal InputText As String) As RecognitionResult
            Dim Best As RecognitionResult = Nothing
            SyncLock Grammars
                For Each Item As String In Grammars.SelectMany(Function(G) G.Items)
                    Dim Likeness As Single = 1 - CSng(Distance(InputText.ToLower, Item.ToLower)) / Math.Max(InputText.Length, Item.Length)
                    If Best Is Nothing OrElse Likeness > Best.Confidence Then Best = New RecognitionResult(Item, Likeness)
                Next
            End SyncLock
            If Best Is Nothing OrElse Best.Confidence < 0.5 Then Return Nothing
            RaiseEvent SpeechRecognized(Me, New SpeechRecognizedEventArgs(Best))
            Return Best
        End Function

        ''' <summary>The number of letters to change, add or drop to make one text of the other.</summary>
        Private Shared Function Distance(ByVal A As String, ByVal B As String) As Integer
            Dim Row As Integer() = Enumerable.Range(0, B.Length + 1).ToArray
            For I As Integer = 1 To A.Length
                Dim Diagonal As Integer = Row(0)
                Row(0) = I
                For J As Integer = 1 To B.Length
                    Dim Above As Integer = Row(J)
                    Row(J) = Math.Min(Math.Min(Row(J) + 1, Row(J - 1) + 1), Diagonal + If(A(I - 1) = B(J - 1), 0, 1))
                    Diagonal = Above
                Next
            Next
            Return Row(B.Length)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Listener IsNot Nothing Then Listener.Dispose()
        End Sub
    End Class

End Namespace
