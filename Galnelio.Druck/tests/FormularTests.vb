Imports Galnelio.Druck

''' <summary>
''' Each form is printed through AufzeichnendeEngine. Its content is checked through the recorded
''' texts in order, because text is not visible on the page images.
''' </summary>
Public Class FormularTests
    <Fact>
    Public Sub Anmeldung2011()
        Dim punkte As New Dictionary(Of Integer, List(Of List(Of String)))
        ' The first list of each point holds its lines: the first line gets the number prefix and
        ' the later lines are printed as they are. The second list of point 1 holds the labels
        ' placed next to the site values.
        punkte.Add(1, New List(Of List(Of String)) From {New List(Of String) From {"Formular ausfuellen", "und absenden"}, New List(Of String) From {"Strasse", "Flurstueck", "PLZ Ort", "kWp"}})
        punkte.Add(2, New List(Of List(Of String)) From {New List(Of String) From {"Bestaetigung abwarten"}})
        ' The "{0}" in the first paragraph becomes a line break, as the expected text further down
        ' shows.
        Dim engine = AufzeichnendeEngine.Drucke(New PrintRangeAnmeldungBundesnetzagentur2011(True, New List(Of String) From {"Titel 1", "Titel 2"}, "Absatz eins{0}mit Umbruch", "Absatz zwei",
            punkte, "Hauptstr. 1", "", "34117", "Kassel", 9870D, "Rueckfragen", "E-Mail:", "Telefon:", "Mo-Fr", "Fax:", "Kosten", "Schriftlich:"))

        Assert.Equal(1, engine.Bilder.Count)
        ' Skip(1) drops the first recorded text. The next six are the two titles, the two
        ' paragraphs and the first point, split into its numbered line and its plain continuation.
        Assert.Equal({"Titel 1", "Titel 2", "Absatz eins" & Environment.NewLine & "mit Umbruch", "Absatz zwei", "1. Formular ausfuellen", "und absenden"}, engine.Texte.Skip(1).Take(6))
        Assert.Contains("2. Bestaetigung abwarten", engine.Texte)
        ' leeres Flurstück als X, PLZ und Ort zusammen, Anschrift der Behörde
        Assert.Equal({"Hauptstr. 1", "Flurstueck", "X", "PLZ Ort", "34117 Kassel", "kWp"}, engine.Texte.SkipWhile(Function(t) t <> "Hauptstr. 1").Take(6))
        Assert.Contains(PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_SCHRIFTLICH_Z4, engine.Texte)
    End Sub

    <Fact>
    Public Sub Anmeldung2009ZweiSeiten()
        Dim engine = AufzeichnendeEngine.Drucke(New PrintRangeAnmeldungBundesnetzagentur2009(True, "Hessen", "Hauptstr. 1", "34117", "Kassel", 9.87D, True, False, Date.Today,
            True, "Erika", "Muster", "Weg 2", "34119", "Kassel", "Deutschland", "0561 000", "erika@beispiel.example"))

        Assert.Equal(2, engine.Bilder.Count)
        ' Farbpunkte samples only every second pixel in each direction, so more than 1000 means
        ' each page carries substantial drawn form graphics.
        Assert.True(AufzeichnendeEngine.Farbpunkte(engine.Bilder(0)) > 1000)
        Assert.True(AufzeichnendeEngine.Farbpunkte(engine.Bilder(1)) > 1000)
        Assert.Contains("Kassel", engine.Texte)
        ' Decimal ToString uses the current culture, matching the text the form prints for the
        ' power value.
        Assert.Contains((9.87D).ToString(), engine.Texte)
        Assert.Contains("Muster", engine.Texte)
        ' Erstmalige Meldung: das Kästchen "erstmalige Meldung" ist angekreuzt, "nachfolgende EEG-Inbetriebnahmemeldung" nicht.
        Assert.True(AufzeichnendeEngine.Pixel(engine.Bilder(1), 28, 38).GetBrightness() < 0.9F)
        Assert.True(AufzeichnendeEngine.Pixel(engine.Bilder(1), 28, 26).GetBrightness() > 0.9F)
    End Sub

    <Fact>
    Public Sub VorgehenAnmeldung()
        ' The empty string and the three Nothing steps are skipped. The four real steps are still
        ' expected to be numbered 1 to 3 without gaps.
        Dim engine = AufzeichnendeEngine.Drucke(New PrintRangeVorgehenAnmeldungBundesnetzagentur(True, "Hauptstr. 1", "Flur 3", "34117 Kassel", "9,87 kWp",
            "Vorgehen", "Vorwort", "So geht es:", "Formular drucken", "", "Unterschreiben", Nothing, Nothing, Nothing, "Absenden"))

        Assert.Equal(1, engine.Bilder.Count)
        Assert.Equal({"Vorgehen", "Vorwort", "Hauptstr. 1", "Flur 3", "34117 Kassel", "9,87 kWp", "So geht es:", "1. Formular drucken", "2. Unterschreiben", "3. Absenden"}, engine.Texte.Skip(1))
    End Sub

    <Fact>
    Public Sub MusterAllerPinsel()
        Dim engine = AufzeichnendeEngine.Drucke(New PrintRangeBrushes())

        Assert.Equal(2, engine.Bilder.Count)
        Assert.True(AufzeichnendeEngine.Farbpunkte(engine.Bilder(0)) > 10000)
        ' Footer lines start with "Test - " and are removed, leaving only the pattern names in the
        ' order they were drawn.
        Dim muster = engine.Texte.Where(Function(t) Not t.StartsWith("Test - ")).ToList()
        Assert.Equal("SolidBrush", muster.First())
        Assert.Equal("LinearGradient ForwardDiagonal", muster.Last())
        ' Enum.GetValues also lists aliased values, whose ToString gives a name that is already
        ' present, so every check finds a drawn pattern.
        For Each hs As Drawing2D.HatchStyle In [Enum].GetValues(GetType(Drawing2D.HatchStyle))
            Assert.Contains(hs.ToString(), muster)
        Next
        ' Styles that share a value are drawn once.
        Assert.Equal(muster.Count, muster.Distinct().Count())
    End Sub
End Class
