''' <summary>
''' Keeps words of three to six letters, uppercased, in one set per length keyed by that length.
''' verwerkBestand adds a file's fitting lines to these sets; the form then draws a random
''' six-letter word and checks each submitted word against the set for its length.
''' </summary>
Public Class TextTwistModel

    Dim randomgenerator As New Random(DateAndTime.Now.Second)
    Dim woordenlijst As New Dictionary(Of Integer, HashSet(Of String))

    Public Sub New()
        'woordenlijsten eerst aanmaken
        For i = 3 To 6
            woordenlijst(i) = New HashSet(Of String)
        Next

    End Sub

    'één woordenlijst verwerken
    Public Sub verwerkBestand(ByVal bestandsnaam As String)

        Try

            Using sr As New System.IO.StreamReader(bestandsnaam)

                Dim woord = sr.ReadLine()

                While woord IsNot Nothing

                    If woord.Length >= 3 AndAlso woord.Length <= 6 Then
                        woordenlijst(woord.Length).Add(woord.ToUpper)
                    End If

                    woord = sr.ReadLine()

                End While
            End Using


        Catch ex As Exception
            ' Any read failure is rethrown as a plain exception, which the form's constructor
            ' catches.
            Throw New Exception
        End Try

    End Sub

    'willekeurig getal tussen 0 en aantal zesletterwoorden nemen en die geven
    Public ReadOnly Property RandomZesLetterWoord() As String
        Get
            Return woordenlijst.Item(6).ElementAt(randomgenerator.Next(0, woordenlijst.Item(6).Count))
        End Get
    End Property

    'nagaan of het woord in een van de woordenlijsten voorkomt
    Public Function bestaatWoord(ByVal woord As String) As Boolean

        Return woordenlijst(woord.Length).Contains(woord)

    End Function

End Class
