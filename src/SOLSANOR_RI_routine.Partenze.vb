' Builds one XML request listing the guests who checked out within a date range and a room range,
' then sends it through InvioPost. InvioPartenze first reads connection values and room bounds
' from a setup file chosen per structure. It then counts the matching records in two Access
' database files to size the progress bar. Next it walks both files again with the same query and
' order, appending one Ospite element per record to the module-level StrXML. The setup values read
' at the start feed the query, the XML header and the final send, so that read must succeed before
' anything else runs.
Partial Module SOLSANOR_RI_routine

    ''' <summary>
    ''' DataR1 and DataR2 must use a DD/MM/YYYY layout, because the Mid calls below take the year
    ''' from position 7 and the month from position 4.
    ''' </summary>
    Public Sub InvioPartenze(DataR1 As String, DataR2 As String)
        ' The match against the placeholder text is exact, so any other selection goes on to the
        ' setup-file lookup.
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", vbOKOnly + vbCritical, "Lettura strutture")
            Exit Sub
        End If

        ' The setup file is picked by the number in the first three characters of the selection,
        ' e.g. "012 ..." gives Val 12 and "SOLSANOR_RI_Setup12.txt".
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" + Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)).ToString + ".txt") > "" Then
            ' The nine lines are read by position, so the file must hold UrlID, IdSH, PwdSH,
            ' IdCli, PwdCli, CodComune, NomeStr, Cam1 and Cam2 in exactly this order. A file with
            ' fewer lines makes LineInput throw.
            nf = FreeFile()
            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" + Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)).ToString + ".txt", OpenMode.Input)
            UrlID = LineInput(nf)
            IdSH = LineInput(nf)
            PwdSH = LineInput(nf)
            IdCli = LineInput(nf)
            PwdCli = LineInput(nf)
            CodComune = LineInput(nf)
            NomeStr = LineInput(nf)
            Cam1 = LineInput(nf)
            Cam2 = LineInput(nf)
            FileClose(nf)
        Else
            ' When the setup file is absent, nothing is queried and nothing is sent.
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" + Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)).ToString + ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", vbOKOnly + vbCritical, "Errore setup")
            Exit Sub
        End If

        Dim Db As DAO.Database
        Dim Rs As DAO.Recordset

        ' Reorders DD/MM/YYYY into YYYYMMDD, so "DD/MM/YYYY" becomes "YYYYMMDD". Plain text
        ' comparison of the stored DataPartenzaReale strings then follows calendar order.
        Dim DataIniRic1 As String = Mid(DataR1, 7, 4) + Mid(DataR1, 4, 2) + Mid(DataR1, 1, 2)
        Dim DataIniRic2 As String = Mid(DataR2, 7, 4) + Mid(DataR2, 4, 2) + Mid(DataR2, 1, 2)
        Dim GGPres As Integer

        SOLSANOR_RiceistatDT.PB1.Minimum = 0
        SOLSANOR_RiceistatDT.PB1.Value = 0

        ' This first pass only counts rows. Environ("SHDATI") is joined directly to the file name,
        ' so the variable must already end with a path separator.
        Db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") + "Scheda_Cliente.mdb")
        ' Both bounds are inclusive. NumeroCamera is compared as text, so a range from "1" to "5"
        ' also takes in "10". Each single quote is doubled so the values stay inside their SQL
        ' literals.
        Rs = Db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1" + _
                              " and Partito = 'S' and DataPartenzaReale >= '" + Replace(DataIniRic1, "'", "''") + "' and DataPartenzaReale <= '" + Replace(DataIniRic2, "'", "''") + "'" + _
                              " and NumeroCamera >= '" + Replace(Cam1, "'", "''") + "' and NumeroCamera <= '" + Replace(Cam2, "'", "''") + "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)

        ' Moving to the first and then the last match makes RecordCount report the whole dynaset
        ' rather than only the rows visited so far. With no rows, both finds fail and the count
        ' stays 0.
        Rs.FindFirst("NumeroHotel = 1")
        Rs.FindLast("NumeroHotel = 1")
        Dim ric As Integer = Rs.RecordCount
        Db.Close()

        ' The same filter runs against the second database file, and its count is added, so the
        ' bar's maximum covers both passes below.
        Db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") + "SchedaStoricoClienti.mdb")
        Rs = Db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1" + _
                              " and Partito = 'S' and DataPartenzaReale >= '" + Replace(DataIniRic1, "'", "''") + "' and DataPartenzaReale <= '" + Replace(DataIniRic2, "'", "''") + "'" + _
                              " and NumeroCamera >= '" + Replace(Cam1, "'", "''") + "' and NumeroCamera <= '" + Replace(Cam2, "'", "''") + "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)

        Rs.FindFirst("NumeroHotel = 1")
        Rs.FindLast("NumeroHotel = 1")
        ric = ric + Rs.RecordCount
        Db.Close()

        ' If both counts are 0, the maximum is 0 and neither loop runs, so the request holds only
        ' the header and the closing tags.
        SOLSANOR_RiceistatDT.PB1.Maximum = ric

        Dim contatore As Integer = 0
        SOLSANOR_RiceistatDT.Label4.Text = contatore.ToString + " di " + ric.ToString

        ' CodiciTassa runs once, before either loop, and the loops compare each record against
        ' TipoTassa and use ggTassa and ValTassa.
        CodiciTassa()
        ' StrXML is assigned here, not appended to, so text left from an earlier call is
        ' discarded. IdSH and PwdSH fill the Type 4 source, IdCli and PwdCli fill the Type 10
        ' source, and IdCli is repeated as CodiceEsercizio.
        StrXML = "<?xml version=" + Chr(34) + "1.0" + Chr(34) + " encoding=" + Chr(34) + "UTF-8" + Chr(34) + "?>" + vbCrLf +
                        "<MTO_SchedineRQ xmlns:xs=" + Chr(34) + "http://www.w3.org/2001/XMLSchema" + Chr(34) + " xmlns:xsi=" + Chr(34) + "http://www.w3.org/2001/XMLSchema-instance" + Chr(34) + " xsi:schemaLocation=" + Chr(34) + "http://ws.webci.it/webci.xsd" + Chr(34) + " Version=" + Chr(34) + "1.0" + Chr(34) + " PrimaryLangID=" + Chr(34) + "it" + Chr(34) + ">" + vbCrLf +
                        "<POS>" + vbCrLf +
                        " <Source>" + vbCrLf +
                        "  <RequestorID Type = " + Chr(34) + "4" + Chr(34) + " ID = " + Chr(34) + IdSH + Chr(34) + " MessagePassword = " + Chr(34) + PwdSH + Chr(34) + "/>" + vbCrLf +
                        " </Source>" + vbCrLf +
                        " <Source>" + vbCrLf +
                        "  <RequestorID Type = " + Chr(34) + "10" + Chr(34) + " ID = " + Chr(34) + IdCli + Chr(34) + " MessagePassword = " + Chr(34) + PwdCli + Chr(34) + "/>" + vbCrLf +
                        " </Source>" + vbCrLf +
                        "</POS>" + vbCrLf +
                        "<Aggiornamento CodiceEsercizio = " + Chr(34) + IdCli + Chr(34) + " >" + vbCrLf

        ' The query is reopened so rows can be emitted in NumeroCamera, then NumeroProgressivo,
        ' order; that order sets the order of the Ospite elements.
        Db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") + "Scheda_Cliente.mdb")
        Rs = Db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1" + _
                    " and Partito = 'S' and DataPartenzaReale >= '" + Replace(DataIniRic1, "'", "''") + "' and DataPartenzaReale <= '" + Replace(DataIniRic2, "'", "''") + "'" + _
                    " and NumeroCamera >= '" + Replace(Cam1, "'", "''") + "' and NumeroCamera <= '" + Replace(Cam2, "'", "''") + "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)

        ' Every row already satisfies NumeroHotel = 1, so FindFirst and FindNext visit each row
        ' once, and NoMatch turns true after the last row.
        Rs.FindFirst("NumeroHotel = 1")
        Do Until Rs.NoMatch

            ' The counter keeps running across both loops, so the label ends at "ric di ric" when
            ' the counts match. The Refresh calls repaint the controls while the loop holds the UI
            ' thread.
            contatore = contatore + 1
            SOLSANOR_RiceistatDT.PB1.Value = contatore
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = contatore.ToString + " di " + ric.ToString
            SOLSANOR_RiceistatDT.Label4.Refresh()

            ' IdCliente receives NumeroProgressivo and characters 3 and 4 of DataArrivo, which in
            ' YYYYMMDD are the last two digits of the year. Stored YYYYMMDD dates are rewritten as
            ' YYYY-MM-DD.
            StrXML &= "<Ospite Id = " + Chr(34) + IdCliente(Rs.Fields("NumeroProgressivo").Value, Mid(Rs.Fields("DataArrivo").Value, 3, 2)) + Chr(34) + " IdCamera=" + Chr(34) & Rs.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" &
                            Chr(34) & TipoAll(Rs) & Chr(34) & ">" & vbCrLf &
                        "  <DataDiArrivo>" & Mid(Rs.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(Rs.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(Rs.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf &
                        "  <DataDiPartenza>" & Mid(Rs.Fields("DataPartenzaReale").Value, 1, 4) & "-" & Mid(Rs.Fields("DataPartenzaReale").Value, 5, 2) & "-" & Mid(Rs.Fields("DataPartenzaReale").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf &
                        "  <Provenienza>" & vbCrLf
            ' Only a Stato of exactly "I" produces the Italia form, built from Residenza and
            ' Provincia. Any other value, empty included, is passed to CodStato for the Estero
            ' form.
            If Rs.Fields("Stato").Value = "I" Then
                StrXML += "    <Italia CodiceComune = " + Chr(34) + CodComune1(Rs.Fields("Residenza").Value) + Chr(34) + " Provincia=" + Chr(34) + CodProv(Rs.Fields("Provincia").Value) + Chr(34) + " Stato=" + Chr(34) + "100000100" + Chr(34) + "/>" + vbCrLf
            Else
                StrXML += "    <Estero Stato=" + Chr(34) + CodStato(Rs.Fields("Stato").Value) + Chr(34) + "/>" + vbCrLf
            End If

            StrXML += "  </Provenienza>" + vbCrLf
            ' Only "M" maps to 1, and every other value, including an empty one, is sent as 2.
            If Rs.Fields("Sesso").Value = "M" Then
                StrXML += "  <Sesso>1</Sesso>" + vbCrLf
            Else
                StrXML += "  <Sesso>2</Sesso>" + vbCrLf
            End If

            StrXML += "  <DataDiNascita>" + Mid(Rs.Fields("DataNascita").Value, 1, 4) + "-" + Mid(Rs.Fields("DataNascita").Value, 5, 2) + "-" + Mid(Rs.Fields("DataNascita").Value, 7, 2) + "</DataDiNascita>" + vbCrLf +
                        "  <Nascita>" + vbCrLf
            ' LuogoNascita is a single field. When its last two characters are " I", Cognome parts
            ' 3 and 2 feed CodComune1 and CodProv; otherwise part 3 goes to CodStato1.
            If Right(Rs.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                StrXML += "    <Italia CodiceComune = " + Chr(34) + CodComune1(Cognome(Rs.Fields("LuogoNascita").Value, 3)) + Chr(34) + " Provincia=" + Chr(34) + CodProv(Cognome(Rs.Fields("LuogoNascita").Value, 2)) + Chr(34) + " Stato=" + Chr(34) + "100000100" + Chr(34) + "/>" + vbCrLf
            Else
                StrXML += "    <Estero Stato=" + Chr(34) + CodStato1(Cognome(Rs.Fields("LuogoNascita").Value, 3)) + Chr(34) + "/>" + vbCrLf
            End If

            ' Cittadinanza comes from Nazione through CodStato. The three statistical elements are
            ' always sent empty.
            StrXML += "  </Nascita>" + vbCrLf +
                        "  <Cittadinanza Stato = " + Chr(34) + CodStato(Rs.Fields("Nazione").Value) + Chr(34) + " />" + vbCrLf +
                        "  <CampiStatistici>" + vbCrLf +
                        "    <TipoTurismo></TipoTurismo>" + vbCrLf +
                        "    <MezzoDiTrasporto></MezzoDiTrasporto>" + vbCrLf +
                        "    <TipoPrenotazione></TipoPrenotazione>" + vbCrLf +
                        "  </CampiStatistici>" + vbCrLf +
                        "  <ImpostaDiSoggiorno>" + vbCrLf

            ' Each YYYYMMDD value is turned into YYYY/MM/DD before DateDiff counts whole days. For
            ' example, arriving on the 10th and leaving on the 13th of the same month gives 3
            ' nights.
            GGPres = DateDiff("d", Mid(Rs.Fields("DataArrivo").Value, 1, 4) + "/" + Mid(Rs.Fields("DataArrivo").Value, 5, 2) + "/" + Mid(Rs.Fields("DataArrivo").Value, 7, 2),
                                    Mid(Rs.Fields("DataPartenzaReale").Value, 1, 4) + "/" + Mid(Rs.Fields("DataPartenzaReale").Value, 5, 2) + "/" + Mid(Rs.Fields("DataPartenzaReale").Value, 7, 2))

            ' Records whose CodIDS equals TipoTassa carry ValTassa with two decimals and an empty
            ' code, and their nights are capped at ggTassa; for example, 5 nights with ggTassa 3
            ' gives 3. Other records send CodTassa of their CodIDS, a 0.00 unit value and the
            ' uncapped nights.
            If Rs.Fields("CodIDS").Value = TipoTassa Then

                If GGPres > ggTassa Then
                    GGPres = ggTassa
                End If

                StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" + vbCrLf +
                                "    <ValoreImpostaUnitaria>" + Format(ValTassa, "0.00") + "</ValoreImpostaUnitaria>" + vbCrLf +
                                "    <NottiImponibili>" + GGPres.ToString + "</NottiImponibili>" + vbCrLf +
                                "  </ImpostaDiSoggiorno>" + vbCrLf +
                                "</Ospite>" + vbCrLf
            Else
                StrXML += "    <CodiceImpostaSoggiorno>" + CodTassa(Rs.Fields("CodIDS").Value) + "</CodiceImpostaSoggiorno>" + vbCrLf +
                                "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" + vbCrLf +
                                "    <NottiImponibili>" + GGPres.ToString + "</NottiImponibili>" + vbCrLf +
                                "  </ImpostaDiSoggiorno>" + vbCrLf +
                                "</Ospite>" + vbCrLf
            End If
            ' Without this step the loop would never reach NoMatch and would repeat the same row.
            Rs.FindNext("NumeroHotel = 1")
        Loop
        Db.Close()

        ' The second database file is processed exactly like the first, continuing from the
        ' current counter value.
        Db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") + "SchedaStoricoClienti.mdb")
        Rs = Db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1" + _
                    " and Partito = 'S' and DataPartenzaReale >= '" + Replace(DataIniRic1, "'", "''") + "' and DataPartenzaReale <= '" + Replace(DataIniRic2, "'", "''") + "'" + _
                    " and NumeroCamera >= '" + Replace(Cam1, "'", "''") + "' and NumeroCamera <= '" + Replace(Cam2, "'", "''") + "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)

        Rs.FindFirst("NumeroHotel = 1")
        Do Until Rs.NoMatch

            contatore = contatore + 1
            SOLSANOR_RiceistatDT.PB1.Value = contatore
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = contatore.ToString + " di " + ric.ToString
            SOLSANOR_RiceistatDT.Label4.Refresh()

            ' This body duplicates the first loop, so any change to the Ospite layout has to be
            ' made in both loops, or the two files will produce different XML.
            StrXML &= "<Ospite Id = " + Chr(34) + IdCliente(Rs.Fields("NumeroProgressivo").Value, Mid(Rs.Fields("DataArrivo").Value, 3, 2)) + Chr(34) + " IdCamera=" + Chr(34) & Rs.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" &
                            Chr(34) & TipoAll(Rs) & Chr(34) & ">" & vbCrLf &
                        "  <DataDiArrivo>" & Mid(Rs.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(Rs.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(Rs.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf &
                        "  <DataDiPartenza>" & Mid(Rs.Fields("DataPartenzaReale").Value, 1, 4) & "-" & Mid(Rs.Fields("DataPartenzaReale").Value, 5, 2) & "-" & Mid(Rs.Fields("DataPartenzaReale").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf &
                        "  <Provenienza>" & vbCrLf
            ' The same Stato rule applies here: only "I" selects Italia.
            If Rs.Fields("Stato").Value = "I" Then
                StrXML += "    <Italia CodiceComune = " + Chr(34) + CodComune1(Rs.Fields("Residenza").Value) + Chr(34) + " Provincia=" + Chr(34) + CodProv(Rs.Fields("Provincia").Value) + Chr(34) + " Stato=" + Chr(34) + "100000100" + Chr(34) + "/>" + vbCrLf
            Else
                StrXML += "    <Estero Stato=" + Chr(34) + CodStato(Rs.Fields("Stato").Value) + Chr(34) + "/>" + vbCrLf
            End If

            StrXML += "  </Provenienza>" + vbCrLf
            If Rs.Fields("Sesso").Value = "M" Then
                StrXML += "  <Sesso>1</Sesso>" + vbCrLf
            Else
                StrXML += "  <Sesso>2</Sesso>" + vbCrLf
            End If

            StrXML += "  <DataDiNascita>" + Mid(Rs.Fields("DataNascita").Value, 1, 4) + "-" + Mid(Rs.Fields("DataNascita").Value, 5, 2) + "-" + Mid(Rs.Fields("DataNascita").Value, 7, 2) + "</DataDiNascita>" + vbCrLf +
                        "  <Nascita>" + vbCrLf
            ' The same " I" suffix test on LuogoNascita chooses between the Italian and foreign
            ' birthplace forms.
            If Right(Rs.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                StrXML += "    <Italia CodiceComune = " + Chr(34) + CodComune1(Cognome(Rs.Fields("LuogoNascita").Value, 3)) + Chr(34) + " Provincia=" + Chr(34) + CodProv(Cognome(Rs.Fields("LuogoNascita").Value, 2)) + Chr(34) + " Stato=" + Chr(34) + "100000100" + Chr(34) + "/>" + vbCrLf
            Else
                StrXML += "    <Estero Stato=" + Chr(34) + CodStato1(Cognome(Rs.Fields("LuogoNascita").Value, 3)) + Chr(34) + "/>" + vbCrLf
            End If

            StrXML += "  </Nascita>" + vbCrLf +
                        "  <Cittadinanza Stato = " + Chr(34) + CodStato(Rs.Fields("Nazione").Value) + Chr(34) + " />" + vbCrLf +
                        "  <CampiStatistici>" + vbCrLf +
                        "    <TipoTurismo></TipoTurismo>" + vbCrLf +
                        "    <MezzoDiTrasporto></MezzoDiTrasporto>" + vbCrLf +
                        "    <TipoPrenotazione></TipoPrenotazione>" + vbCrLf +
                        "  </CampiStatistici>" + vbCrLf +
                        "  <ImpostaDiSoggiorno>" + vbCrLf

            ' Nights are computed the same way as in the first loop, before the tax branch caps
            ' them.
            GGPres = DateDiff("d", Mid(Rs.Fields("DataArrivo").Value, 1, 4) + "/" + Mid(Rs.Fields("DataArrivo").Value, 5, 2) + "/" + Mid(Rs.Fields("DataArrivo").Value, 7, 2),
                                    Mid(Rs.Fields("DataPartenzaReale").Value, 1, 4) + "/" + Mid(Rs.Fields("DataPartenzaReale").Value, 5, 2) + "/" + Mid(Rs.Fields("DataPartenzaReale").Value, 7, 2))

            ' The same rule applies: only CodIDS equal to TipoTassa gets ValTassa and the ggTassa
            ' cap.
            If Rs.Fields("CodIDS").Value = TipoTassa Then

                If GGPres > ggTassa Then
                    GGPres = ggTassa
                End If

                StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" + vbCrLf +
                                "    <ValoreImpostaUnitaria>" + Format(ValTassa, "0.00") + "</ValoreImpostaUnitaria>" + vbCrLf +
                                "    <NottiImponibili>" + GGPres.ToString + "</NottiImponibili>" + vbCrLf +
                                "  </ImpostaDiSoggiorno>" + vbCrLf +
                                "</Ospite>" + vbCrLf
            Else
                StrXML += "    <CodiceImpostaSoggiorno>" + CodTassa(Rs.Fields("CodIDS").Value) + "</CodiceImpostaSoggiorno>" + vbCrLf +
                                "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" + vbCrLf +
                                "    <NottiImponibili>" + GGPres.ToString + "</NottiImponibili>" + vbCrLf +
                                "  </ImpostaDiSoggiorno>" + vbCrLf +
                                "</Ospite>" + vbCrLf
            End If
            Rs.FindNext("NumeroHotel = 1")
        Loop
        Db.Close()

        ' The root elements are closed only after both loops, then the finished document goes to
        ' InvioPost together with UrlID from the setup file and the label "InvioPartenze".
        StrXML += "</Aggiornamento>" + vbCrLf + _
                  "</MTO_SchedineRQ>"

        InvioPost(StrXML, UrlID, "InvioPartenze")

    End Sub


End Module
