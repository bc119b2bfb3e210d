Imports ADODB

Public Class frmREB

    Private Sub btnDatenbank_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDatenbank.Click
        Dim dlgOeffnen As New OpenFileDialog
        dlgOeffnen.Title = "Projektdatenbank öffnen"
        If dlgOeffnen.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        DatenbankOeffnen(dlgOeffnen.FileName)
    End Sub

    ''' <summary>
    ''' Opens DbE on the project database sDatei, closing a database opened before.
    ''' </summary>
    Sub DatenbankOeffnen(ByVal sDatei As String)
        ADb = sDatei
        If DbE.State = ObjectStateEnum.adStateOpen Then DbE.Close()
        DbE.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ADb)
        lblDatenbank.Text = "Datenbank: " & ADb
        btnVB21003.Enabled = True
        btnVB21033.Enabled = True
    End Sub

    Private Sub btnVB21003_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVB21003.Click
        Schreiben("21.003", PfadVB21003, AddressOf SpeichernVorspann)
    End Sub

    Private Sub btnVB21033_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVB21033.Click
        Schreiben("21.033", PfadVB21033, AddressOf SpeichernDA54OF)
    End Sub

    ''' <summary>
    ''' Asks for the file of type sArt, sets its path sPfad and writes it through Speichern; tells
    ''' the user when it was written.
    ''' </summary>
    Private Sub Schreiben(ByVal sArt As String, ByRef sPfad As String, ByVal Speichern As Action)
        Dim dlgSpeichern As New SaveFileDialog
        dlgSpeichern.Title = "REB VB " & sArt & "-Datei speichern"
        If dlgSpeichern.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        sPfad = dlgSpeichern.FileName
        Speichern()
        If Not bNoData Then
            MsgBox("Die REB VB " & sArt & "-Datei wurde erstellt:" & vbCrLf & vbCrLf & sPfad,
                   MsgBoxStyle.Information, "TORVILIO-QPR-REB: VB " & sArt)
        End If
    End Sub
End Class
