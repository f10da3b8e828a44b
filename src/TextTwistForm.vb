''' <summary>
''' Runs a timed word game over six letters. The constructor loads both word lists into a
''' TextTwistModel, builds a row of six target labels above six source labels, then shuffles a
''' random six-letter word into the source row. Clicks move single letters between the rows, and
''' Enter, Clear, Twist and Last word rebuild or reset them; because letters only move, the twelve
''' labels always hold the same six letters. Valid new words raise the score and are listed on the
''' left. When the two-minute timer ends, a round that found a six-letter word restarts with the
''' score kept; otherwise the form closes.
''' </summary>
Public Class TextTwistForm

    Dim model As TextTwistModel

    Const N = 6
    Dim bronlabeltabel(N), doellabeltabel(N) As Label
    Dim resultatenveld As TextBox
    Dim twistBttn, enterBttn, lastwordBttn, clearBttn As New Button
    Dim scorelabel As New Label
    Dim lastword As String = ""
    Dim score As Integer = 0
    Dim tijdslabel As New Label
    Dim teradenwoord As String
    Dim zesletterwoordgeraden As Boolean
    Dim generator As New Random(DateAndTime.Now.Millisecond)
    Dim tmr As Timer
    Dim resterendetijd As Integer
    Dim woordenlijst As New List(Of String)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "TextTwist"
        Me.FormBorderStyle = FormBorderStyle.FixedSingle


        'WOORDENLIJSTEN KLAARMAKEN
        Try
            model = New TextTwistModel()
            ' A read error in either file surfaces here as an exception, and the game cannot run
            ' without the lists, so it reports the error and ends the application.
            model.verwerkBestand("woorden_EN.txt")
            model.verwerkBestand("wordsEn.txt")
        Catch ex As Exception
            MessageBox.Show("Niet alle woordenlijsten kunnen worden geladen!", "Fout!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End Try


        ' Both rows share the column position 180 + i * 60, so target slot i sits directly above
        ' source slot i; for example, slot 2 is at x = 300.
        For i = 0 To N - 1

            doellabeltabel(i) = New Label
            doellabeltabel(i).BorderStyle = BorderStyle.FixedSingle
            doellabeltabel(i).Location = New Point(180 + i * 60, 40)
            doellabeltabel(i).Size = New Size(40, 40)
            doellabeltabel(i).BackColor = Color.White

            'TEXT LATEN VERTICAAL EN HORIZONTAAL CENTREREN
            doellabeltabel(i).TextAlign = ContentAlignment.MiddleCenter

            doellabeltabel(i).Font = New Font("Arial", 22, FontStyle.Bold)
            AddHandler doellabeltabel(i).Click, AddressOf doellabel_click
            Me.Controls.Add(doellabeltabel(i))

            bronlabeltabel(i) = New Label
            bronlabeltabel(i).BorderStyle = BorderStyle.FixedSingle
            bronlabeltabel(i).Location = New Point(180 + i * 60, 160)
            bronlabeltabel(i).Size = New Size(40, 40)
            bronlabeltabel(i).BackColor = Color.White

            'TEXT LATEN VERTICAAL EN HORIZONTAAL CENTREREN
            bronlabeltabel(i).TextAlign = ContentAlignment.MiddleCenter

            bronlabeltabel(i).Font = New Font("Arial", 22, FontStyle.Bold)
            AddHandler bronlabeltabel(i).Click, AddressOf bronlabel_click
            Me.Controls.Add(bronlabeltabel(i))

        Next

        resultatenveld = New TextBox()
        resultatenveld.ScrollBars = ScrollBars.Both
        resultatenveld.Multiline = True
        resultatenveld.BackColor = Color.White
        resultatenveld.Location = New Point(40, 40)
        resultatenveld.Size = New Size(100, 400)
        ' A read-only box lets the player read and scroll the found words but not edit them.
        resultatenveld.ReadOnly = True
        Me.Controls.Add(resultatenveld)

        twistBttn.Text = "Twist"
        twistBttn.AutoSize = False
        twistBttn.Location = New Point(180, 260)
        twistBttn.TextAlign = ContentAlignment.MiddleCenter
        twistBttn.Size = New Size(70, 40)
        AddHandler twistBttn.Click, AddressOf twistbttn_click


        enterBttn.Text = "Enter"
        enterBttn.AutoSize = False
        enterBttn.Location = New Point(270, 260)
        enterBttn.TextAlign = ContentAlignment.MiddleCenter
        enterBttn.Size = New Size(70, 40)
        AddHandler enterBttn.Click, AddressOf enter_click

        lastwordBttn.Text = "Last word"
        lastwordBttn.AutoSize = False
        lastwordBttn.Location = New Point(360, 260)
        lastwordBttn.TextAlign = ContentAlignment.MiddleCenter
        lastwordBttn.Size = New Size(70, 40)
        lastwordBttn.Enabled = False
        AddHandler lastwordBttn.Click, AddressOf lastword_click

        clearBttn.Text = "Clear"
        clearBttn.AutoSize = False
        clearBttn.Location = New Point(450, 260)
        clearBttn.TextAlign = ContentAlignment.MiddleCenter
        clearBttn.Size = New Size(70, 40)
        AddHandler clearBttn.Click, AddressOf clear_click


        Me.Controls.Add(twistBttn)
        Me.Controls.Add(enterBttn)
        Me.Controls.Add(lastwordBttn)
        Me.Controls.Add(clearBttn)

        scorelabel.Text = "Score: 0"
        scorelabel.Location = New Point(180, 340)
        scorelabel.BackColor = Color.White
        scorelabel.BorderStyle = BorderStyle.FixedSingle
        scorelabel.TextAlign = ContentAlignment.MiddleLeft
        scorelabel.Height = 40

        tijdslabel.Text = "Tijd:"
        tijdslabel.Location = New Point(180, 400)
        tijdslabel.BackColor = Color.White
        tijdslabel.BorderStyle = BorderStyle.FixedSingle
        tijdslabel.TextAlign = ContentAlignment.MiddleLeft
        tijdslabel.Height = 40

        Me.Controls.Add(tijdslabel)
        Me.Controls.Add(scorelabel)


        Me.ClientSize = New Size(560, 480)
        Me.MaximumSize = Me.Size
        Me.MaximizeBox = False

        'kiest een willekeurige zesletterigewoord
        teradenwoord = model.RandomZesLetterWoord()

        shufflewoord(teradenwoord)

        tmr = New Timer
        tmr.Interval = 1000
        ' The count drops by one on each 1000 ms tick, so 120 gives two minutes.
        resterendetijd = 120
        tijdslabel.Text = "02:00"

        AddHandler tmr.Tick, AddressOf tmr_tick

        zesletterwoordgeraden = False
        tmr.Start()
    End Sub

    ' Schrijf in willekeurige volgorde in de bronlabeltabel
    Private Sub shufflewoord(ByVal woord As String)

        Dim tekst As String = woord
        Dim h As Integer

        For i = 0 To N - 1

            ' Each pass draws a random remaining character and removes it, so the six labels
            ' receive a permutation of the word's first six characters; the word must have at
            ' least N characters. A space stands for an empty slot and becomes a blank label.
            h = generator.Next(0, tekst.Length)
            If tekst(h) = " " Then
                bronlabeltabel(i).Text = ""
            Else
                bronlabeltabel(i).Text = tekst(h)
            End If

            tekst = tekst.Remove(h, 1)

        Next


    End Sub

    'Eventhandler bij knop "Twist"
    Private Sub twistbttn_click(ByVal sender As Object, ByVal e As EventArgs)

        Dim tekst As String = ""
        For i = 0 To N - 1
            tekst += bronlabeltabel(i).Text
            ' Each empty source label adds a space, which keeps the string at six characters so
            ' the blanks are reshuffled along with the letters.
            If bronlabeltabel(i).Text = "" Then
                tekst += " "
            End If
        Next

        shufflewoord(tekst)

    End Sub

    'EventHandler bij elke Tick van Timer
    Private Sub tmr_tick(ByVal sender As Object, ByVal e As EventArgs)

        resterendetijd -= 1


        ' The label is checked before it is updated, so from 120 seconds tick 120 shows "00:00"
        ' and the game ends on tick 121.
        If tijdslabel.Text = "00:00" Then

            tmr.Stop()


            ' A found six-letter word starts a new round with the score kept; otherwise the final
            ' total is shown and the form is disposed.
            If zesletterwoordgeraden Then

                MessageBox.Show("Proficiat! U hebt het zesletterwoord geraden", "Proficiat", MessageBoxButtons.OK, MessageBoxIcon.Information)

                resetGame()

            Else

                MessageBox.Show("U hebt in het totaal " & score & " punten gescoord!", "Einde", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Me.Dispose()

            End If

        Else
            zetomnaartijd()
        End If

    End Sub

    Private Sub zetomnaartijd()
        Dim sec As Integer
        Dim min As Integer
        ' Splits the remaining seconds into minutes and seconds; for example, 65 gives 1 and 5,
        ' shown as "01:05". The fixed leading zero fits the two-minute maximum.
        sec = resterendetijd Mod 60
        min = resterendetijd \ 60

        If sec >= 10 Then
            tijdslabel.Text = "0" + min.ToString() + ":" & sec
        Else
            tijdslabel.Text = "0" + min.ToString() + ":0" & sec
        End If
    End Sub

    'Eventhandler bij klik op doellabel
    Private Sub doellabel_click(ByVal sender As Object, ByVal e As EventArgs)

        Dim dlabel As Label = CType(sender, Label)
        Dim index As Integer = 0
        Dim last_entry As Integer

        ' The scan stops at 5 without comparing the last label, because a sender that is none of
        ' the first five must be the sixth.
        While index < 5 AndAlso dlabel IsNot doellabeltabel(index)
            index += 1
        End While

        ' last_entry ends as the highest filled slot, and only that letter may be taken back, so a
        ' word is undone from its end.
        For i = 0 To N - 1

            If doellabeltabel(i).Text <> "" Then
                last_entry = i
            End If

        Next

        ' Klik op laatst ingevulde stuk -> terug naar bronlabel
        If doellabeltabel(index).Text <> "" AndAlso index = last_entry Then
            Dim k As Integer = 0
            ' The letter goes to the first empty source slot; one exists because a filled target
            ' slot means a source slot is free.
            While k < 5 AndAlso bronlabeltabel(k).Text <> ""
                k += 1
            End While

            bronlabeltabel(k).Text = doellabeltabel(index).Text
            doellabeltabel(index).Text = ""
        End If

        Dim counter As Integer = 0
        For i = 0 To N - 1
            If doellabeltabel(i).Text <> "" Then
                counter += 1
            End If
        Next

        ' With no letters left in the target row there is nothing to submit or clear.
        If counter = 0 Then
            clearBttn.Enabled = False
            enterBttn.Enabled = False
        End If

    End Sub

    'Eventhandler bij klik op bronlabel
    Private Sub bronlabel_click(ByVal sender As Object, ByVal e As EventArgs)

        Dim blabel As Label = CType(sender, Label)
        Dim index As Integer = 0

        ' Same shortcut as for the target row: a sender that is none of the first five labels is
        ' the sixth.
        While index < 5 AndAlso blabel IsNot bronlabeltabel(index)
            index += 1
        End While

        If bronlabeltabel(index).Text <> "" Then
            Dim k As Integer = 0
            ' The letter is appended to the first free target slot, so successive clicks spell the
            ' word from left to right.
            While k < 5 AndAlso doellabeltabel(k).Text <> ""
                k += 1
            End While

            doellabeltabel(k).Text = bronlabeltabel(index).Text
            bronlabeltabel(index).Text = ""

            clearBttn.Enabled = True
            enterBttn.Enabled = True
        End If


    End Sub

    'Eventhandler bij klik op enterknop
    Private Sub enter_click(ByVal sender As Object, ByVal e As EventArgs)

        Dim output As String = ""
        For i = 0 To N - 1
            output += doellabeltabel(i).Text
        Next


        ' The length check comes first, so the model is only asked about lengths 3 to 6, which are
        ' the lengths it holds sets for; a word already found scores nothing.
        If output.Length >= 3 AndAlso model.bestaatWoord(output) AndAlso Not woordenlijst.Contains(output) Then

            woordenlijst.Add(output)

            ' The score grows with the square of the length; for example, 4 letters add 4 * 4 * 10
            ' = 160 and 6 letters add 360.
            score += output.Length * output.Length * 10

            scorelabel.Text = "Score: " & score

            schrijfWoordenlijst()

            If output.Length = 6 Then
                zesletterwoordgeraden = True
            End If

        End If


        ' Any attempt of three or more letters, valid or not, becomes the word that Last word
        ' restores.
        If output.Length >= 3 Then
            lastwordBttn.Enabled = True
            lastword = output
        End If


        ' Every submit returns all letters to the source row.
        clear_click(clearBttn, Nothing)

    End Sub

    'Evwntgandler bij klik clear
    Private Sub clear_click(ByVal sender As Object, ByVal e As EventArgs)

        ' Walks the target slots from the right and drops each letter into the rightmost free
        ' source slot, which keeps their order: target C, A, T with free source slots 3 to 5 puts
        ' T in 5, A in 4 and C in 3.
        For i = N - 1 To 0 Step -1
            If doellabeltabel(i).Text <> "" Then
                Dim k As Integer = N - 1
                While k >= 0 AndAlso bronlabeltabel(k).Text <> ""
                    k -= 1
                End While

                bronlabeltabel(k).Text = doellabeltabel(i).Text
                doellabeltabel(i).Text = ""
            End If

        Next
        enterBttn.Enabled = False
        clearBttn.Enabled = False

    End Sub

    'Eventhandler bij klik op lastword
    Private Sub lastword_click(ByVal sender As Object, ByVal e As EventArgs)

        clear_click(clearBttn, Nothing)

        Dim letter As String

        Dim tekst As String = lastword

        For i = 0 To tekst.Length - 1

            ' For each letter of the stored word, the first source label holding it is clicked,
            ' which appends it to the target row. Letters already moved are blank there, so a
            ' repeated letter finds its next copy.
            letter = tekst.Substring(0, 1)

            Dim index As Integer = 0

            While index <= N - 1

                If bronlabeltabel(index).Text = letter Then

                    bronlabel_click(bronlabeltabel(index), Nothing)
                    Exit While

                End If

                index += 1

            End While

            tekst = tekst.Remove(0, 1)

        Next

    End Sub

    Private Sub schrijfWoordenlijst()

        ' The list is sorted and the box rewritten in full on every new word.
        woordenlijst.Sort()
        resultatenveld.Clear()

        For Each woord As String In woordenlijst
            resultatenveld.Text = resultatenveld.Text + woord + vbNewLine
        Next

    End Sub

    Private Sub resetGame()

        'Leegmaken textboxen
        For i = 0 To N - 1
            ' The score is not reset here, so it accumulates across rounds.
            bronlabeltabel(i).Text = ""
            doellabeltabel(i).Text = ""
        Next

        'lastwoord leegmaken
        lastword = ""

        'woordenlijst leegmaken
        woordenlijst.Clear()

        resultatenveld.Clear()

        'kies een willekeurige zesletterigewoord
        teradenwoord = model.RandomZesLetterWoord()
        shufflewoord(teradenwoord)

        resterendetijd = 120
        tijdslabel.Text = "02:00"
        zesletterwoordgeraden = False

        'buttons disablen
        lastwordBttn.Enabled = False
        clearBttn.Enabled = False
        enterBttn.Enabled = False

        'timer starten
        tmr.Start()

    End Sub

End Class
