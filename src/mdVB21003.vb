' Builds a fixed-column text file of cross-section data from ADO database tables and the frmREB
' form, driven from start to end by SpeichernVorspann. It writes a 00 header from tbBereich, a 51
' record of control values typed into the form, and one 50 record per QHKurvenband row. For each
' Q400 row with a KzLO value set, it then writes a 53 position record followed by 54 records for
' every Q1 station, and finishes with a 99 record. The readers share state through module-level
' arrays and counters: EinlesenQ4EL fills the position arrays and APos, and EinlesenKZLinien fills
' the station arrays and AStat. For each position, EinlesenLinienBezeichnung and then
' EinlesenKoordinaten fill the per-station quantities, line labels and outline points that the
' writer prints. Stations, curve values, Vorgabe, Faktor and coordinates are multiplied by 1000,
' floored and written as zero-padded, right-aligned integers.
Imports ADODB

Module mdVB21003

    ''' <summary>
    ''' iZeile and iZeileNr only serve to fill Z with group labels; iZeile steps by four so each
    ''' label sits at the index of the first point of a group.
    ''' </summary>
    Dim iZeile As Integer
    Dim iZeileNr As Integer
    Dim AP As Integer   'Anzahl Positionen insgesamt
    Dim AP1 As Integer
    Dim AP2 As Integer
    Dim AP3 As Integer
    Dim AP4 As Integer
    Dim GP As Integer 'Gesamtzahl der Positionen (alle RB-Dateien)
    Dim LP1 As String
    Dim LP2 As String
    Dim LP3 As String
    Dim LP4 As String
    Dim LO As Integer 'Liste oberster Netznullpunkt
    Dim LU As Integer 'Liste unterster Netznullpunkt
    Dim SP1 As String
    Dim SP2 As String
    Dim SP3 As String
    Dim SP4 As String
    Dim SuchP As String
    Dim SLP As String
    Dim SVZ As String
    Dim SN As String
    Dim ZP1 As Integer
    Dim ZP2 As Integer
    Dim ZP3 As Integer
    Dim ZP4 As Integer
    Dim T3 As Integer

    ''' <summary>
    ''' Station values from Q1, indexed by LfdNr 1..AStat; the coordinate lookup compares HochWert
    ''' against these entries.
    ''' </summary>
    Dim XE(500) As Double
    ''' <summary>
    ''' The closed outline of one station: upper-line points in read order, then lower-line points
    ''' reversed, then the first point again when needed; entries 1..RE are valid and already scaled
    ''' by 1000 and floored.
    ''' </summary>
    Dim YE(200) As Double
    Dim ZE(200) As Double
    ''' <summary>
    ''' Upper (YO, ZO) and lower (YU, ZU) line points of the current station, filled from index 1 up
    ''' to RO and RU.
    ''' </summary>
    Dim YO(200) As Double
    Dim YU(200) As Double
    Dim ZO(200) As Double
    Dim ZU(200) As Double
    ''' <summary>
    ''' Z holds two-digit labels only at indexes 1, 5, 9 up to 197, one for each group of up to four
    ''' points in a 54 record.
    ''' </summary>
    Dim Z(200) As String
    ''' <summary>
    ''' SX(I1) is the station of index I1 as a nine-character string; SY and SZ are the outline
    ''' coordinates as seven-character strings, indexes 1..RE.
    ''' </summary>
    Dim SX(500) As String
    Dim SY(200) As String
    Dim SZ(200) As String
    ''' <summary>
    ''' S7(1) to S7(5) hold the formatted control values for the 51 record; S9 is scratch space
    ''' while formatting curve values.
    ''' </summary>
    Dim S7(50) As String
    Dim S9(50) As String
    Dim SP(50) As String
    ''' <summary>
    ''' Q4Art(I) is the table name for station I, built as Q plus PrArtM, and is opened by that name
    ''' in EinlesenLinienBezeichnung.
    ''' </summary>
    Dim Q4Art(500) As String
    ''' <summary>
    ''' Curve-band rows 1..AZeiKV, raw and as formatted strings; a QHKurvenband with more than Nkv
    ''' rows raises an IndexOutOfRangeException while reading.
    ''' </summary>
    Dim StaA(Nkv) As Double
    Dim StaE(Nkv) As Double
    Dim Par(Nkv) As Double
    Dim Rad(Nkv) As Double
    Dim StaAS(Nkv) As String
    Dim StaES(Nkv) As String
    Dim RadS(Nkv) As String
    Dim ParS(Nkv) As String
    ''' <summary>
    ''' Per-position arrays indexed 1..APos and filled by EinlesenQ4EL: SL is the new running
    ''' number, SV the formatted Vorgabe, SF the formatted Faktor.
    ''' </summary>
    Dim SL(Npos) As String
    Dim SV(Npos) As String
    Dim SF(Npos) As String
    Dim FaktorZ(Npos) As Double
    Dim PosLNrNeu(Npos) As String
    ''' <summary>
    ''' PNA(T) is the LfdNr of the kept Q400 row; it is the key used to find the position's row in
    ''' each station's Q table.
    ''' </summary>
    Dim PNA(Npos) As String
    Dim PosNr(Npos) As String
    Dim PosTxt(Npos) As String
    Dim VorgabeZ(Npos) As Double
    ''' <summary>
    ''' Per-station labels of the upper (KzLO) and lower (KzRU) lines for the current position;
    ''' sized in SpeichernVorspann to the Q1 row count, which equals AStat.
    ''' </summary>
    Dim BGO() As String
    Dim BGU() As String
    ''' <summary>
    ''' Counts of stations (Q1 rows), curve-band rows and kept positions; they bound the loops over
    ''' the arrays above.
    ''' </summary>
    Dim AStat As Integer
    Dim AZeiKV As Integer
    Dim APos As Integer
    Dim E1 As Double
    Dim I3 As Integer
    Dim I4 As Integer
    Dim H As Integer
    Dim K As Integer
    Dim KWX As Double
    Dim KWY As Double
    Dim KWZ As Double
    Dim KWF As Double
    Dim KOAY As Double
    Dim KWRW As Integer
    Dim KWS As Double
    Dim DW As String
    Dim L As Integer
    Dim ProjNr As String
    Dim ProjTxt As String
    ''' <summary>
    ''' RO and RU count the upper and lower points found for a station; RE1 is RO + RU, and RE is
    ''' RE1, or RE1 + 1 when a closing point is added.
    ''' </summary>
    Dim RO As Integer
    Dim RU As Integer
    Dim RE As Integer
    Dim RE1 As Integer
    ''' <summary>
    ''' P is the current position; EinlesenLinienBezeichnung reads PosNr(P) and PNA(P) through it,
    ''' so P must be set before that call.
    ''' </summary>
    Dim P As Integer
    Dim SZeil As Integer
    Dim REBArt As String
    Dim S1 As String
    Dim S2 As String
    Dim S3 As String
    Dim S4 As String
    Dim ZN As String

    ''' <summary>
    ''' Header and curve records are written under one Output open of file 1, which is then closed
    ''' and reopened for Append before the position and station records. Returns early with bNoData
    ''' = True and the file deleted when tbBereich, Q1 or the kept positions are empty; empty curve,
    ''' Q400 or coordinate tables instead end the application through End inside the readers.
    ''' </summary>
    Sub SpeichernVorspann()

        bNoData = False

        DA54E = PfadVB21003
        ' File number 1 is shared with every reader below, and their error paths close it
        ' themselves.
        FileOpen(1, DA54E, OpenMode.Output)

        ' EinlesenProjekt deletes the file and sets bNoData itself when tbBereich is empty.
        EinlesenProjekt()
        If bNoData Then Exit Sub

        ' Only the row count is used: it sizes BGO, BGU and sFaktor, and EinlesenKZLinien later
        ' counts the same Q1 table, so AStat equals sRb.
        Rcs.Open("SELECT Station FROM Q1;", DbE, CursorTypeEnum.adOpenStatic,
                                                LockTypeEnum.adLockReadOnly)
        sRb = Rcs.RecordCount

        If sRb = 0 Then
            MsgBox("Keine Daten für die Herstellung der REB VB 21.003-Datei",
                                                      MsgBoxStyle.Information, "TORVILIO-QPR-REB: Keine Daten")
            Rcs.Close()
            FileClose(1)
            Kill(DA54E)
            bNoData = True
            Exit Sub
        Else
            Rcs.Close()
        End If

        ' ReDim Preserve keeps existing entries; index 0 is not used, so sRb is the highest
        ' station index.
        ReDim Preserve BGO(sRb), BGU(sRb)
        ReDim Preserve sFaktor(sRb)

        ' Ber, ProjNr and ProjTxt are joined with two spaces and cut to 59 characters; for
        ' example, lengths 10, 8 and 45 sum to 63, which is over 57, so the 65-character join is
        ' cut to its first 59.
        If Len(Ber) + Len(ProjNr) + Len(ProjTxt) > 57 Then
            Ber = myLeft(Ber & " " & ProjNr & " " & ProjTxt, 59)
        Else
            Ber = Ber & " " & ProjNr & " " & ProjTxt
        End If

        ' 00 header: record type from column 1, REBArt from column 11 and the joined Bereich text
        ' from column 21.
        PrintLine(1, "00", TAB(11), REBArt, TAB(21), Ber)

        EinlesenKontrollwerteEL()

        ' Columns fit the widths set in EinlesenKontrollwerteEL: 9 characters from column 10, then
        ' 7, 7, 8 and 7, and the unpadded KWRW value from column 51.
        PrintLine(1, "51", TAB(10), S7(1), TAB(22), S7(2), TAB(29), S7(3), TAB(36), S7(4), TAB(44), S7(5), TAB(51), S2)

        EinlesenKurvenbandEL()

        For I = 1 To AZeiKV

            ' One 50 record per curve-band row: start station (columns 10 to 18), end station (22
            ' to 30), radius (31 to 40) and parameter from column 41.
            PrintLine(1, "50", TAB(10), StaAS(I), TAB(22), StaES(I), TAB(31), RadS(I), TAB(41), ParS(I))
        Next
        ' Closing writes out the records so far; reopening in Append mode continues after them
        ' instead of truncating the file.
        FileClose(1)
        FileOpen(1, DA54E, OpenMode.Append)
        EinlesenQ4EL()

        ' APos counts only Q400 rows whose KzLO is set, so a table with no such row ends here with
        ' the file deleted.
        If APos = 0 Then
            MsgBox("Keine Daten für die Herstellung der REB VB 21.003-Datei",
                                                      MsgBoxStyle.Information, "TORVILIO-QPR-REB: Keine Daten")
            FileClose(1)
            Kill(DA54E)
            bNoData = True
            Exit Sub
        End If

        ' Fills Z(1) = 01, Z(5) = 02, Z(9) = 03 and so on up to Z(197) = 50; taking the last two
        ' characters turns 010 into 10.
        iZeileNr = 0
        iZeile = 1
        Do
            iZeileNr = iZeileNr + 1
            Z(iZeile) = myRight("0" & iZeileNr, 2)
            iZeile = iZeile + 4
        Loop Until iZeile > 200

        ' Loads XE, Q4Art and AStat; this must run before the position loop, which indexes the
        ' station arrays up to AStat.
        EinlesenKZLinien()

        frmREB.lblPos.Visible = True
        frmREB.pbPos.Visible = True
        frmREB.lblStation.Visible = True
        frmREB.pbStat.Visible = True

        ' Positionen
        For P = 1 To APos

            ' Combined length of PosNr, a space and PosTxt; for example, PosNr 01.02 (5
            ' characters) with a 50-character text gives 56, so the text is cut to 34 and the
            ' printed field is 40 characters.
            L = Len(PosNr(P)) + Len(PosTxt(P)) + 1
            ' L = 1 means both PosNr and PosTxt are empty, which ends the position loop.
            If L = 1 Then Exit For
            If L > 40 Then
                PosTxt(P) = myLeft(PosTxt(P), 39 - Len(PosNr(P)))
            End If

            ' SL is widened to seven characters, and SV is trimmed and re-padded to nine, so the
            ' 53 record keeps fixed columns.
            SL(P) = myRight("       " & SL(P), 7)
            SV(P) = Trim(SV(P))
            SV(P) = myRight("         " & SV(P), 9)
            PrintLine(1, "53", TAB(3), SL(P), TAB(10), SV(P), TAB(21), PosNr(P) & " " & PosTxt(P))

            ' Recomputes sFaktor, BGO and BGU for all stations of position P; EinlesenKoordinaten
            ' depends on these values.
            EinlesenLinienBezeichnung()
            frmREB.lblPos.Text = "Pos. " & PosNr(P) & " " & PosTxt(P) & " wird gelesen (" & P & " / " & APos & ")."

            For I1 = 1 To AStat
                ' Progress over the stations of this position, from 0 to 100 percent.
                frmREB.pbPos.Value = 100 / AStat * I1
                frmREB.lblStation.Text = "Die Werte für die Station: " & Format(XE(I1), "0+000.000;0-000.000;0±000.000") & " werden gelesen (" & I1 & " / " & AStat & ")."
                frmREB.Refresh()
                ' Station in metres times 1000, floored by Int; for example, XE = 1.5 gives 1500,
                ' and -0.0125 gives -13.
                E1 = XE(I1) * 1000
                E1 = Int(E1)
                S1 = Str(E1)
                S1 = Trim(S1)
                ' Negative values shorter than five characters get their digits padded to four
                ' (-13 becomes -0013); positive values shorter than four are padded to four (12
                ' becomes 0012); longer values stay as they are.
                If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                    S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
                ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                    S1 = myRight("0000" & S1, 4)
                End If
                ' Right-aligns to nine characters, so 1500 becomes five spaces followed by 1500.
                S1 = myRight("          " & S1, 9)
                SX(I1) = S1
                S1 = ""
                ' sFaktor comes from FormatNumber in the current culture, so zero is formatted the
                ' same way. A station with a zero ProfilMenge gets one 54 record labelled "01" with
                ' no coordinates.
                If sFaktor(I1) = FormatNumber(0, 3) Then
                    PrintLine(1, "54", TAB(3), SL(P), TAB(10), SX(I1), TAB(19), "01")
                Else
                    ' Reads I1 as the current station through the shared loop variable and sets
                    ' RE, SY and SZ.
                    EinlesenKoordinaten()
                    H = 0
                    K = 0
                    ' Points are written in groups of four per record; with RE = 10, points 1 to 4
                    ' get label 01, points 5 to 8 get 02, and points 9 and 10 get 03.
                    For J = 1 To RE
                        ZN = Z(J)
                        H = J
                        K = J + 3
                        ' The last group is cut at RE, so it may hold fewer than four points.
                        If K >= RE Then K = RE
                        ' Starts a 54 record without ending the line: running number, station and
                        ' group label, with points from column 21.
                        Print(1, "54", TAB(3), SL(P), TAB(10), SX(I1), TAB(19), ZN, TAB(21))
                        For I = H To K
                            ' Each point is a space, the seven-character Y and the seven-character
                            ' Z with no gap between them; the record ends after the last point of
                            ' the group.
                            Print(1, SPC(1), SY(I), SPC(0), SZ(I))
                            If I = K Then PrintLine(1)
                        Next I
                        ' Together with Next, this advances J by four, so J is always the first
                        ' index of a group and Z(J) is one of the filled labels.
                        J = J + 3
                    Next J
                End If
                If I1 = AStat Then Exit For

            Next I1

            If P = APos Then Exit For

        Next P

        ' Hides and resets the progress controls before the 99 end record is written.
        frmREB.lblStation.Visible = False
        frmREB.lblStation.Text = ""
        frmREB.lblPos.Visible = False
        frmREB.lblPos.Text = ""
        frmREB.pbPos.Visible = False
        frmREB.pbPos.Value = 0
        frmREB.pbStat.Visible = False
        frmREB.pbStat.Value = 0
        PrintLine(1, "99")
        FileClose(1)
    End Sub

    ''' <summary>
    ''' Sets the record type and reads Bereich, ProjektNr and ProjektText from the first tbBereich
    ''' row; later rows are ignored.
    ''' </summary>
    Sub EinlesenProjekt()

        REBArt = "21.003"

        Rcs.Open("SELECT Bereich, ProjektNr, ProjektText FROM tbBereich;", DbE, CursorTypeEnum.adOpenStatic,
                                                                               LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount

        ' For an empty table, closes and deletes the output file and sets bNoData so
        ' SpeichernVorspann stops.
        If Nzeil = 0 Then
            MsgBox("Die Tabelle:" & vbCrLf & vbCrLf & _
                    "tbBereich" & vbCrLf & vbCrLf & _
                    "enthält keine Daten", _
                      MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.003-Datei")

            FileClose(1)
            Rcs.Close()
            Kill(DA54E)
            bNoData = True
            Exit Sub
        End If

        Rcs.MoveFirst()

        ' WertFld234 counts how many of the three wanted columns have been read; on reaching 3 it
        ' is reset to zero and the scan ends.
        For Each fld In Rcs.Fields

            If fld.Name = "Bereich" Then
                Ber = fld.Value
                WertFld234 = WertFld234 + 1
            End If

            If fld.Name = "ProjektNr" Then
                ProjNr = fld.Value
                WertFld234 = WertFld234 + 1
            End If

            If fld.Name = "ProjektText" Then
                ProjTxt = fld.Value
                WertFld234 = WertFld234 + 1
            End If

            If WertFld234 = 3 Then
                WertFld234 = 0
                Exit For
            End If
        Next fld

        Rcs.Close()

    End Sub

    ''' <summary>
    ''' Turns the control values typed into frmREB into numbers and formats them for the 51 record;
    ''' unlike the other values these are not multiplied by 1000.
    ''' </summary>
    Sub EinlesenKontrollwerteEL()

        Da = frmREB.txtDatenArt.Text
        ' Assigning text to Double and Integer fields relies on implicit conversion in the current
        ' culture; only KOAY has a default, which is 0 when its box is blank.
        KWX = frmREB.txtKWXWert.Text
        KWY = frmREB.txtKWYWert.Text
        KWZ = frmREB.txtKWZWert.Text
        KWF = frmREB.txtKWFWert.Text
        If frmREB.txtKOAYWert.Text = "" Then
            KOAY = 0
        Else
            KOAY = frmREB.txtKOAYWert.Text
        End If
        KWRW = frmREB.txtKWRWWert.Text

        ' Str always writes a period as decimal separator and a leading space for positive
        ' numbers, which Trim removes; for example, KWX = 25 becomes 0025 in nine characters, and
        ' 1.5 becomes 01.5.
        S7(1) = Str(KWX)
        S7(1) = Trim(S7(1))
        If myLeft(S7(1), 1) = "-" And Len(S7(1)) < 5 And Len(S7(1)) > 0 Then
            S7(1) = myRight("0000" & myRight(S7(1), Len(S7(1)) - 1), 4)
            S7(1) = "-" & S7(1)
        ElseIf Len(S7(1)) < 4 And Len(S7(1)) > 0 Then
            S7(1) = myRight("0000" & S7(1), 4)
        End If
        S7(1) = myRight("         " & S7(1), 9)

        S7(2) = Str(KWY)
        S7(2) = Trim(S7(2))
        If myLeft(S7(2), 1) = "-" And Len(S7(2)) < 5 And Len(S7(2)) > 0 Then
            S7(2) = myRight("0000" & myRight(S7(2), Len(S7(2)) - 1), 4)
            S7(2) = "-" & S7(2)
        ElseIf Len(S7(2)) < 4 And Len(S7(2)) > 0 Then
            S7(2) = myRight("0000" & S7(2), 4)
        End If
        ' S7(2), S7(3) and S7(5) are seven characters wide and S7(4) is eight, so each value fills
        ' the gap up to the next column of the 51 record.
        S7(2) = myRight("         " & S7(2), 7)

        S7(3) = Str(KWZ)
        S7(3) = Trim(S7(3))
        If myLeft(S7(3), 1) = "-" And Len(S7(3)) < 5 And Len(S7(3)) > 0 Then
            S7(3) = myRight("0000" & myRight(S7(3), Len(S7(3)) - 1), 4)
            S7(3) = "-" & S7(3)
        ElseIf Len(S7(3)) < 4 And Len(S7(3)) > 0 Then
            S7(3) = myRight("0000" & S7(3), 4)
        End If
        S7(3) = myRight("         " & S7(3), 7)

        S7(4) = Str(KWF)
        S7(4) = Trim(S7(4))
        If myLeft(S7(4), 1) = "-" And Len(S7(4)) < 5 And Len(S7(4)) > 0 Then
            S7(4) = myRight("0000" & myRight(S7(4), Len(S7(4)) - 1), 4)
            S7(4) = "-" & S7(4)
        ElseIf Len(S7(4)) < 4 And Len(S7(4)) > 0 Then
            S7(4) = myRight("0000" & S7(4), 4)
        End If
        S7(4) = myRight("         " & S7(4), 8)

        S7(5) = Str(KOAY)
        S7(5) = Trim(S7(5))
        If myLeft(S7(5), 1) = "-" And Len(S7(5)) < 5 And Len(S7(5)) > 0 Then
            S7(5) = myRight("0000" & myRight(S7(5), Len(S7(5)) - 1), 4)
            S7(5) = "-" & S7(5)
        ElseIf Len(S7(5)) < 4 And Len(S7(5)) > 0 Then
            S7(5) = myRight("0000" & S7(5), 4)
        End If
        S7(5) = myRight("         " & S7(5), 7)

        ' KWRW is trimmed but not padded.
        S2 = Str(KWRW)
        S2 = Trim(S2)

    End Sub
    ''' <summary>
    ''' Reads every QHKurvenband row into StaA, StaE, Rad and Par and sets AZeiKV. Each value is
    ''' scaled by 1000, floored and formatted into the strings printed as 50 records.
    ''' </summary>
    Sub EinlesenKurvenbandEL()

        Da = 50

        Rcs.Open("SELECT StBAnfang, StBEnde, Radius, Parameter FROM QHKurvenband;", DbE, CursorTypeEnum.adOpenStatic,
                                                                                      LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount

        ' An empty curve table ends the whole application with End, and the partly written file is
        ' not deleted.
        If Nzeil = 0 Then
            MsgBox("Die Kurvenband-Tabelle:" & vbCrLf & vbCrLf & _
            "QHKurvenband" & vbCrLf & vbCrLf & _
            "enthält keine Daten", _
                  MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.003-Datei")

            Rcs.Close()
            FileClose(1)
            End
        Else
            Rcs.MoveFirst()
            ' Rows go to indexes 1..Nzeil in recordset order; the check before MoveNext stops at
            ' the last row instead of moving past it.
            For I = 1 To Nzeil
                For Each fld In Rcs.Fields

                    If fld.Name = "StBAnfang" Then
                        StaA(I) = fld.Value
                    End If

                    If fld.Name = "StBEnde" Then
                        StaE(I) = fld.Value
                    End If

                    If fld.Name = "Radius" Then
                        Rad(I) = fld.Value
                    End If

                    If fld.Name = "Parameter" Then
                        Par(I) = fld.Value
                    End If

                Next fld
                If I = Nzeil Then Exit For
                Rcs.MoveNext()
            Next I
        End If

        AZeiKV = Nzeil
        Rcs.Close()

        For I = 1 To Nzeil

            ' Int floors, so StaA = 0.0125 gives 12 and -0.0125 gives -13, which the padding rule
            ' turns into 0012 and -0013.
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


            ' Radius and parameter are ten characters wide; a zero radius prints as 0000.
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
    ''' Keeps only Q400 rows whose KzLO is not null, not empty and not 0, and numbers them 1..T in
    ''' read order. For each it stores the key, PosNr, the formatted Vorgabe and Faktor and the
    ''' matching PrLv text; APos ends as T.
    ''' </summary>
    Sub EinlesenQ4EL()

        Rcs.Open("SELECT LfdNr, PosNr, Vorgabe, Faktor, KzLO FROM Q400;", DbE, CursorTypeEnum.adOpenStatic,
                                                                            LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount

        If Nzeil = 0 Then
            MsgBox("Die Massenermittlung-Tabellen:" & vbCrLf & vbCrLf & "Q4.." & vbCrLf & vbCrLf & _
                      "enthalten keine Daten", MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.003-Datei")
            Rcs.Close()
            FileClose(1)
            End
        Else
            T = 0
            Rcs.MoveFirst()
            For I1 = 1 To Nzeil

                ' This loop exits early on a set KzLO; when it runs to the end, fld still refers
                ' to the last column selected, which is KzLO, so the test below reads KzLO in both
                ' cases.
                For Each fld In Rcs.Fields

                    If fld.Name = "KzLO" Then
                        If Not IsDBNull(fld.Value) Then
                            If fld.Value <> "0" And Len(fld.Value) > 0 Then Exit For
                        End If
                    End If
                Next fld

                If Not IsDBNull(fld.Value) Then

                    If fld.Value <> "0" And Len(fld.Value) > 0 Then

                        T = T + 1

                        ' SL gets the running number, with a single digit preceded by a space (3
                        ' becomes " 3"); SpeichernVorspann widens it further.
                        PosLNrNeu(T) = T
                        S1 = Str(T)
                        S1 = LTrim(S1)
                        L = Len(S1)
                        If L = 1 Then S1 = " " & S1
                        SL(T) = S1

                        ' Reads LfdNr into PNA together with PosNr, Vorgabe and Faktor; WertFld234
                        ' resets on reaching 4.
                        For Each fld3 In Rcs.Fields
                            If fld3.Name = "LfdNr" Then
                                PNA(T) = fld3.Value
                                WertFld234 = WertFld234 + 1
                            End If

                            If fld3.Name = "PosNr" Then
                                PosNr(T) = fld3.Value
                                WertFld234 = WertFld234 + 1
                            End If

                            If fld3.Name = "Vorgabe" Then
                                VorgabeZ(T) = fld3.Value
                                WertFld234 = WertFld234 + 1
                            End If

                            If fld3.Name = "Faktor" Then
                                FaktorZ(T) = fld3.Value
                                WertFld234 = WertFld234 + 1
                            End If

                            If WertFld234 = 4 Then
                                WertFld234 = 0
                                Exit For
                            End If
                        Next fld3

                        ' Vorgabe 2.5 becomes 2500 and then five spaces plus 2500 in nine
                        ' characters; Faktor follows the same rule with eight characters.
                        E1 = VorgabeZ(T) * 1000
                        E1 = Int(E1)
                        S1 = Str(E1)
                        S1 = Trim(S1)
                        If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                            S1 = myRight("0000" & myRight(S1, Len(S1) - 1), 4)
                            S1 = "-" & S1
                        ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                            S1 = myRight("0000" & S1, 4)
                        End If
                        S1 = myRight("          " & S1, 9)
                        SV(T) = S1

                        E1 = FaktorZ(T) * 1000
                        E1 = Int(E1)
                        S1 = Str(E1)
                        S1 = Trim(S1)
                        If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                            S1 = myRight("0000" & myRight(S1, Len(S1) - 1), 4)
                            S1 = "-" & S1
                        ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                            S1 = myRight("0000" & S1, 4)
                        End If
                        S1 = myRight("          " & S1, 8)
                        SF(T) = S1

                        ' PrLv is reopened and scanned in full for every kept position; rows whose
                        ' PosNr equals PosNr(T) exactly supply PosTxt, with CR LF pairs turned
                        ' into spaces.
                        Rcs1.Open("SELECT PosNr, PosText FROM PrLv;", DbE, CursorTypeEnum.adOpenStatic,
                                                                           LockTypeEnum.adLockReadOnly)
                        sNzeil1 = Rcs1.RecordCount

                        Rcs1.MoveFirst()

                        For sI = 1 To sNzeil1
                            For Each fld1 In Rcs1.Fields
                                If fld1.Name = "PosNr" Then
                                    If fld1.Value = PosNr(T) Then
                                        For Each fld2 In Rcs1.Fields
                                            If fld2.Name = "PosText" Then
                                                PosTxt(T) = fld2.Value
                                                PosTxt(T) = Replace(PosTxt(T), vbCrLf, " ")
                                                ' The jump leaves only the field loops and the row
                                                ' scan continues, so the last matching PrLv row
                                                ' wins; with no match, PosTxt(T) is not assigned
                                                ' here.
                                                GoTo weiter
                                            End If
                                        Next fld2
                                        Exit For
                                    End If
                                End If
                            Next fld1
weiter:
                            If sI = sNzeil1 Then Exit For
                            Rcs1.MoveNext()
                        Next sI
                        Rcs1.Close()
                    End If
                End If
                If I1 = Nzeil Then Exit For
                Rcs.MoveNext()
            Next I1
        End If

        APos = T

        Rcs.Close()

    End Sub
    ''' <summary>
    ''' For each number from 1 to the Q1 row count, finds the row with that LfdNr and stores its
    ''' Station in XE and Q plus PrArtM in Q4Art; AStat becomes the row count.
    ''' </summary>
    Sub EinlesenKZLinien()

        Rcs.Open("SELECT LfdNr, Station, PrArtM FROM Q1;", DbE, CursorTypeEnum.adOpenStatic,
                                                                LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount

        If Nzeil = 0 Then
            MsgBox("Es sind keine Daten in der Tabelle:" & vbCrLf & vbCrLf & _
                   "Q1" & vbCrLf & "geladen!", _
                   MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler")
            Rcs1.Close()
            FileClose(1)
            End
        End If

        Rcs.MoveFirst()

        ' The rescan from the first row for each number visits up to Nzeil squared rows but
        ' accepts rows in any order; LfdNr values outside 1..Nzeil are never read, and a missing
        ' number leaves that XE entry unchanged.
        For I1 = 1 To Nzeil
            Rcs.MoveFirst()
            For I = 1 To Nzeil
                For Each fld In Rcs.Fields
                    If fld.Name = "LfdNr" Then
                        If fld.Value = I1 Then
                            For Each fld1 In Rcs.Fields
                                If fld1.Name = "Station" Then
                                    XE(I1) = fld1.Value
                                    WertFld234 = WertFld234 + 1
                                End If

                                If fld1.Name = "PrArtM" Then
                                    ' For example, PrArtM 400 gives the table name Q400.
                                    Q4Art(I1) = "Q" & fld1.Value
                                    WertFld234 = WertFld234 + 1
                                End If

                                If WertFld234 = 2 Then
                                    WertFld234 = 0
                                    ' Jumps to the outer row check; the next LfdNr starts with
                                    ' MoveFirst anyway, so the MoveNext there does not skip a
                                    ' wanted row.
                                    GoTo weiter
                                End If
                            Next fld1
                            Exit For
                        End If
                    End If
                Next fld
                If I = Nzeil Then Exit For
                Rcs.MoveNext()
            Next I
weiter:     If I1 = Nzeil Then Exit For
            Rcs.MoveNext()
        Next I1

        Rcs.Close()

        AStat = Nzeil
    End Sub

    ''' <summary>
    ''' For position P, fills the per-station sFaktor from MengenEinzelnUT, and BGO and BGU, the
    ''' labels of the upper and lower lines, from each station's own Q table.
    ''' </summary>
    Sub EinlesenLinienBezeichnung()

        For I = 1 To AStat
            ' MengenEinzelnUT is reopened for each station, so the table is read AStat times per
            ' position.
            Rcs1.Open("SELECT PosNr1, LaufNr, ProfilMenge FROM MengenEinzelnUT;", DbE, CursorTypeEnum.adOpenStatic,
                                                                                       LockTypeEnum.adLockReadOnly)
            Nzeil = Rcs1.RecordCount

            If Nzeil = 0 Then
                MsgBox("Es sind keine Daten in der Tabelle:" & vbCrLf & vbCrLf & _
                       "MengenEinzelnUT" & vbCrLf & vbCrLf & "geladen!", _
                       MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler")
                Rcs1.Close()
                FileClose(1)
                End
            End If

            Rcs1.MoveFirst()

            ' Every row is scanned, so if several rows match position and station, the last one
            ' sets sFaktor(I). sFaktor(I) is cleared first, so a station with no matching row does
            ' not keep the value from the previous position.
            sFaktor(I) = ""
            For I2 = 1 To Nzeil
                For Each fld In Rcs1.Fields
                    If fld.Name = "PosNr1" Then
                        ' PosNr1 is matched case-insensitively, and LaufNr is matched against the
                        ' station index I.
                        If LCase(fld.Value) = LCase(PosNr(P)) Then
                            For Each fld1 In Rcs1.Fields

                                If fld1.Name = "LaufNr" Then
                                    If fld1.Value = I Then

                                        For Each fld2 In Rcs1.Fields
                                            If fld2.Name = "ProfilMenge" Then
                                                sFaktor(I) = FormatNumber(fld2.Value, 3)
                                                GoTo weiter
                                            End If
                                        Next fld2
                                        Exit For
                                    End If

                                End If
                            Next fld1
weiter:                     Exit For
                        End If
                    End If
                Next fld
                If I2 = Nzeil Then Exit For
                Rcs1.MoveNext()
            Next I2
            Rcs1.Close()
        Next I

        For I = 1 To AStat

            ' Q4Art(I) is used as a table name: the brackets quote it, and any ] inside is doubled
            ' so the name stays one identifier.
            Rcs.Open("SELECT LfdNr, KzLO ,KzRU FROM [" & Replace(Q4Art(I), "]", "]]") & "];", DbE, CursorTypeEnum.adOpenStatic,
                                                               LockTypeEnum.adLockReadOnly)
            Nzeil = Rcs.RecordCount

            If Nzeil = 0 Then
                MsgBox("Es sind keine Daten in der Tabelle:" & vbCrLf & vbCrLf & _
                Q4Art(I) & vbCrLf & vbCrLf & "geladen!", _
                MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler")
                Rcs.Close()
                FileClose(1)
                End
            End If

            Rcs.MoveFirst()

            For I2 = 1 To Nzeil

                For Each fld In Rcs.Fields
                    If fld.Name = "LfdNr" Then
                        ' The Q table row whose LfdNr equals PNA(P) gives the labels; later
                        ' matching rows overwrite earlier ones, and with no match BGO(I) and
                        ' BGU(I) keep whatever an earlier position set.
                        If fld.Value = PNA(P) Then

                            For Each fld1 In Rcs.Fields
                                If fld1.Name = "KzLO" Then
                                    BGO(I) = fld1.Value
                                    WertFld234 = WertFld234 + 1
                                End If

                                If fld1.Name = "KzRU" Then
                                    BGU(I) = fld1.Value
                                    WertFld234 = WertFld234 + 1
                                End If

                                If WertFld234 = 2 Then
                                    WertFld234 = 0
                                    GoTo weiter1
                                End If
                            Next fld1
                            Exit For
                        End If
                    End If
                Next fld
weiter1:        If I2 = Nzeil Then Exit For
                Rcs.MoveNext()
            Next I2
            Rcs.Close()
        Next I

    End Sub
    ''' <summary>
    ''' Builds the closed outline of station I1 for position P. It collects the KZLinienGesamtUT
    ''' points at that station on the upper and lower lines, scales them, joins them into YE and ZE
    ''' and formats them into SY and SZ. I1 is not a parameter; it is the station loop variable set
    ''' by SpeichernVorspann.
    ''' </summary>
    Sub EinlesenKoordinaten()

        Rcs.Open("SELECT HochWert, KzLin2, RechtsWert, Höhe FROM KZLinienGesamtUT;", DbE, CursorTypeEnum.adOpenStatic,
                                                                                       LockTypeEnum.adLockReadOnly)
        Nzeil = Rcs.RecordCount

        If Nzeil = 0 Then
            MsgBox("Die Koordinaten-Tabelle:" & vbCrLf & vbCrLf & _
                   "KZLinienGesamtUT" & vbCrLf & vbCrLf & _
                   "enthält keine Daten" & vbCrLf & vbCrLf & _
                   "Starten sie das Programm: TORVILIO-QPR und erstellen Sie die Koordinatenliste (Formular: Seriendruck)!", _
                     MsgBoxStyle.Critical, "TORVILIO-QPR-REB: Fehler bei der Erstellung der VB-21.003-Datei")
            Rcs.Close()
            FileClose(1)
            End
        End If

        Rcs.MoveFirst()

        T = 0
        T3 = 0
        RO = 0
        RU = 0

        frmREB.pbStat.Value = 0

        ' The whole coordinate table is scanned for every station of every position, and recordset
        ' order becomes the order of points along each line.
        For I3 = 1 To Nzeil
            frmREB.pbStat.Value = 100 / Nzeil * I3
            For Each fld In Rcs.Fields
                If fld.Name = "HochWert" Then
                    ' The station match is an exact Double comparison of HochWert with XE(I1).
                    If fld.Value = XE(I1) Then
                        For Each fld1 In Rcs.Fields
                            If fld1.Name = "KzLin2" Then
                                ' Rows on the upper line go to YO and ZO, and rows on the lower
                                ' line to YU and ZU; when BGO and BGU are equal, a row lands in
                                ' both lists, because the lower test follows the upper one.
                                If LCase(fld1.Value) = LCase(BGO(I1)) Then
                                    T = T + 1
                                    RO = T
                                    For Each fld2 In Rcs.Fields
                                        If fld2.Name = "RechtsWert" Then
                                            YO(T) = fld2.Value
                                            WertFld234 = WertFld234 + 1
                                        End If
                                        If fld2.Name = "Höhe" Then
                                            ZO(T) = fld2.Value
                                            WertFld234 = WertFld234 + 1
                                        End If
                                        If WertFld234 = 2 Then
                                            WertFld234 = 0
                                            GoTo weiter
                                        End If
                                    Next fld2
                                End If
weiter:
                                If LCase(fld1.Value) = LCase(BGU(I1)) Then
                                    T3 = T3 + 1
                                    RU = T3
                                    For Each fld2 In Rcs.Fields
                                        If fld2.Name = "RechtsWert" Then
                                            YU(T3) = fld2.Value
                                            WertFld234 = WertFld234 + 1
                                        End If
                                        If fld2.Name = "Höhe" Then
                                            ZU(T3) = fld2.Value
                                            WertFld234 = WertFld234 + 1
                                        End If
                                        If WertFld234 = 2 Then
                                            WertFld234 = 0
                                            GoTo weiter1
                                        End If
                                    Next fld2
                                End If
                                Exit For
                            End If
                        Next fld1
                        Exit For
                    End If
                    ' Leaves the field loop right after the HochWert column, whether it matched or
                    ' not.
                    Exit For
                End If
            Next fld
weiter1:    If I3 = Nzeil Then Exit For
            Rcs.MoveNext()
        Next I3
        Rcs.Close()

        ' Scales metres by 1000 and floors; the upper points also become the first RO outline
        ' points.
        For J = 1 To RO
            YO(J) = YO(J) * 1000
            YO(J) = Int(YO(J))
            YE(J) = YO(J)
            ZO(J) = ZO(J) * 1000
            ZO(J) = Int(ZO(J))
            ZE(J) = ZO(J)
        Next J

        For J = 1 To RU
            YU(J) = YU(J) * 1000
            YU(J) = Int(YU(J))
            ZU(J) = ZU(J) * 1000
            ZU(J) = Int(ZU(J))
        Next J

        ' Appends the lower points in reverse; with RO = 3 and RU = 2, YE becomes O1, O2, O3, U2,
        ' U1.
        T3 = 0
        For J1 = RU To 1 Step -1
            T3 = T3 + 1
            YE(RO + T3) = YU(J1)
            ZE(RO + T3) = ZU(J1)
        Next J1

        RE1 = RO + RU

        ' Closes the outline: when the last joined point already equals the first, RE stays RO +
        ' RU; otherwise the first point is repeated at RE1 + 1.
        If YE(1) = YE(RE1) And ZE(1) = ZE(RE1) Then
            RE = RE1
        Else
            RE = RE1 + 1
            YE(RE) = YE(1)
            ZE(RE) = ZE(1)
        End If

        ' Same sign and padding rule at seven characters: -2500 prints as two spaces and -2500,
        ' and 50 as three spaces and 0050.
        For I = 1 To RE
            S1 = Str(YE(I))
            S1 = Trim(S1)
            If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
            ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                S1 = myRight("0000" & S1, 4)
            End If
            S1 = myRight("          " & S1, 7)
            SY(I) = S1
            S1 = ""
            S1 = Str(ZE(I))
            S1 = Trim(S1)
            If myLeft(S1, 1) = "-" And Len(S1) < 5 And Len(S1) > 0 Then
                S1 = "-" & myRight("0000" & myRight(S1, Len(S1) - 1), 4)
            ElseIf Len(S1) < 4 And Len(S1) > 0 Then
                S1 = myRight("0000" & S1, 4)
            End If
            S1 = myRight("          " & S1, 7)
            SZ(I) = S1
            S1 = ""
        Next I

    End Sub

End Module
