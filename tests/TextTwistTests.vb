<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Elke test speelt op het echte venster met de meegeleverde woordenlijsten, zoals een speler.
Public Class TextTwistTests
    Implements IDisposable

    Private ReadOnly form As TextTwistForm
    Private ReadOnly lijsten As HashSet(Of String)
    Private ReadOnly meldingen As New List(Of String)
    ''' <summary>
    ''' Started only in tests that expect a message box. The 50 ms ticks are handled while that
    ''' box's message loop runs, so the box is closed and the test can carry on.
    ''' </summary>
    Private WithEvents sluiter As New Timer With {.Interval = 50}

    Public Sub New()
        ' The word lists and the form's own files are opened by relative name, so the working
        ' directory is set to the test output folder.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' Both lists are merged into one set, which drops duplicate words, and uppercased so they
        ' compare with the tile letters.
        lijsten = New HashSet(Of String)(From bestand In {"woorden_EN.txt", "wordsEn.txt"}
                                         From woord In IO.File.ReadAllLines(bestand)
                                         Select woord.ToUpper())
        form = New TextTwistForm()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The game clock is reached by reflection and stopped with the helper timer, so neither
        ' ticks against a disposed form.
        Klok().Stop()
        sluiter.Stop()
        form.Dispose()
    End Sub

    ' Tegels: de bovenste rij staat op hoogte 40, de onderste op 160, elk van links naar rechts.
    Private Function Rij(hoogte As Integer) As Label()
        ' Controls are picked out by their fixed Top position and ordered by Left. The rows at 340
        ' and 400 each hold one label, for the score and the time.
        Return form.Controls.OfType(Of Label)().Where(Function(l) l.Top = hoogte).OrderBy(Function(l) l.Left).ToArray()
    End Function

    Private Function Boven() As Label()
        Return Rij(40)
    End Function

    Private Function Onder() As Label()
        Return Rij(160)
    End Function

    ' Een lege tegel wordt "_".
    Private Shared Function Tekst(tegels As Label()) As String
        ' Keeps the string six characters long, so index i still matches tile i. With "ABCDEF" and
        ' tile 2 moved up, the bottom row reads "AB_DEF".
        Return String.Concat(tegels.Select(Function(l) If(l.Text = "", "_", l.Text)))
    End Function

    Private Function Knop(opschrift As String) As Button
        ' Single throws when no button or more than one button has that caption.
        Return form.Controls.OfType(Of Button)().Single(Function(b) b.Text = opschrift)
    End Function

    Private Function Score() As String
        Return Rij(340).Single().Text
    End Function

    Private Function Tijd() As String
        Return Rij(400).Single().Text
    End Function

    Private Function Gevonden() As String
        Return form.Controls.OfType(Of TextBox)().Single().Text
    End Function

    Private Shared Sub Klik(tegel As Label)
        ' OnClick is protected, and a Label has no PerformClick, so it is invoked by reflection to
        ' raise Click as a mouse click would.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tegel, {EventArgs.Empty})
    End Sub

    ' Klikt de letters van het woord omhoog en geeft het in met Enter.
    Private Sub Geef(woord As String)
        For Each letter In woord
            ' Takes the leftmost bottom tile with that letter. That tile is then empty, so a
            ' repeated letter takes its next copy.
            Klik(Onder().First(Function(l) l.Text = letter))
        Next
        Knop("Enter").PerformClick()
    End Sub

    Private Function Klok() As Timer
        Return CType(GetType(TextTwistForm).GetField("tmr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Timer)
    End Function

    Private Sub Tik(aantal As Integer)
        For i = 1 To aantal
            ' Calls OnTick directly, so the test needn't wait. The assertions below show that each
            ' call counts down one second: 45 calls from 02:00 give 01:15.
            GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Klok(), {EventArgs.Empty})
        Next
    End Sub

    ' Sluit een meldingsvenster met zijn knop, zoals een speler, en onthoudt de tekst.
    Private Sub sluiter_Tick(sender As Object, e As EventArgs) Handles sluiter.Tick
        ' Snapshot with ToArray, because clicking the button closes the box and changes OpenForms.
        For Each melding In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToArray()
            ' The message text is read from a private field of the box before it closes.
            meldingen.Add(CStr(melding.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(melding)))
            melding.Controls.OfType(Of Button)().First().PerformClick()
        Next
    End Sub

    ' Woorden uit de lijsten die met de letters van de onderste rij te maken zijn, alfabetisch.
    Private Function Woorden(lengte As Integer) As List(Of String)
        ' Only letters still in the bottom row count, and "_" matches no word. Alphabetical order
        ' lets tests rely on index 0 sorting before index 1.
        Return lijsten.Where(Function(w) w.Length = lengte AndAlso Past(w, Tekst(Onder()))).OrderBy(Function(w) w).ToList()
    End Function

    ''' <summary>
    ''' Each letter of the word uses up one copy in the letters. "EEL" against "ELSTAR" fails at the
    ''' second E, because the first E was removed.
    ''' </summary>
    Private Shared Function Past(woord As String, letters As String) As Boolean
        For Each letter In woord
            If Not letters.Contains(letter) Then Return False
            letters = letters.Remove(letters.IndexOf(letter), 1)
        Next
        Return True
    End Function

    <Fact>
    Public Sub StartToontLettersVanZesletterwoordEnKlokOpTweeMinuten()
        Assert.Matches("^[A-Z]{6}$", Tekst(Onder()))
        Assert.NotEmpty(Woorden(6))
        Assert.Equal("______", Tekst(Boven()))
        Assert.Equal("02:00", Tijd())
        Assert.True(Klok().Enabled)
        Dim model = CType(GetType(TextTwistForm).GetField("model", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), TextTwistModel)
        ' And, not AndAlso, so both words are looked up even when the first is missing.
        Assert.True(model.bestaatWoord("PLANET") And model.bestaatWoord("SILVER"))
    End Sub

    <Fact>
    Public Sub OnleesbareWoordenlijstWordtGeweigerd()
        Assert.ThrowsAny(Of Exception)(Sub() Call New TextTwistModel().verwerkBestand("ontbreekt.txt"))
    End Sub

    <Fact>
    Public Sub LetterKiezenVultEersteLegeTegelBoven()
        Knop("Clear").PerformClick()
        ' A fresh board has nothing above, so Clear leaves both buttons disabled.
        Assert.False(Knop("Enter").Enabled Or Knop("Clear").Enabled)
        Dim letters = Tekst(Onder())
        Klik(Onder()(2))
        Klik(Onder()(4))
        Assert.Equal(letters(2) & letters(4) & "____", Tekst(Boven()))
        Assert.Equal(letters.Substring(0, 2) & "_" & letters(3) & "_" & letters(5), Tekst(Onder()))
        Assert.True(Knop("Enter").Enabled And Knop("Clear").Enabled)
    End Sub

    <Fact>
    Public Sub AlleenLaatsteTegelBovenGaatTerugNaarEersteLegeTegelOnder()
        Dim letters = Tekst(Onder())
        Klik(Onder()(1))
        Klik(Onder()(3))
        ' Only the last filled top tile goes back, so this click on tile 0 changes nothing while
        ' two tiles are filled.
        Klik(Boven()(0))
        Assert.Equal(letters(1) & letters(3) & "____", Tekst(Boven()))
        Klik(Boven()(1))
        Assert.True(Knop("Enter").Enabled)
        Klik(Boven()(0))
        ' letters(3) went back to gap 1, the first empty bottom tile, and then letters(1) to the
        ' next gap, 3.
        Assert.Equal(letters(0) & letters(3) & letters(2) & letters(1) & letters.Substring(4), Tekst(Onder()))
        Assert.Equal("______", Tekst(Boven()))
        Assert.False(Knop("Enter").Enabled Or Knop("Clear").Enabled)
    End Sub

    <Fact>
    Public Sub TwistSchudtLettersEnGaten()
        ' One tile is moved up first, so the shuffle must also move the gap. Sorted characters,
        ' "_" included, must stay the same.
        Klik(Onder()(0))
        Dim voor = Tekst(Onder())
        Dim veranderd = False
        For i = 1 To 20
            Knop("Twist").PerformClick()
            Assert.Equal(voor.OrderBy(Function(c) c), Tekst(Onder()).OrderBy(Function(c) c))
            veranderd = veranderd Or Tekst(Onder()) <> voor
        Next
        Assert.True(veranderd)
    End Sub

    <Fact>
    Public Sub WoordIngevenScoortEnKomtGesorteerdInDeLijst()
        Dim drie = Woorden(3)
        Geef(drie(1))
        ' Entered in reverse order, yet listed alphabetically. 180 points means 90 for each
        ' three-letter word.
        Geef(drie(0))
        Assert.Equal(drie(0) & vbCrLf & drie(1) & vbCrLf, Gevonden())
        Assert.Equal("Score: 180", Score())
        Assert.Equal("______", Tekst(Boven()))
        Assert.True(Knop("Last word").Enabled)
    End Sub

    <Fact>
    Public Sub DubbelOfOnbekendOfTeKortWoordScoortNiets()
        Dim woord = Woorden(3)(0)
        Geef(woord)
        Geef(woord)
        Dim letters = Tekst(Onder())
        ' Builds every three-letter string from the bottom letters, keeps those that can be laid,
        ' and takes the first one not in the lists.
        Dim onbekend = (From a In letters From b In letters From c In letters Select a & b & c).First(Function(w) Past(w, letters) AndAlso Not lijsten.Contains(w))
        Geef(onbekend)
        Geef(letters.Substring(0, 2))
        Assert.Equal(woord & vbCrLf, Gevonden())
        Assert.Equal("Score: 90", Score())
        Knop("Last word").PerformClick()
        ' Last word brings back the unknown word, not the later two-letter entry.
        Assert.Equal(onbekend & "___", Tekst(Boven()))
    End Sub

    <Fact>
    Public Sub ClearLegtLettersVanRechtsInDeRechtseLegeTegels()
        Dim letters = Tekst(Onder())
        Klik(Onder()(2))
        Klik(Onder()(0))
        Klik(Onder()(4))
        Knop("Clear").PerformClick()
        ' Clear fills from the right: letters(4) goes to gap 4, letters(0) to gap 2 and letters(2)
        ' to gap 0.
        Assert.Equal(letters(2) & letters(1) & letters(0) & letters(3) & letters(4) & letters(5), Tekst(Onder()))
        Assert.Equal("______", Tekst(Boven()))
        Assert.False(Knop("Enter").Enabled Or Knop("Clear").Enabled)
    End Sub

    <Fact>
    Public Sub LastWordZetLaatsteWoordTerugBoven()
        Dim woord = Woorden(4)(0)
        Geef(woord)
        Knop("Twist").PerformClick()
        Knop("Last word").PerformClick()
        Assert.Equal(woord & "__", Tekst(Boven()))
    End Sub

    <Fact>
    Public Sub NaNulSecondenMetZesletterwoordBegintNieuweRonde()
        Geef(Woorden(6)(0))
        Assert.Equal("Score: 360", Score())
        ' A letter is left on top so the test can check that the new round clears it.
        Klik(Onder()(0))
        sluiter.Start()
        ' 120 ticks reach 00:00, and the next one ends the round.
        Tik(121)
        Assert.Equal({"Proficiat! U hebt het zesletterwoord geraden"}, meldingen)
        Assert.NotEmpty(Woorden(6))
        Assert.Equal("", Gevonden())
        Assert.Equal("02:00", Tijd())
        Assert.Equal("Score: 360", Score())
        Assert.True(Klok().Enabled)
        Assert.False(Knop("Enter").Enabled Or Knop("Clear").Enabled)
    End Sub

    <Fact>
    Public Sub KlokTeltAfEnSluitHetVensterNaNulSeconden()
        Geef(Woorden(3)(0))
        sluiter.Start()
        Tik(45)
        Assert.Equal("01:15", Tijd())
        Tik(70)
        Assert.Equal("00:05", Tijd())
        Tik(5)
        Assert.Equal("00:00", Tijd())
        Assert.Empty(meldingen)
        ' 00:00 alone shows no message. The next tick ends the game and closes the window, since
        ' no six-letter word was found.
        Tik(1)
        Assert.Equal({"U hebt in het totaal 90 punten gescoord!"}, meldingen)
        Assert.True(form.IsDisposed)
    End Sub

End Class
