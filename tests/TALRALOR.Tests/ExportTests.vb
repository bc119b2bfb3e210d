Imports Mono.Data.Sqlite
Imports Xunit

' The modules share Rcs, Rcs1, file number 1 and their arrays.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ExportTests

    ''' <summary>
    ''' Makes the example database of stubs/ with the changes given, opens it as the window does
    ''' and fills the window's boxes. Runs under a culture whose decimal separator is a point.
    ''' </summary>
    Private Sub Projekt(ByVal ParamArray sAenderungen() As String)
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Dim sDatei = Path.GetTempFileName()
        Using Verbindung As New SqliteConnection("Data Source=" & sDatei)
            Verbindung.Open()
            For Each sSql In {File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projekt.sql"))}.Concat(sAenderungen)
                Using Befehl As New SqliteCommand(sSql, Verbindung)
                    Befehl.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim Fenster = Global.TALRALOR.My.Forms.frmREB
        Fenster.DatenbankOeffnen(sDatei)
        Fenster.txtKWXWert.Text = "-3"
        Fenster.txtKWYWert.Text = "150"
        Fenster.txtKWZWert.Text = "0"
        Fenster.txtKWFWert.Text = "12"
        Fenster.txtKOAYWert.Text = ""
        Fenster.txtKWRWWert.Text = "1"
        Fenster.txtDWert.Text = "25"
        PfadVB21003 = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        PfadVB21033 = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    End Sub

    ''' <summary>
    ''' Runs an export that must end in a message, no file and bNoData; closes the messages and
    ''' returns their titles.
    ''' </summary>
    Private Function OhneDatei(ByVal Export As Action, ByVal sPfad As String) As List(Of String)
        Dim Titel As New List(Of String)
        Dim Uhr As New Timer With {.Interval = 100}
        AddHandler Uhr.Tick, Sub()
                                 For Each Meldung In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is frmREB).ToList()
                                     Titel.Add(Meldung.Text)
                                     Meldung.Close()
                                 Next
                             End Sub
        Uhr.Start()
        Try
            Export()
        Finally
            Uhr.Stop()
        End Try
        Assert.True(bNoData)
        Assert.False(File.Exists(sPfad))
        Return Titel
    End Function

    ' Control values: a negative one zero-padded after the minus, F as typed, KOAY empty. Position
    ' 02.001 has P1A "0" and 01.002 KzLO "0", so neither is in the other file. The outline of
    ' 21.003 is closed back to its first point and takes two 54 records; 01.001 has a zero
    ' quantity at station 2, which gets one 54 record without points. The heights 10.2 and 10.4 at
    ' station 40 are ones that a Single cannot keep.
    <Fact>
    Sub VB21003_schreibt_die_Datei()
        Projekt()
        SpeichernVorspann()
        Assert.False(bNoData)
        Assert.Equal({
            "00        21.003    Bereich 1 2026-17 Ausbau Gemeindestraße",
            "51           -0003      0150   0000    0012   00001",
            "50            0000       25500   -450000      0000",
            "50           25500       40000   1000000    125500",
            "53      1     0000  01.001 Oberboden abtragen und seitlich l",
            "54      1     000001   -3250   1500   -0500   2000    0500   2000    3250   1500",
            "54      1     000002    3250   0750   -3250   0750   -3250   1500",
            "54      1    2050001",
            "54      1    4000001   -4000   2500   -1000  10200    1000  10400    4000   2500",
            "54      1    4000002    4000   1750   -4000   1750   -4000   2500",
            "53      2     0000  02.001 Frostschutzschicht herstellen",
            "54      2     000001   -3250   1500   -0500   2000    0500   2000    3250   1500",
            "54      2     000002    3250   0750   -3250   0750   -3250   1500",
            "54      2    2050001   -3250   1500   -0500   2000    0500   2000    3250   1500",
            "54      2    2050002    3250   0750   -3250   0750   -3250   1500",
            "54      2    4000001   -4000   2500   -1000  10200    1000  10400    4000   2500",
            "54      2    4000002    4000   1750   -4000   1750   -4000   2500",
            "99"}, File.ReadAllLines(PfadVB21003))
    End Sub

    ' 01.002 has a factor other than 1 and so its own 51 record. References: OL0 to OR0, then the
    ' separator point and UL0 to UR0; OL9 to OR9; point names O2 to O3; O4 to O4, a single point
    ' written with a second Z one metre lower.
    <Fact>
    Sub VB21033_schreibt_die_Datei()
        Projekt()
        SpeichernDA54OF()
        Assert.False(bNoData)
        Assert.Equal({
            "00        21.033    Bereich 1 2026-17 Ausbau Gemeindestraße",
            "51           -0003      0150   0000    0012   00001    0025",
            "51      2    -0003      0150   0000    0012   00001    0750",
            "50            0000       25500   -450000      0000",
            "50           25500       40000   1000000    125500",
            "53      1     0000  01.001 Oberboden abtragen und seitlich l",
            "54      1     000001   -3250   1500   -0500   2000    0500   2000    3250   1500",
            "54      1     000002    0000   0000   -3250   0750    3250   0750",
            "54      1    2050001",
            "54      1    4000001   -1000  10200    1000  10400",
            "53      2     2500  01.002 Boden lösen und einbauen",
            "54      2     000001   -0500   2000    0500   2000",
            "54      2    2050001   -0500   2000    0500   2000",
            "54      2    4000001    4000   2500    4000   1500",
            "99"}, File.ReadAllLines(PfadVB21033))
    End Sub

    ' Nothing is taken over from the station or position before: station 40 has no lower line
    ' and is closed from its upper line alone; 02.001 has no quantity row at station 20.5 and so
    ' keeps its outline there, where 01.001 before it had a zero quantity.
    <Fact>
    Sub VB21003_ohne_Unterlinie_oder_Menge()
        Projekt("DELETE FROM KZLinienGesamtUT WHERE HochWert = 40 AND KzLin2 = 'U';",
                "DELETE FROM MengenEinzelnUT WHERE PosNr1 = '02.001' AND LaufNr = 2;")
        SpeichernVorspann()
        Assert.Equal({
            "54      1    2050001",
            "54      1    4000001   -4000   2500   -1000  10200    1000  10400    4000   2500",
            "54      1    4000002   -4000   2500",
            "53      2     0000  02.001 Frostschutzschicht herstellen",
            "54      2     000001   -3250   1500   -0500   2000    0500   2000    3250   1500",
            "54      2     000002    3250   0750   -3250   0750   -3250   1500",
            "54      2    2050001   -3250   1500   -0500   2000    0500   2000    3250   1500",
            "54      2    2050002    3250   0750   -3250   0750   -3250   1500",
            "54      2    4000001   -4000   2500   -1000  10200    1000  10400    4000   2500",
            "54      2    4000002   -4000   2500",
            "99"}, File.ReadAllLines(PfadVB21003).Skip(7))
    End Sub

    ' Indi "L" writes the Vorgabe of 01.002 as zero; 01.002 has no quantity row at station 20.5
    ' and keeps its points there; an end point name not on the line (O9) gives 01.001 no points at
    ' station 40, not those up to the start point O2.
    <Fact>
    Sub VB21033_mit_Indi_ohne_Menge_oder_Endpunkt()
        Projekt("UPDATE Q400 SET Indi = 'L' WHERE PosNr = '01.002';",
                "DELETE FROM MengenEinzelnUT WHERE PosNr1 = '01.002' AND LaufNr = 2;",
                "UPDATE QB SET P2E = 'O9' WHERE LfdNr = 1;")
        SpeichernDA54OF()
        Assert.Equal({
            "54      1    2050001",
            "53      2     0000  01.002 Boden lösen und einbauen",
            "54      2     000001   -0500   2000    0500   2000",
            "54      2    2050001   -0500   2000    0500   2000",
            "54      2    4000001    4000   2500    4000   1500",
            "99"}, File.ReadAllLines(PfadVB21033).Skip(8))
    End Sub

    <Fact>
    Sub Leerer_tbBereich_endet_ohne_Datei()
        Projekt("DELETE FROM tbBereich;")
        Assert.EndsWith("VB-21.003-Datei", Assert.Single(OhneDatei(AddressOf SpeichernVorspann, PfadVB21003)))
        Assert.EndsWith("VB-21.033-Datei", Assert.Single(OhneDatei(AddressOf SpeichernDA54OF, PfadVB21033)))
    End Sub

    ' Each export must leave Rcs closed, or the next one fails on opening it.
    <Fact>
    Sub Keine_Stationen_enden_ohne_Datei()
        Projekt("DELETE FROM Q1;")
        Assert.EndsWith("Keine Daten", Assert.Single(OhneDatei(AddressOf SpeichernVorspann, PfadVB21003)))
        Assert.EndsWith("Keine Daten", Assert.Single(OhneDatei(AddressOf SpeichernDA54OF, PfadVB21033)))
        Assert.EndsWith("Keine Daten", Assert.Single(OhneDatei(AddressOf SpeichernVorspann, PfadVB21003)))
    End Sub

    <Fact>
    Sub Keine_Positionen_enden_ohne_Datei()
        Projekt("UPDATE Q400 SET KzLO = '', P1A = '';")
        Assert.EndsWith("Keine Daten", Assert.Single(OhneDatei(AddressOf SpeichernVorspann, PfadVB21003)))
        Assert.EndsWith("Keine Daten", Assert.Single(OhneDatei(AddressOf SpeichernDA54OF, PfadVB21033)))
    End Sub
End Class
