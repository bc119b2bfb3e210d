' Writes a fixed-column text file of numbered records built from database tables and from values
' typed into frmREB. The file holds a "00" header, "51" control and factor records, "50" curve
' records, and for each position a "53" record followed by "54" point records for every station; a
' closing "99" ends it. SpeichernDA54OF drives the work: the Einlesen methods fill module-level
' arrays, and it prints them. Data travels through shared state rather than parameters. The loop
' variables P and I1 select the current position and station for the per-station readers, and the
' readers share the recordsets Rcs and Rcs1 and the counter WertFld234. Positions and stations
' must be loaded before the per-position lookups, and SuchKoordinatenOF must fill the point list
' before SuchPunktOF searches it.
Option Explicit On
Imports ADODB

Module mdvb21033
    ''' <summary>
    ''' Number of stations, set by EinlesenKZLinienOF to the Q1 row count; it bounds every
    ''' per-station loop over XE, Q4Art, P1..P4 and sFaktor.
    ''' </summary>
    Private AStat As Integer
    ''' <summary>
    ''' Number of QHKurvenband rows, which is the number of "50" records written.
    ''' </summary>
    Private AZeiKV As Integer
    ''' <summary>
    ''' Number of Q400 rows kept by EinlesenQ4OF; zero means there is nothing to write and the file
    ''' is deleted.
    ''' </summary>
    Private APos As Integer
    '===========================================
    '   VB 21.033-Variablen
    Private E1 As Double
    Private I3 As Integer
    Private I4 As Integer
    Private H As Integer
    Private K As Integer
    Private KWX As Double
    Private KWY As Double
    Private KWZ As Double
    Private KWF As Double
    Private KOAY As Double
    Private KWRW As Integer
    Private KWS As Double
    Private DW As String
    Private ProjNr As String
    Private ProjTxt As String
    Private L As Integer
    Private P As Integer
    ''' <summary>
    ''' RO counts upper points (plus one separator point when there is a lower part), RU counts
    ''' lower points, and RE = RO + RU is the number of points written per station.
    ''' </summary>
    Private RO As Integer
    Private RU As Integer
    Private RE As Integer
    Private RE1 As Integer
    Private SZeil As Integer
    Private REBArt As String
    Private S1 As String
    Private S2 As String
    Private S3 As String
    Private S4 As String
    Private ZN As String
    Private iZeile As Integer
    Private iZeileNr As Integer
    ''' <summary>
    ''' Count of points found by SuchKoordinatenOF on the currently loaded line; an "R0" code
    ''' addresses this last index.
    ''' </summary>
    Private AP As Integer
    Private AP1 As Integer
    Private AP2 As Integer
    Private AP3 As Integer
    Private AP4 As Integer
    ''' <summary>
    ''' Index returned by SuchPunktOF, 0 when the name is not on the loaded line.
    ''' </summary>
    Private GP As Integer
    Private LP1 As String
    Private LP2 As String
    Private LP3 As String
    Private LP4 As String
    Private LO As Integer
    Private LU As Integer
    Private SP1 As String
    Private SP2 As String
    Private SP3 As String
    Private SP4 As String
    Private SuchP As String
    Private SLP As String
    Private SVZ As String
    Private SN As String
    Private ZP1 As Integer
    Private ZP2 As Integer
    Private ZP3 As Integer
    Private ZP4 As Integer
    ''' <summary>
    ''' Point codes of the current position, indexed by station and filled by
    ''' EinlesenLinienBezeichnungOF; SpeichernDA54OF resizes them to the Q1 row count.
    ''' </summary>
    Private P1() As String
    Private P2() As String
    Private P3() As String
    Private P4() As String
    Private SPBz() As String
    Private ZPBz() As String
    Private FaktorZ(mdPublicDim.Npos) As Double
    Private PosLNrNeu(mdPublicDim.Npos) As String
    ''' <summary>
    ''' LfdNr of each kept Q400 row, used to find the same row in each station's Q table.
    ''' </summary>
    Private PNA(mdPublicDim.Npos) As String
    Private PosNr(mdPublicDim.Npos) As String
    Private PosTxt(mdPublicDim.Npos) As String
    ''' <summary>
    ''' Table name for each station, "Q" followed by that station's PrArtM value.
    ''' </summary>
    Private Q4Art(500) As String
    Private SX(500) As String
    ''' <summary>
    ''' Formatted Y and Z coordinates of the current station's points, each seven characters wide.
    ''' </summary>
    Private SY(100) As String
    Private SZ(100) As String
    ''' <summary>
    ''' Formatted control values 1 to 6 from the frmREB boxes, printed in every "51" record.
    ''' </summary>
    Private S7(50) As String
    Private S9(50) As String
    Private SP(50) As String
    Private StaA(mdPublicDim.Nkv) As Double
    Private StaE(mdPublicDim.Nkv) As Double
    Private Par(mdPublicDim.Nkv) As Double
    Private Rad(mdPublicDim.Nkv) As Double
    ''' <summary>
    ''' Formatted curve values, written unchanged into the "50" records.
    ''' </summary>
    Private StaAS(mdPublicDim.Nkv) As String
    Private StaES(mdPublicDim.Nkv) As String
    Private ParS(mdPublicDim.Nkv) As String
    Private RadS(mdPublicDim.Nkv) As String
    ''' <summary>
    ''' Per-position strings: SL is the two-character label, SV the formatted Vorgabe and SF the
    ''' formatted Faktor.
    ''' </summary>
    Private SL(mdPublicDim.Npos) As String
    Private SV(mdPublicDim.Npos) As String
    Private SF(mdPublicDim.Npos) As String
    Private VorgabeZ(mdPublicDim.Npos) As Double
    ''' <summary>
    ''' Station values from Q1, indexed by LfdNr; each one is compared exactly with HochWert in
    ''' SuchKoordinatenOF.
    ''' </summary>
    Private XE(500) As Double
    Private YE(100) As Double
    Private ZE(100) As Double
    Private YO(100) As Double
    Private YU(100) As Double
    Private ZO(100) As Double
    Private ZU(100) As Double
    ''' <summary>
    ''' Two-digit labels for groups of four points, stored only at indexes 1, 5, 9 … 97.
    ''' </summary>
    Private Z(100) As String
    ''' <summary>
    ''' Points of the line loaded by SuchKoordinatenOF, in table row order: PBz holds the names and
    ''' Xy and XZ the coordinates.
    ''' </summary>
    Private Xy(mdPublicDim.Npr) As Double
    Private XZ(mdPublicDim.Npr) As Double
    Private PBz(mdPublicDim.Npr) As String
    '===========================================
    Public Sub SpeichernDA54OF()
        ' The readers set bNoData when they delete the file, so it is reset first and checked
        ' after each reader that can set it.
        bNoData = False
        DA54OF = PfadVB21033
        FileOpen(1, DA54OF, OpenMode.Output)
        EinlesenProjektOF()
        ' EinlesenProjektOF has already closed and deleted the file in this case.
        If bNoData Then Exit Sub
        ' Q1 is counted here only to detect an empty table and to size the per-station arrays;
        ' EinlesenKZLinienOF reads the same table later, so AStat equals sRb.
        Rcs.Open("SELECT Station FROM Q1;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
        sRb = Rcs.RecordCount
        If sRb = 0 Then
            MsgBox("Keine Daten für die Herstellung der REB VB 21.033-Datei", MsgBoxStyle.Information, "TORVILIO-QPR-REB: Keine Daten")
            Rcs.Close()
            FileClose(1)
            Kill(DA54OF)
            bNoData = True
            Exit Sub
        End If
        Rcs.Close()
        ' Each array gets indexes 0 to sRb, enough for station indexes 1 to AStat.
        ReDim Preserve P1(sRb)
        ReDim Preserve P2(sRb)
        ReDim Preserve P3(sRb)
        ReDim Preserve P4(sRb)
        ReDim Preserve SPBz(sRb)
        ReDim Preserve ZPBz(sRb)
        ReDim Preserve sFaktor(sRb)
        ' Joining adds two spaces, so lengths that sum to at most 57 give at most 59 characters.
        ' For example, 20 + 10 + 30 = 60 exceeds 57, and the 62-character text is cut to 59.
        If Len(Ber) + Len(ProjNr) + Len(ProjTxt) > 57 Then
            Ber = myLeft(Ber & " " & ProjNr & " " & ProjTxt, 59)
        Else
            Ber = Ber & " " & ProjNr & " " & ProjTxt
        End If
        PrintLine(1, "00", TAB(11), REBArt, TAB(21), Ber)
        ' "21.033"
        EinlesenKontrollwerteOF()
        ' S2 sits alone at column 51, so it must be one character wide. A longer value moves the
        ' print position past column 52, and TAB(52) then continues on the next line.
        PrintLine(1, "51", TAB(10), S7(1), TAB(22), S7(2), TAB(29), S7(3), TAB(36), S7(4), TAB(44), S7(5), TAB(51), S2, TAB(52), S7(6))
        EinlesenQ4OF()
        If APos = 0 Then
            MsgBox("Keine Daten für die Herstellung der REB VB 21.033-Datei", MsgBoxStyle.Information, "TORVILIO-QPR-REB: Keine Daten")
            FileClose(1)
            Kill(DA54OF)
            bNoData = True
            Exit Sub
        End If
        ' Only positions whose factor differs from 1.000 and 0.000 get their own "51" record. For
        ' example, Faktor 1.25 becomes "1250" and is written, while 1.0 becomes "1000" and is
        ' skipped.
        For SZeil = 1 To APos
            If Trim(SF(SZeil)) = "1000" Or Trim(SF(SZeil)) = "0000" Then
            Else
                SF(SZeil) = myRight("          " & SF(SZeil), 8)
                SL(SZeil) = myRight("          " & SL(SZeil), 7)
                PrintLine(1, "51", TAB(3), SL(SZeil), TAB(10), S7(1), TAB(22), S7(2), TAB(29), S7(3), TAB(36), S7(4), TAB(44), S7(5), TAB(51), S2, TAB(52), SF(SZeil))
            End If
        Next SZeil
        SZeil = 0
        ' Fills the curve arrays and AZeiKV before the "50" records are printed.
        EinlesenKurvenbandOF()
        For I = 1 To AZeiKV
            PrintLine(1, "50", TAB(10), StaAS(I), TAB(22), StaES(I), TAB(31), RadS(I), TAB(41), ParS(I))
        Next I
        FileClose(1)
        ' Reopening in Append mode keeps what was written and continues at the end of the file.
        FileOpen(1, DA54OF, OpenMode.Append)
        ' Loads XE, Q4Art and AStat; the per-position loop below needs all three.
        EinlesenKZLinienOF()
        ' Labels index 1 as "01", 5 as "02", 9 as "03" and so on up to 97 as "25". The point loop
        ' steps J by 4 from 1, so group k is labelled k.
        iZeileNr = 0
        iZeile = 1
        Do
            iZeileNr = iZeileNr + 1
            Z(iZeile) = myRight("0" & iZeileNr, 2)
            iZeile = iZeile + 4
            If iZeile > 100 Then Exit Do
        Loop
        frmREB.lblPos.Visible = True : frmREB.pbPos.Visible = True
        frmREB.lblStation.Visible = True : frmREB.pbStat.Visible = True
        For P = 1 To APos
            ' PosNr, a space and PosTxt must fit in 40 characters, so a 10-character PosNr leaves
            ' 29 for the text. An empty position, with neither number nor text, ends the position
            ' loop.
            L = Len(PosNr(P)) + Len(PosTxt(P)) + 1
            If L = 1 Then Exit For
            If L > 40 Then
                PosTxt(P) = myLeft(PosTxt(P), 39 - Len(PosNr(P)))
            End If
            ' The label is right-aligned in 7 characters and the trimmed Vorgabe in 9.
            SL(P) = myRight("       " & SL(P), 7)
            SV(P) = Trim(SV(P))
            SV(P) = myRight("         " & SV(P), 9)
            PrintLine(1, "53", TAB(3), SL(P), TAB(10), SV(P), TAB(21), PosNr(P) & " " & PosTxt(P))
            ' Fills sFaktor and P1..P4 for position P across all stations. It runs its own I1
            ' loops, so it must be called before the station loop starts, not inside it.
            EinlesenLinienBezeichnungOF()
            frmREB.lblPos.Text = "Pos. " & PosNr(P) & " " & PosTxt(P) & " wird gelesen (" & P & " / " & APos & ")."
            For I1 = 1 To AStat
                ' The bar reaches 100 at the last station.
                frmREB.pbPos.Value = 100 / AStat * I1
                frmREB.lblStation.Text = "Die Werte für die Station: " & Format(XE(I1), "0+000.000;0-000.000;0±000.000") & " werden gelesen (" & I1 & " / " & AStat & ")."
                frmREB.Refresh()
                ' The station is scaled by 1000 and floored by Int, which rounds toward negative
                ' infinity. Positives are padded to at least four digits and negatives to a sign
                ' plus four digits. For example, 0.012 gives "0012" and -0.05 gives "-0050"; the
                ' result is right-aligned in 9 characters.
                E1 = XE(I1) * 1000
                E1 = Int(E1) : S1 = Str(E1) : S1 = Trim(S1)
                If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                    S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
                ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                    S1 = myRight("0000" & S1, 4)
                End If
                S1 = myRight("          " & S1, 9)
                SX(I1) = S1
                ' sFaktor comes from FormatNumber in the current culture, so zero is formatted the
                ' same way. A zero quantity writes a "54" record with only the label "01" and no
                ' points.
                If sFaktor(I1) = FormatNumber(0, 3) Then
                    PrintLine(1, "54", TAB(3), SL(P), TAB(10), SX(I1), TAB(19), "01")
                Else
                    ' Uses the module-level I1 as the current station and leaves RE, SY and SZ for
                    ' the loop below.
                    EinlesenKoordinatenOF()
                    H = 0 : K = 0
                    ' Points are written four to a record. With RE = 6, J = 1 writes points 1 to 4
                    ' labelled "01", and J = 5 caps K at 6 and writes points 5 and 6 labelled
                    ' "02". With RE = 0 no "54" record is written for the station.
                    For J = 1 To RE Step 4
                        ZN = Z(J)
                        H = J : K = J + 3
                        If K >= RE Then K = RE
                        Print(1, "54", TAB(3), SL(P), TAB(10), SX(I1), TAB(19), ZN, TAB(21))
                        For I = H To K
                            Print(1, SPC(1), SY(I), SPC(0), SZ(I))
                            ' A single point is written twice: once as read, and once with its Z
                            ' value lowered by 1000 in the scaled units, padded the same way.
                            If RE = 1 Then
                                sIndiSz = Trim(SZ(I)) - 1000
                                If Left(sIndiSz, 1) = "-" And Len(sIndiSz) < 5 And Len(sIndiSz) > 0 Then
                                    sIndiSz = myRight("0000" & myRight(sIndiSz, Len(sIndiSz) - 1), 4)
                                    sIndiSz = "-" & sIndiSz
                                ElseIf Len(sIndiSz) < 4 And Len(sIndiSz) > 0 Then
                                    sIndiSz = myRight("0000" & sIndiSz, 4)
                                End If
                                sIndiSz = myRight("          " & sIndiSz, 7)
                                Print(1, SPC(1), SY(I), SPC(0), sIndiSz)
                            End If
                            ' The record's line ends after its last point.
                            If I = K Then PrintLine(1)
                        Next I
                    Next J
                End If
                If I1 = AStat Then Exit For
            Next I1
        Next P
        frmREB.lblStation.Visible = False : frmREB.lblStation.Text = ""
        frmREB.lblPos.Visible = False : frmREB.lblPos.Text = ""
        frmREB.pbPos.Visible = False : frmREB.pbPos.Value = 0
        frmREB.pbStat.Visible = False : frmREB.pbStat.Value = 0
        ' End record; the channel is closed only after it is written.
        PrintLine(1, "99")
        FileClose(1)
    End Sub

    ''' <summary>
    ''' Sets the type code and reads the first tbBereich row into Ber, ProjNr and ProjTxt. On an
    ''' empty table it closes and deletes the output file and sets bNoData, and the caller must then
    ''' stop.
    ''' </summary>
    Public Sub EinlesenProjektOF()
        REBArt = "21.033"
        Rcs.Open("SELECT Bereich, ProjektNr, ProjektText FROM tbBereich;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount
        If Nzeil = 0 Then
            MsgBox("Die Tabelle:" & vbCrLf & vbCrLf & "tbBereich" & vbCrLf & vbCrLf & "enthält keine Daten", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.033-Datei")
            FileClose(1)
            Rcs.Close()
            Kill(DA54OF)
            bNoData = True
            Exit Sub
        End If
        Rcs.MoveFirst()
        For Each fld In Rcs.Fields
            ' WertFld234 is shared by the readers. It counts the matched field names and returns
            ' to 0 once all three are found, so the next reader starts counting from zero.
            If fld.Name = "Bereich" Then Ber = fld.Value : WertFld234 = WertFld234 + 1
            If fld.Name = "ProjektNr" Then ProjNr = fld.Value : WertFld234 = WertFld234 + 1
            If fld.Name = "ProjektText" Then ProjTxt = fld.Value : WertFld234 = WertFld234 + 1
            If WertFld234 = 3 Then
                WertFld234 = 0
                Exit For
            End If
        Next
        Rcs.Close()
    End Sub

    ''' <summary>
    ''' Reads the control values from the frmREB boxes by implicit conversion, so every box except
    ''' KOAY must hold a number; only an empty KOAY box falls back to 0.
    ''' </summary>
    Public Sub EinlesenKontrollwerteOF()
        Da = frmREB.txtDatenArt.Text
        KWX = frmREB.txtKWXWert.Text : KWY = frmREB.txtKWYWert.Text : KWZ = frmREB.txtKWZWert.Text : KWF = frmREB.txtKWFWert.Text
        If frmREB.txtKOAYWert.Text = "" Then
            KOAY = 0
        Else
            KOAY = frmREB.txtKOAYWert.Text
        End If
        KWRW = frmREB.txtKWRWWert.Text
        DW = frmREB.txtDWert.Text

        ' Unlike the other values, these are not scaled by 1000, so fractions keep their point.
        ' For example, 2.5 becomes "2.5" and is padded to "02.5", and -5 becomes "-0005".
        S7(1) = Str(KWX) : S7(1) = Trim(S7(1))
        If myLeft(S7(1), 1) = "-" And Len(S7(1)) < 5 And Len(S7(1)) > 0 Then
            S7(1) = myRight("0000" & myRight(S7(1), Len(S7(1)) - 1), 4)
            S7(1) = "-" & S7(1)
        ElseIf Len(S7(1)) < 4 And Len(S7(1)) > 0 Then
            S7(1) = myRight("0000" & S7(1), 4)
        End If
        ' Field widths are 9, 7, 7, 8, 7 and 8 for S7(1) to S7(6), matching the TAB columns in the
        ' "51" records.
        S7(1) = myRight("         " & S7(1), 9)

        S7(2) = Str(KWY) : S7(2) = Trim(S7(2))
        If myLeft(S7(2), 1) = "-" And Len(S7(2)) < 5 And Len(S7(2)) > 0 Then
            S7(2) = myRight("0000" & myRight(S7(2), Len(S7(2)) - 1), 4)
            S7(2) = "-" & S7(2)
        ElseIf Len(S7(2)) < 4 And Len(S7(2)) > 0 Then
            S7(2) = myRight("0000" & S7(2), 4)
        End If
        S7(2) = myRight("         " & S7(2), 7)

        S7(3) = Str(KWZ) : S7(3) = Trim(S7(3))
        If myLeft(S7(3), 1) = "-" And Len(S7(3)) < 5 And Len(S7(3)) > 0 Then
            S7(3) = myRight("0000" & myRight(S7(3), Len(S7(3)) - 1), 4)
            S7(3) = "-" & S7(3)
        ElseIf Len(S7(3)) < 4 And Len(S7(3)) > 0 Then
            S7(3) = myRight("0000" & S7(3), 4)
        End If
        S7(3) = myRight("         " & S7(3), 7)

        S7(4) = Str(KWF) : S7(4) = Trim(S7(4))
        If myLeft(S7(4), 1) = "-" And Len(S7(4)) < 5 And Len(S7(4)) > 0 Then
            S7(4) = myRight("0000" & myRight(S7(4), Len(S7(4)) - 1), 4)
            S7(4) = "-" & S7(4)
        ElseIf Len(S7(4)) < 4 And Len(S7(4)) > 0 Then
            S7(4) = myRight("0000" & S7(4), 4)
        End If
        S7(4) = myRight("         " & S7(4), 8)

        S7(5) = Str(KOAY) : S7(5) = Trim(S7(5))
        If myLeft(S7(5), 1) = "-" And Len(S7(5)) < 5 And Len(S7(5)) > 0 Then
            S7(5) = myRight("0000" & myRight(S7(5), Len(S7(5)) - 1), 4)
            S7(5) = "-" & S7(5)
        ElseIf Len(S7(5)) < 4 And Len(S7(5)) > 0 Then
            S7(5) = myRight("0000" & S7(5), 4)
        End If
        S7(5) = myRight("         " & S7(5), 7)

        S7(6) = Str(DW) : S7(6) = Trim(S7(6))
        If myLeft(S7(6), 1) = "-" And Len(S7(6)) < 5 And Len(S7(6)) > 0 Then
            S7(6) = myRight("0000" & myRight(S7(6), Len(S7(6)) - 1), 4)
            S7(6) = "-" & S7(6)
        ElseIf Len(S7(6)) < 4 And Len(S7(6)) > 0 Then
            S7(6) = myRight("0000" & S7(6), 4)
        End If
        S7(6) = myRight("         " & S7(6), 8)

        ' S2 gets no padding; its width is set only by the value typed.
        S2 = Str(KWRW) : S2 = Trim(S2)
    End Sub

    ''' <summary>
    ''' Reads every QHKurvenband row into StaA, StaE, Rad and Par and formats them for the "50"
    ''' records. An empty table ends the whole program through End.
    ''' </summary>
    Public Sub EinlesenKurvenbandOF()
        Rcs.Open("SELECT StBAnfang, StBEnde, Radius, Parameter FROM QHKurvenband;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount
        If Nzeil = 0 Then
            MsgBox("Die Kurvenband-Tabelle:" & vbCrLf & vbCrLf & "QHKurvenband" & vbCrLf & vbCrLf & "enthält keine Daten", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.003-Datei")
            Rcs.Close()
            FileClose(1)
            End
        End If
        Rcs.MoveFirst()
        For I = 1 To Nzeil
            For Each fld In Rcs.Fields
                If fld.Name = "StBAnfang" Then StaA(I) = fld.Value
                If fld.Name = "StBEnde" Then StaE(I) = fld.Value
                If fld.Name = "Radius" Then Rad(I) = fld.Value
                If fld.Name = "Parameter" Then Par(I) = fld.Value
            Next
            ' Stopping at the last row avoids a MoveNext beyond the final record.
            If I = Nzeil Then Exit For
            Rcs.MoveNext()
        Next I
        AZeiKV = Nzeil
        Rcs.Close()
        ' Each value is scaled by 1000, floored and padded like the stations. For example, StaA
        ' 0.35 gives "0350" right-aligned in 9, and Radius -250.5 gives "-250500" right-aligned in
        ' 10. S9(I) is only scratch space here.
        For I = 1 To Nzeil
            E1 = StaA(I) * 1000
            E1 = Int(E1)
            S9(I) = Str(E1)
            S9(I) = Trim(S9(I))
            If myLeft(S9(I), 1) = "-" And Len(S9(I)) < 5 And Len(S9(I)) > 0 Then
                S9(I) = "-" & myRight("0000" & myRight(S9(I), Len(S9(I)) - 1), 4)
            ElseIf Len(S9(I)) < 4 And Len(S9(I)) > 0 Then
                S9(I) = myRight("0000" & S9(I), 4)
            End If
            S9(I) = myRight("          " & S9(I), 9)
            StaAS(I) = S9(I)

            E1 = StaE(I) * 1000
            E1 = Int(E1)
            S9(I) = Str(E1)
            S9(I) = Trim(S9(I))
            If myLeft(S9(I), 1) = "-" And Len(S9(I)) < 5 And Len(S9(I)) > 0 Then
                S9(I) = "-" & myRight("0000" & myRight(S9(I), Len(S9(I)) - 1), 4)
            ElseIf Len(S9(I)) < 4 And Len(S9(I)) > 0 Then
                S9(I) = myRight("0000" & S9(I), 4)
            End If
            S9(I) = myRight("          " & S9(I), 9)
            StaES(I) = S9(I)

            E1 = Rad(I) * 1000
            E1 = Int(E1)
            S9(I) = Str(E1)
            S9(I) = Trim(S9(I))
            If myLeft(S9(I), 1) = "-" And Len(S9(I)) < 5 And Len(S9(I)) > 0 Then
                S9(I) = "-" & myRight("0000" & myRight(S9(I), Len(S9(I)) - 1), 4)
            ElseIf Len(S9(I)) < 4 And Len(S9(I)) > 0 Then
                S9(I) = myRight("0000" & S9(I), 4)
            End If
            S9(I) = myRight("          " & S9(I), 10)
            RadS(I) = S9(I)

            E1 = Par(I) * 1000
            E1 = Int(E1)
            S9(I) = Str(E1)
            S9(I) = Trim(S9(I))
            If myLeft(S9(I), 1) = "-" And Len(S9(I)) < 5 And Len(S9(I)) > 0 Then
                S9(I) = "-" & myRight("0000" & myRight(S9(I), Len(S9(I)) - 1), 4)
            ElseIf Len(S9(I)) < 4 And Len(S9(I)) > 0 Then
                S9(I) = myRight("0000" & S9(I), 4)
            End If
            S9(I) = myRight("          " & S9(I), 10)
            ParS(I) = S9(I)
        Next I
    End Sub

    ''' <summary>
    ''' Keeps only Q400 rows with a non-empty P1A other than "0" and numbers them 1..T in table
    ''' order. For each kept row it stores LfdNr, PosNr, formatted Vorgabe and Faktor, and the
    ''' PosText looked up in PrLv. APos ends up as T.
    ''' </summary>
    Public Sub EinlesenQ4OF()
        Rcs.Open("SELECT LfdNr, PosNr, Vorgabe, Faktor, Indi, P1A FROM Q400;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount
        If Nzeil = 0 Then
            MsgBox("Die Massenermittlung-Tabellen:" & vbCrLf & vbCrLf & "Q4.." & vbCrLf & vbCrLf & "enthalten keine Daten", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.003-Datei")
            Rcs.Close()
            FileClose(1)
            End
        End If
        T = 0
        Rcs.MoveFirst()
        For I1 = 1 To Nzeil
            ' P1A is last in the select list, so after this scan fld refers to P1A whether or not
            ' the loop exited early; the check below relies on that.
            For Each fld In Rcs.Fields
                If fld.Name = "P1A" Then
                    If Not IsDBNull(fld.Value) Then
                        If (fld.Value <> "0") And (Len(fld.Value) > 0) Then Exit For
                    End If
                End If
            Next
            If Not IsDBNull(fld.Value) Then
                If (fld.Value <> "0") And (Len(fld.Value) > 0) Then
                    T = T + 1
                    PosLNrNeu(T) = T
                    ' The running number is padded to two characters, so 7 becomes " 7" and 12
                    ' stays "12".
                    S1 = Str(T) : S1 = LTrim(S1) : L = Len(S1)
                    If L = 1 Then S1 = " " & S1
                    SL(T) = S1

                    For Each fld3 In Rcs.Fields
                        If fld3.Name = "LfdNr" Then PNA(T) = fld3.Value : WertFld234 = WertFld234 + 1
                        If fld3.Name = "PosNr" Then PosNr(T) = fld3.Value : WertFld234 = WertFld234 + 1
                        If fld3.Name = "Vorgabe" Then VorgabeZ(T) = fld3.Value : WertFld234 = WertFld234 + 1
                        If fld3.Name = "Faktor" Then FaktorZ(T) = fld3.Value : WertFld234 = WertFld234 + 1
                        If WertFld234 = 4 Then
                            WertFld234 = 0
                            Exit For
                        End If
                    Next

                    ' An Indi value of "L", in either case, writes Vorgabe as 0. The scan stops at
                    ' the first non-empty Indi other than "0".
                    E1 = VorgabeZ(T) * 1000
                    For Each fld In Rcs.Fields
                        If fld.Name = "Indi" And Not IsDBNull(fld.Value) Then
                            If fld.Value <> "0" And Len(fld.Value) > 0 Then
                                If LCase(fld.Value) = LCase("L") Then E1 = 0
                                Exit For
                            End If
                        End If
                    Next

                    E1 = Int(E1)
                    S1 = Str(E1) : S1 = Trim(S1)
                    If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                        S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
                    ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                        S1 = myRight("0000" & S1, 4)
                    End If
                    S1 = myRight("         " & S1, 9)
                    SV(T) = S1

                    ' Faktor 1.0 gives "1000" and 0 gives "0" padded to "0000". Those are the two
                    ' trimmed values SpeichernDA54OF skips when writing factor records.
                    E1 = FaktorZ(T) * 1000
                    E1 = Int(E1)
                    S1 = Str(E1)
                    S1 = Trim(S1)
                    If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                        S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
                    ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                        S1 = myRight("0000" & S1, 4)
                    End If
                    S1 = myRight("          " & S1, 8)
                    SF(T) = S1
                    ' PrLv is reopened for every kept row and scanned to the end. If several rows
                    ' share the PosNr, the last one wins. Line breaks in PosText become spaces so
                    ' the "53" record stays on one line.
                    Rcs1.Open("SELECT * FROM PrLv;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                    sNzeil1 = Rcs1.RecordCount
                    Rcs1.MoveFirst()
                    For sI = 1 To sNzeil1
                        For Each fld1 In Rcs1.Fields
                            If fld1.Name = "PosNr" Then
                                If fld1.Value = PosNr(T) Then
                                    For Each fld2 In Rcs1.Fields
                                        If fld2.Name = "PosText" Then
                                            PosTxt(T) = fld2.Value : PosTxt(T) = Replace(PosTxt(T), vbCrLf, " ")
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            End If
                        Next
                        If sI = sNzeil1 Then Exit For
                        Rcs1.MoveNext()
                    Next
                    Rcs1.Close()
                End If
            End If
            If I1 = Nzeil Then Exit For
            Rcs.MoveNext()
        Next I1

        APos = T
        Rcs.Close()
    End Sub

    ''' <summary>
    ''' Fills XE and Q4Art indexed by LfdNr by rescanning Q1 from the top for each value 1 to N, so
    ''' LfdNr is expected to run 1 to N without gaps. An index whose LfdNr is absent keeps its
    ''' earlier contents.
    ''' </summary>
    Public Sub EinlesenKZLinienOF()
        Dim bGefunden As Boolean
        Rcs.Open("SELECT LfdNr, Station, PrArtM FROM Q1;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount
        If Nzeil = 0 Then
            MsgBox("Es sind keine Daten in der Tabelle:" & vbCrLf & vbCrLf & "Q1" & vbCrLf & "geladen!", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler")
            Rcs1.Close()
            FileClose(1)
            End
        End If
        Rcs.MoveFirst()
        For I1 = 1 To Nzeil
            Rcs.MoveFirst()
            bGefunden = False
            For I = 1 To Nzeil
                For Each fld In Rcs.Fields
                    If fld.Name = "LfdNr" Then
                        If fld.Value = I1 Then
                            For Each fld1 In Rcs.Fields
                                If fld1.Name = "Station" Then XE(I1) = fld1.Value : WertFld234 = WertFld234 + 1
                                ' A PrArtM of 3, for example, names table "Q3", which
                                ' EinlesenLinienBezeichnungOF then opens for that station.
                                If fld1.Name = "PrArtM" Then Q4Art(I1) = "Q" & fld1.Value : WertFld234 = WertFld234 + 1
                                If WertFld234 = 2 Then
                                    WertFld234 = 0
                                    bGefunden = True
                                    Exit For
                                End If
                            Next
                            Exit For
                        End If
                    End If
                Next
                If bGefunden Then Exit For
                If I = Nzeil Then Exit For
                Rcs.MoveNext()
            Next
            If I1 = Nzeil Then Exit For
            Rcs.MoveNext()
        Next I1

        ' The station count is the Q1 row count, not the number of LfdNr values actually found.
        Rcs.Close() : AStat = Nzeil
    End Sub

    ''' <summary>
    ''' For position P, fills sFaktor with the ProfilMenge of each station and P1..P4 with the point
    ''' codes from each station's own Q table. The table is found through the row whose LfdNr equals
    ''' PNA(P). An empty table ends the program.
    ''' </summary>
    Public Sub EinlesenLinienBezeichnungOF()
        For I1 = 1 To AStat
            ' MengenEinzelnUT is reopened and fully scanned for each station. A later matching row
            ' overwrites an earlier one.
            Rcs1.Open("SELECT PosNr1, LaufNr, ProfilMenge FROM MengenEinzelnUT;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            Nzeil = Rcs1.RecordCount
            If Nzeil = 0 Then
                MsgBox("Es sind keine Daten in der Tabelle:" & vbCrLf & vbCrLf & "MengenEinzelnUT" & vbCrLf & "geladen!", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler")
                Rcs1.Close()
                FileClose(1)
                End
            End If
            Rcs1.MoveFirst()
            ' This takes the row whose PosNr1 equals the current position, ignoring case, and
            ' whose LaufNr equals the station index. ProfilMenge is stored with three decimals.
            ' Without such a row the quantity stays empty, not that of the previous position.
            sFaktor(I1) = ""
            For I2 = 1 To Nzeil
                For Each fld In Rcs1.Fields
                    If fld.Name = "PosNr1" Then
                        If LCase(fld.Value) = LCase(PosNr(P)) Then
                            For Each fld1 In Rcs1.Fields
                                If fld1.Name = "LaufNr" Then
                                    If fld1.Value = I1 Then
                                        For Each fld2 In Rcs1.Fields
                                            If fld2.Name = "ProfilMenge" Then
                                                sFaktor(I1) = FormatNumber(fld2.Value, 3)
                                                Exit For
                                            End If
                                        Next
                                        Exit For
                                    End If
                                End If
                            Next
                            Exit For
                        End If
                    End If
                Next
                If I2 = Nzeil Then Exit For
                Rcs1.MoveNext()
            Next
            Rcs1.Close()
        Next I1

        For I1 = 1 To AStat
            ' Closing brackets are removed from the table name so it cannot end the bracket
            ' quoting early.
            Rcs.Open("SELECT LfdNr, P1A ,P2E, P3A, P4E FROM [" & Replace(Q4Art(I1), "]", "") & "];", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            Nzeil = Rcs.RecordCount
            If Nzeil = 0 Then
                MsgBox("Es sind keine Daten in der Tabelle:" & vbCrLf & vbCrLf & Q4Art(I1) & " geladen!", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler")
                Rcs.Close()
                FileClose(1)
                End
            End If
            Rcs.MoveFirst()
            For I2 = 1 To Nzeil
                For Each fld In Rcs.Fields
                    If fld.Name = "LfdNr" Then
                        If fld.Value = PNA(P) Then
                            For Each fld1 In Rcs.Fields
                                If fld1.Name = "P1A" Then P1(I1) = fld1.Value : WertFld234 = WertFld234 + 1
                                If fld1.Name = "P2E" Then P2(I1) = fld1.Value : WertFld234 = WertFld234 + 1
                                If fld1.Name = "P3A" Then P3(I1) = fld1.Value : WertFld234 = WertFld234 + 1
                                If fld1.Name = "P4E" Then P4(I1) = fld1.Value : WertFld234 = WertFld234 + 1
                                If WertFld234 = 4 Then
                                    WertFld234 = 0
                                    Exit For
                                End If
                            Next
                            Exit For
                        End If
                    End If
                Next
                If I2 = Nzeil Then Exit For
                Rcs.MoveNext()
            Next
            Rcs.Close()
            ' An empty lower start code becomes "0", which EinlesenKoordinatenOF treats as no
            ' lower part.
            If P3(I1) = Nothing Or P3(I1) = "" Then P3(I1) = "0"
        Next I1
    End Sub

    ''' <summary>
    ''' Builds the point list of station I1 from an upper run P1..P2 and, unless P3 is "0", a lower
    ''' run P3..P4. Each run is a range of indexes on a line loaded by SuchKoordinatenOF. It leaves
    ''' the scaled values in YE and ZE, the count in RE and the formatted strings in SY and SZ.
    ''' </summary>
    Public Sub EinlesenKoordinatenOF()
        ' The first character of a code names the line and the last two give an offset. For
        ' example, "AL3" loads line A with offset "L3".
        LP1 = myLeft(P1(I1), 1) : SP1 = myRight(P1(I1), 2)
        SLP = LP1 : SuchKoordinatenOF()
        ' For a start code, "L0" is point 1 and "Ld" is point 11 - d, so "L9" is 2 and "L1" is 10.
        If LCase(myLeft(SP1, 1)) = LCase("L") Then
            If myRight(SP1, 1) = "0" Then
                AP1 = 1
            Else
                AP1 = 11 - myRight(SP1, 1)
            End If
        ElseIf LCase(myLeft(SP1, 1)) = LCase("R") Then
            If myRight(SP1, 1) = "0" Then
                AP1 = AP
            Else
                AP1 = AP - (10 - myRight(SP1, 1))
            End If
        Else
            ' Any other code is treated as a whole point name and searched for among the loaded
            ' names.
            SuchP = P1(I1) : SuchPunktOF() : AP1 = GP
        End If

        ' The end point is resolved on the line loaded for P1; the first character of P2 is not
        ' used to load another line.
        LP2 = myLeft(P2(I1), 1) : SP2 = myRight(P2(I1), 2)
        If LCase(myLeft(SP2, 1)) = LCase("R") Then
            If myRight(SP2, 1) = "0" Then
                AP2 = AP
            Else
                AP2 = AP - (10 - myRight(SP2, 1))
            End If
        ElseIf LCase(myLeft(SP2, 1)) = LCase("L") Then
            If myRight(SP2, 1) = "0" Then
                AP2 = 1
            Else
                ' 1 + (10 - d) equals the start formula 11 - d, so "L" offsets give the same index
                ' for start and end.
                AP2 = 1 + (10 - myRight(SP2, 1))
            End If
        Else
            SuchP = P2(I1) : SuchPunktOF() : AP2 = GP
        End If
        T = 0
        ' The run is copied in index order; if AP1 exceeds AP2 the loop does not run and RO is 0.
        For J = AP1 To AP2
            T = T + 1
            YO(T) = Xy(J) : ZO(T) = XZ(J)
        Next J
        RO = T
        For J = 1 To RO
            YO(J) = YO(J) * 1000 : YO(J) = Int(YO(J))
            ZO(J) = ZO(J) * 1000 : ZO(J) = Int(ZO(J))
        Next J

        RU = 0
        If P3(I1) = "0" Then
        Else
            ' A (0, 0) point is added after scaling, so it stays zero and separates the upper and
            ' lower runs.
            RO = RO + 1
            YO(RO) = 0 : ZO(RO) = 0
            LP3 = myLeft(P3(I1), 1) : SP3 = myRight(P3(I1), 2)
            ' The lines are reloaded only when the lower start is on another line. Otherwise the
            ' points already loaded for P1 are reused.
            If LP3 = LP1 Then
            Else
                SLP = LP3 : SuchKoordinatenOF()
            End If
            If LCase(myLeft(SP3, 1)) = LCase("L") Then
                If myRight(SP3, 1) = "0" Then
                    AP3 = 1
                Else
                    AP3 = 11 - myRight(SP3, 1)
                End If
            ElseIf LCase(myLeft(SP3, 1)) = LCase("R") Then
                If myRight(SP3, 1) = "0" Then
                    AP3 = AP
                Else
                    AP3 = AP - (10 - myRight(SP3, 1))
                End If
            Else
                SuchP = P3(I1) : SuchPunktOF() : AP3 = GP
            End If
            ' P4 is resolved on whichever line was loaded last, the line of P3 or that of P1.
            LP4 = myLeft(P4(I1), 1) : SP4 = myRight(P4(I1), 2)
            If LCase(myLeft(SP4, 1)) = LCase("R") Then
                If myRight(SP4, 1) = "0" Then
                    AP4 = AP
                Else
                    AP4 = AP - (10 - myRight(SP4, 1))
                End If
            ElseIf LCase(myLeft(SP4, 1)) = LCase("L") Then
                If myRight(SP4, 1) = "0" Then
                    AP4 = 1
                Else
                    AP4 = 1 + (10 - myRight(SP4, 1))
                End If
            Else
                SuchP = P4(I1) : SuchPunktOF() : AP4 = GP
            End If
            T = 0
            For J = AP3 To AP4
                T = T + 1
                YU(T) = Xy(J) : ZU(T) = XZ(J)
            Next J
            RU = T
            For J = 1 To RU
                YU(J) = YU(J) * 1000 : YU(J) = Int(YU(J))
                ZU(J) = ZU(J) * 1000 : ZU(J) = Int(ZU(J))
            Next J
        End If

        ' Upper points come first, then lower points, so RE = RO + RU. YE and ZE hold indexes up
        ' to 100.
        For J = 1 To RO
            YE(J) = YO(J) : ZE(J) = ZO(J)
        Next J

        For J1 = 1 To RU
            YE(RO + J1) = YU(J1) : ZE(RO + J1) = ZU(J1)
        Next J1
        RE = RO + RU

        ' Each coordinate gets the same padding as the stations and is right-aligned in 7. For
        ' example, 2500 becomes "   2500" and -300 becomes "  -0300".
        For I = 1 To RE
            S1 = Str(YE(I)) : S1 = Trim(S1)
            If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
            ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                S1 = myRight("0000" & S1, 4)
            End If
            S1 = myRight("          " & S1, 7)
            SY(I) = S1
            S1 = Str(ZE(I)) : S1 = Trim(S1)
            If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
            ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                S1 = myRight("0000" & S1, 4)
            End If
            S1 = myRight("          " & S1, 7)
            SZ(I) = S1
        Next I
    End Sub

    ''' <summary>
    ''' Loads every KZLinienGesamtUT row whose HochWert exactly equals station XE(I1) and whose
    ''' KzLin2 matches SLP, ignoring case. Their names and coordinates go into PBz, Xy and XZ as
    ''' indexes 1..AP in table order. The L and R offsets count in that order. An empty table ends
    ''' the program.
    ''' </summary>
    Private Sub SuchKoordinatenOF()
        Rcs.Open("SELECT HochWert, KzLin2, PunktBz, RechtsWert, Höhe FROM KZLinienGesamtUT;", DbE, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount
        If Nzeil = 0 Then
            MsgBox("Die Koordinaten-Tabelle:" & vbCrLf & vbCrLf & _
                   "KZLinienGesamtUT" & vbCrLf & vbCrLf & _
                   "enthält keine Daten" & vbCrLf & vbCrLf & _
                   "Starten sie das Programm: TORVILIO-QPR und erstellen Sie die Koordinatenliste (Formular: Seriendruck)!", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.003-Datei")
            Rcs.Close()
            FileClose(1)
            End
        End If
        Rcs.MoveFirst()
        T = 0
        For I3 = 1 To Nzeil
            ' The station bar shows progress through the coordinate table.
            frmREB.pbStat.Value = 100 / Nzeil * I3
            For Each fld In Rcs.Fields
                If fld.Name = "HochWert" Then
                    If fld.Value = XE(I1) Then
                        For Each fld1 In Rcs.Fields
                            If fld1.Name = "KzLin2" Then
                                If LCase(fld1.Value) = LCase(SLP) Then
                                    T = T + 1
                                    For Each fld2 In Rcs.Fields
                                        If fld2.Name = "PunktBz" Then PBz(T) = fld2.Value : WertFld234 = WertFld234 + 1
                                        If fld2.Name = "RechtsWert" Then Xy(T) = fld2.Value : WertFld234 = WertFld234 + 1
                                        If fld2.Name = "Höhe" Then XZ(T) = fld2.Value : WertFld234 = WertFld234 + 1
                                        If WertFld234 = 3 Then
                                            WertFld234 = 0
                                            Exit For
                                        End If
                                    Next
                                End If
                                Exit For
                            End If
                        Next
                    End If
                    ' HochWert is the first selected field, so each row's scan stops once it has
                    ' been compared.
                    Exit For
                End If
            Next
            If I3 = Nzeil Then Exit For
            Rcs.MoveNext()
        Next I3
        AP = T : Rcs.Close()
    End Sub

    ''' <summary>
    ''' Returns in GP the index of the first loaded point whose name matches SuchP, ignoring case,
    ''' searching only indexes 1 to AP of the line loaded last.
    ''' </summary>
    Private Sub SuchPunktOF()
        ' A name not on the line gives 0, not the index found before.
        GP = 0
        For TT = 1 To AP
            If LCase(PBz(TT)) = LCase(SuchP) Then
                GP = TT
                Exit For
            End If
        Next
    End Sub

End Module
