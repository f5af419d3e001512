' Builds one XML request listing the guests who arrived between two dates in a chosen room range,
' and posts it through InvioPost. InvioArrivi first reads connection and filter values from a
' setup file chosen by the selected structure. It then counts matching guests in the current store
' Scheda_Cliente.mdb and the history store SchedaStoricoClienti.mdb to size the progress bar.
' Output comes from four passes in a fixed order: heads with their members from the current store,
' standalone guests from the current store, and the same two passes over the history store. Every
' guest becomes an Ospite element built with the same field mapping, appended to StrXML, which is
' not declared here.
Imports DAO

Partial Module SOLSANOR_RI_routine

    ''' <summary>
    ''' DataR1 and DataR2 are read as dd/mm/yyyy text and bound DataArrivo inclusively at both ends.
    ''' Problems are reported only through message boxes, and the method returns before any database
    ''' is opened when no structure is chosen or its setup file is absent.
    ''' </summary>
    Public Sub InvioArrivi(ByVal DataR1 As String, ByVal DataR2 As String)
        Dim DB2 As Database
        Dim RecCli As Recordset
        Dim RecCapo As Recordset

        ' The "<nessuna>" entry means no structure is chosen, and without one there is no setup
        ' file number to build from the combo text.
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        Else
            ' The setup file name uses Val of the first three characters of the combo text, so
            ' leading zeros are dropped: "007 …" gives Val("007") = 7 and the file
            ' SOLSANOR_RI_Setup7.txt.
            If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") > "" Then
                ' The setup file must hold at least nine lines in exactly this order: post URL,
                ' the two pairs of requestor ID and password, the commune code, the structure
                ' name, and the lower and upper room bounds. These values go into variables
                ' declared outside this method, so later code and InvioPost see them.
                nf = FreeFile()
                FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)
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
                ' The message shows the same computed file name that Dir looked for, so the user
                ' sees which numbered file is expected.
                MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
                Exit Sub
            End If
        End If

        ' Rearranges dd/mm/yyyy into yyyymmdd so the text comparison with DataArrivo matches date
        ' order: "05/03/2024" becomes "20240305". Input in any other layout yields a wrong key
        ' rather than an error.
        Dim DR1 As String = Replace(Mid(DataR1, 7, 4) & Mid(DataR1, 4, 2) & Mid(DataR1, 1, 2), "'", "''")
        Dim DR2 As String = Replace(Mid(DataR2, 7, 4) & Mid(DataR2, 4, 2) & Mid(DataR2, 1, 2), "'", "''")
        ' Single quotes are doubled so the room bounds from the setup file stay inside the quoted
        ' SQL literals. NumeroCamera is compared as text, so with bounds "1" and "20" a room "100"
        ' also passes, because "100" sorts before "20".
        Dim SqlCam1 As String = Replace(Cam1, "'", "''")
        Dim SqlCam2 As String = Replace(Cam2, "'", "''")

        ' The bar restarts at zero on every call; Maximum is set only after both stores are
        ' counted.
        SOLSANOR_RiceistatDT.PB1.Minimum = 0
        SOLSANOR_RiceistatDT.PB1.Value = 0

        ' SHDATI is concatenated directly with the file name, so the environment value must
        ' already end with a path separator. This first query applies the full filter except the
        ' head or standalone split, so it counts every guest in range in the current store.
        DB2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "Scheda_Cliente.mdb")
        RecCli = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
        ' On a DAO dynaset RecordCount reflects only the rows visited so far. Moving to the last
        ' row makes the count complete before it is read.
        RecCli.FindFirst("NumeroHotel = 1")
        RecCli.FindLast("NumeroHotel = 1")
        Dim ii As Integer
        Dim NumCli As Integer = RecCli.RecordCount
        ' The count is captured into NumCli before the database is closed, because the recordset
        ' cannot be read after its database closes.
        DB2.Close()
        ' The history store is counted with the identical query, so NumCli is the total of both
        ' stores for the same dates and rooms.
        DB2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SchedaStoricoClienti.mdb")
        RecCli = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
        RecCli.FindFirst("NumeroHotel = 1")
        RecCli.FindLast("NumeroHotel = 1")
        NumCli += RecCli.RecordCount
        DB2.Close()
        ' inum rises by one for every Ospite written across all four passes and is shown against
        ' this total in Label4.
        SOLSANOR_RiceistatDT.PB1.Maximum = NumCli
        Dim inum As Integer = 0
        SOLSANOR_RiceistatDT.Label4.Text = inum & " di " & NumCli

        ' CodiciTassa runs once before any guest is processed. The TipoTassa, ggTassa and ValTassa
        ' values compared later are not declared in this method.
        CodiciTassa()

        ' Assigning with = rather than += discards whatever an earlier call left in StrXML, so
        ' each call posts only its own request.
        StrXML = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>" & vbCrLf
        StrXML += "<MTO_SchedineRQ xmlns:xs=" & Chr(34) & "http://www.w3.org/2001/XMLSchema" & Chr(34) & " xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xsi:schemaLocation=" & Chr(34) & "http://ws.webci.it/webci.xsd" & Chr(34) & " Version=" & Chr(34) & "1.0" & Chr(34) & " PrimaryLangID=" & Chr(34) & "it" & Chr(34) & ">" & vbCrLf
        StrXML += "<POS>" & vbCrLf
        StrXML += " <Source>" & vbCrLf
        ' Two Source blocks carry two credential pairs from the setup file: IdSH and PwdSH with
        ' Type 4, then IdCli and PwdCli with Type 10.
        StrXML += "  <RequestorID Type = " & Chr(34) & "4" & Chr(34) & " ID = " & Chr(34) & IdSH & Chr(34) & " MessagePassword = " & Chr(34) & PwdSH & Chr(34) & "/>" & vbCrLf
        StrXML += " </Source>" & vbCrLf
        StrXML += " <Source>" & vbCrLf
        StrXML += "  <RequestorID Type = " & Chr(34) & "10" & Chr(34) & " ID = " & Chr(34) & IdCli & Chr(34) & " MessagePassword = " & Chr(34) & PwdCli & Chr(34) & "/>" & vbCrLf
        StrXML += " </Source>" & vbCrLf
        StrXML += "</POS>" & vbCrLf
        ' IdCli serves twice, as the second requestor ID and as CodiceEsercizio on the element
        ' that wraps every guest.
        StrXML += "<InserimentoAlloggiati CodiceEsercizio = " & Chr(34) & IdCli & Chr(34) & " >" & vbCrLf

        Dim df As Integer
        ' First pass: only rows flagged 'S' as CapoFamiglia or CapoGruppo, in room then
        ' progressive order, so each head opens its own Gruppo.
        DB2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "Scheda_Cliente.mdb")
        RecCli = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and (CapoFamiglia = 'S' or CapoGruppo = 'S') Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
        RecCli.FindFirst("NumeroHotel = 1")
        ' Every row of the query already has NumeroHotel = 1, so FindFirst and FindNext with that
        ' criterion walk all rows in order. NoMatch turns true after the last one, and also at
        ' once on an empty result.
        Do Until RecCli.NoMatch

            ' The loop runs on the UI thread without yielding, so the explicit Refresh calls are
            ' what make the bar and counter repaint during a long run.
            inum += 1
            SOLSANOR_RiceistatDT.PB1.Value = inum
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = inum & " di " & NumCli
            SOLSANOR_RiceistatDT.Label4.Refresh()

            ' The group id is the head's IdCliente value with a literal "0" appended. The second
            ' argument is the two-digit year from DataArrivo: "20240305" gives "24".
            StrXML += "<Gruppo IdGruppo=" & Chr(34) & IdCliente(RecCli.Fields("NumeroProgressivo").Value, Mid(RecCli.Fields("DataArrivo").Value, 3, 2)) & "0" & Chr(34) & ">" & vbCrLf
            ' The same IdCliente call without the appended zero becomes the head's own Ospite Id,
            ' so group id and guest id differ only by that trailing digit.
            StrXML += "<Ospite Id = " & Chr(34) & IdCliente(RecCli.Fields("NumeroProgressivo").Value, Mid(RecCli.Fields("DataArrivo").Value, 3, 2)) & Chr(34) & " IdCamera=" & Chr(34) & RecCli.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" & Chr(34) & TipoAll(RecCli) & Chr(34) & ">" & vbCrLf
            ' DataArrivo is stored as yyyymmdd text and re-sliced into yyyy-mm-dd: "20240305"
            ' gives "2024-03-05".
            StrXML += "  <DataDiArrivo>" & Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf
            StrXML += "  <DataDiPartenza>" & Mid(RecCli.Fields("DataPartenza").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataPartenza").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataPartenza").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf
            StrXML += "  <Provenienza>" & vbCrLf
            ' Only Stato exactly "I" takes the Italia form, with commune and province looked up
            ' from Residenza and Provincia and a fixed Stato attribute. Any other value, including
            ' empty, goes through CodStato into the Estero form.
            If RecCli.Fields("Stato").Value = "I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(RecCli.Fields("Residenza").Value) & Chr(34) & " Provincia=" & Chr(34) & CodProv(RecCli.Fields("Provincia").Value) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato(RecCli.Fields("Stato").Value) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Provenienza>" & vbCrLf
            ' Sex is written as 1 only for "M"; every other value, including empty or lowercase,
            ' is written as 2.
            If RecCli.Fields("Sesso").Value = "M" Then
                StrXML += "  <Sesso>1</Sesso>" & vbCrLf
            Else
                StrXML += "  <Sesso>2</Sesso>" & vbCrLf
            End If
            StrXML += "  <DataDiNascita>" & Mid(RecCli.Fields("DataNascita").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataNascita").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataNascita").Value, 7, 2) & "</DataDiNascita>" & vbCrLf
            StrXML += "  <Nascita>" & vbCrLf
            ' The birthplace counts as Italian only when LuogoNascita ends with a space followed
            ' by "I". Cognome is then called with 3 for the commune lookup and with 2 for the
            ' province lookup. Foreign birthplaces go through CodStato1, not CodStato.
            If Right(RecCli.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & " Provincia=" & Chr(34) & CodProv(Cognome(RecCli.Fields("LuogoNascita").Value, 2)) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Nascita>" & vbCrLf
            ' Citizenship comes from Nazione through CodStato. It is independent of both Stato and
            ' the birthplace test above.
            StrXML += "  <Cittadinanza Stato = " & Chr(34) & CodStato(RecCli.Fields("Nazione").Value) & Chr(34) & " />" & vbCrLf
            ' The three statistical elements are always written, and always empty.
            StrXML += "  <CampiStatistici>" & vbCrLf
            StrXML += "    <TipoTurismo></TipoTurismo>" & vbCrLf
            StrXML += "    <MezzoDiTrasporto></MezzoDiTrasporto>" & vbCrLf
            StrXML += "    <TipoPrenotazione></TipoPrenotazione>" & vbCrLf
            StrXML += "  </CampiStatistici>" & vbCrLf

            StrXML += "  <ImpostaDiSoggiorno>" & vbCrLf
            ' Nights are the whole-day difference between arrival and departure rebuilt as
            ' yyyy/mm/dd text for DateDiff: arrival "20240305" and departure "20240310" give 5.
            ' The same day for both gives 0.
            df = DateDiff("d", Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2), Mid(RecCli.Fields("DataPartenza").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataPartenza").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataPartenza").Value, 7, 2))
            ' Guests whose CodIDS equals TipoTassa are taxed: the nights are capped at ggTassa,
            ' the code element stays empty and ValTassa is written with two decimals. If ggTassa
            ' held 3, a 5-night stay would be written as 3.
            If RecCli.Fields("CodIDS").Value = TipoTassa Then
                If df > ggTassa Then
                    df = ggTassa
                End If
                StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>" & Format(ValTassa, "0.00") & "</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            Else
                ' Any other CodIDS is written through CodTassa with a zero unit value, and the
                ' nights are left uncapped.
                StrXML += "    <CodiceImpostaSoggiorno>" & CodTassa(RecCli.Fields("CodIDS").Value) & "</CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            End If


            ' In the current store the head's NumeroProgressivo is used unchanged as the link key
            ' that members carry in CodiceCapoFamiglia or CodiceCapoGruppo.
            ii = RecCli.Fields("NumeroProgressivo").Value
            ' A row flagged 'S' for both CapoFamiglia and CapoGruppo is treated as a family head
            ' only. Its members by CodiceCapoGruppo are not collected here.
            If RecCli.Fields("CapoFamiglia").Value = "S" Then
                ' The member query repeats the date and room filters, so a member outside the room
                ' range or the dates is left out of the group.
                RecCapo = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and CodiceCapoFamiglia = " & ii & " Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
            Else
                RecCapo = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and CodiceCapoGruppo = " & ii & " Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
            End If
            ' The FindFirst criterion repeats filters the SQL already applied, so it lands on the
            ' first member row or sets NoMatch when the head has none.
            If RecCli.Fields("CapoFamiglia").Value = "S" Then
                RecCapo.FindFirst("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoFamiglia = " & ii)
            Else
                RecCapo.FindFirst("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoGruppo = " & ii)
            End If

            ' Members are written inside the head's still-open Gruppo, each as a plain Ospite
            ' without a Gruppo of its own.
            Do Until RecCapo.NoMatch
                inum += 1
                SOLSANOR_RiceistatDT.PB1.Value = inum
                SOLSANOR_RiceistatDT.PB1.Refresh()
                SOLSANOR_RiceistatDT.Label4.Text = inum & " di " & NumCli
                SOLSANOR_RiceistatDT.Label4.Refresh()
                ' Member ids use the member's own progressive number and arrival year, not the
                ' head's.
                StrXML += "<Ospite Id = " & Chr(34) & IdCliente(RecCapo.Fields("NumeroProgressivo").Value, Mid(RecCapo.Fields("DataArrivo").Value, 3, 2)) & Chr(34) & " IdCamera=" & Chr(34) & RecCapo.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" & Chr(34) & TipoAll(RecCapo) & Chr(34) & ">" & vbCrLf
                StrXML += "  <DataDiArrivo>" & Mid(RecCapo.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(RecCapo.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(RecCapo.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf
                StrXML += "  <DataDiPartenza>" & Mid(RecCapo.Fields("DataPartenza").Value, 1, 4) & "-" & Mid(RecCapo.Fields("DataPartenza").Value, 5, 2) & "-" & Mid(RecCapo.Fields("DataPartenza").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf
                StrXML += "  <Provenienza>" & vbCrLf
                If RecCapo.Fields("Stato").Value = "I" Then
                    StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(RecCapo.Fields("Residenza").Value) & Chr(34) & " Provincia=" & Chr(34) & CodProv(RecCapo.Fields("Provincia").Value) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
                Else
                    StrXML += "    <Estero Stato=" & Chr(34) & CodStato(RecCapo.Fields("Stato").Value) & Chr(34) & "/>" & vbCrLf
                End If
                StrXML += "  </Provenienza>" & vbCrLf
                If RecCapo.Fields("Sesso").Value = "M" Then
                    StrXML += "  <Sesso>1</Sesso>" & vbCrLf
                Else
                    StrXML += "  <Sesso>2</Sesso>" & vbCrLf
                End If
                StrXML += "  <DataDiNascita>" & Mid(RecCapo.Fields("DataNascita").Value, 1, 4) & "-" & Mid(RecCapo.Fields("DataNascita").Value, 5, 2) & "-" & Mid(RecCapo.Fields("DataNascita").Value, 7, 2) & "</DataDiNascita>" & vbCrLf
                StrXML += "  <Nascita>" & vbCrLf
                If Right(RecCapo.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                    StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(Cognome(RecCapo.Fields("LuogoNascita").Value, 3)) & Chr(34) & " Provincia=" & Chr(34) & CodProv(Cognome(RecCapo.Fields("LuogoNascita").Value, 2)) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
                Else
                    StrXML += "    <Estero Stato=" & Chr(34) & CodStato1(Cognome(RecCapo.Fields("LuogoNascita").Value, 3)) & Chr(34) & "/>" & vbCrLf
                End If
                StrXML += "  </Nascita>" & vbCrLf
                StrXML += "  <Cittadinanza Stato = " & Chr(34) & CodStato(RecCapo.Fields("Nazione").Value) & Chr(34) & " />" & vbCrLf
                StrXML += "  <CampiStatistici>" & vbCrLf
                StrXML += "    <TipoTurismo></TipoTurismo>" & vbCrLf
                StrXML += "    <MezzoDiTrasporto></MezzoDiTrasporto>" & vbCrLf
                StrXML += "    <TipoPrenotazione></TipoPrenotazione>" & vbCrLf
                StrXML += "  </CampiStatistici>" & vbCrLf

                StrXML += "  <ImpostaDiSoggiorno>" & vbCrLf
                ' The night count and tax rule for members match the head's: cap at ggTassa only
                ' when CodIDS equals TipoTassa.
                df = DateDiff("d", Mid(RecCapo.Fields("DataArrivo").Value, 1, 4) & "/" & Mid(RecCapo.Fields("DataArrivo").Value, 5, 2) & "/" & Mid(RecCapo.Fields("DataArrivo").Value, 7, 2), Mid(RecCapo.Fields("DataPartenza").Value, 1, 4) & "/" & Mid(RecCapo.Fields("DataPartenza").Value, 5, 2) & "/" & Mid(RecCapo.Fields("DataPartenza").Value, 7, 2))
                If RecCapo.Fields("CodIDS").Value = TipoTassa Then
                    If df > ggTassa Then
                        df = ggTassa
                    End If
                    StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" & vbCrLf
                    StrXML += "    <ValoreImpostaUnitaria>" & Format(ValTassa, "0.00") & "</ValoreImpostaUnitaria>" & vbCrLf
                    StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                    StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                    StrXML += "</Ospite>" & vbCrLf
                Else
                    StrXML += "    <CodiceImpostaSoggiorno>" & CodTassa(RecCapo.Fields("CodIDS").Value) & "</CodiceImpostaSoggiorno>" & vbCrLf
                    StrXML += "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" & vbCrLf
                    StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                    StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                    StrXML += "</Ospite>" & vbCrLf
                End If

                ' The choice between the family and group criterion reads the head in RecCli, not
                ' the member. The walk therefore keeps the same link column for every member of
                ' this group.
                If RecCli.Fields("CapoFamiglia").Value = "S" Then
                    RecCapo.FindNext("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoFamiglia = " & ii)
                Else
                    RecCapo.FindNext("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoGruppo = " & ii)
                End If
            Loop
            ' The Gruppo closes after the member walk, so a head with no matching members still
            ' yields a group holding only the head.
            StrXML += "</Gruppo>" & vbCrLf

            ' RecCapo is replaced by a fresh query for the next head, so no member cursor carries
            ' over between groups.
            RecCli.FindNext("NumeroHotel = 1")
        Loop
        ' In DAO, closing the Database also closes the recordsets opened on it, including the last
        ' RecCapo.
        DB2.Close()

        ' Second pass: guests who are neither head ('N' or 'U' in CapoFamiglia, 'N' in CapoGruppo)
        ' and who link to no head (both codes 0).
        DB2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "Scheda_Cliente.mdb")
        RecCli = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and ((CapoFamiglia = 'N' or CapoFamiglia = 'U') and CapoGruppo = 'N' and CodiceCapoGruppo = 0 and CodiceCapoFamiglia = 0) Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
        RecCli.FindFirst("NumeroHotel = 1")
        Do Until RecCli.NoMatch

            inum += 1
            SOLSANOR_RiceistatDT.PB1.Value = inum
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = inum & " di " & NumCli
            SOLSANOR_RiceistatDT.Label4.Refresh()

            ' Standalone guests are written directly under InserimentoAlloggiati, with no Gruppo
            ' wrapper.
            StrXML += "<Ospite Id = " & Chr(34) & IdCliente(RecCli.Fields("NumeroProgressivo").Value, Mid(RecCli.Fields("DataArrivo").Value, 3, 2)) & Chr(34) & " IdCamera=" & Chr(34) & RecCli.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" & Chr(34) & TipoAll(RecCli) & Chr(34) & ">" & vbCrLf
            StrXML += "  <DataDiArrivo>" & Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf
            StrXML += "  <DataDiPartenza>" & Mid(RecCli.Fields("DataPartenza").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataPartenza").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataPartenza").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf
            StrXML += "  <Provenienza>" & vbCrLf
            If RecCli.Fields("Stato").Value = "I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(RecCli.Fields("Residenza").Value) & Chr(34) & " Provincia=" & Chr(34) & CodProv(RecCli.Fields("Provincia").Value) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato(RecCli.Fields("Stato").Value) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Provenienza>" & vbCrLf
            If RecCli.Fields("Sesso").Value = "M" Then
                StrXML += "  <Sesso>1</Sesso>" & vbCrLf
            Else
                StrXML += "  <Sesso>2</Sesso>" & vbCrLf
            End If
            StrXML += "  <DataDiNascita>" & Mid(RecCli.Fields("DataNascita").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataNascita").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataNascita").Value, 7, 2) & "</DataDiNascita>" & vbCrLf
            StrXML += "  <Nascita>" & vbCrLf
            ' Same birthplace rule as for heads: a trailing " I" selects the Italian form.
            If Right(RecCli.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & " Provincia=" & Chr(34) & CodProv(Cognome(RecCli.Fields("LuogoNascita").Value, 2)) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Nascita>" & vbCrLf
            StrXML += "  <Cittadinanza Stato = " & Chr(34) & CodStato(RecCli.Fields("Nazione").Value) & Chr(34) & " />" & vbCrLf
            StrXML += "  <CampiStatistici>" & vbCrLf
            StrXML += "    <TipoTurismo></TipoTurismo>" & vbCrLf
            StrXML += "    <MezzoDiTrasporto></MezzoDiTrasporto>" & vbCrLf
            StrXML += "    <TipoPrenotazione></TipoPrenotazione>" & vbCrLf
            StrXML += "  </CampiStatistici>" & vbCrLf

            StrXML += "  <ImpostaDiSoggiorno>" & vbCrLf
            ' Standalone guests in the current store also use DataPartenza for nights, as in the
            ' first pass.
            df = DateDiff("d", Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2), Mid(RecCli.Fields("DataPartenza").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataPartenza").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataPartenza").Value, 7, 2))
            If RecCli.Fields("CodIDS").Value = TipoTassa Then
                If df > ggTassa Then
                    df = ggTassa
                End If
                StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>" & Format(ValTassa, "0.00") & "</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            Else
                StrXML += "    <CodiceImpostaSoggiorno>" & CodTassa(RecCli.Fields("CodIDS").Value) & "</CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            End If

            ' Advancing by the always-true NumeroHotel criterion visits each standalone row once
            ' before NoMatch ends the pass.
            RecCli.FindNext("NumeroHotel = 1")
        Loop
        ' The current store is fully closed before the history store is opened for the third pass.
        DB2.Close()

        ' Third pass: the same head selection, run on the history store.
        DB2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SchedaStoricoClienti.mdb")
        RecCli = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and (CapoFamiglia = 'S' or CapoGruppo = 'S') Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
        RecCli.FindFirst("NumeroHotel = 1")
        Do Until RecCli.NoMatch
            inum += 1
            SOLSANOR_RiceistatDT.PB1.Value = inum
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = inum & " di " & NumCli
            SOLSANOR_RiceistatDT.Label4.Refresh()

            StrXML += "<Gruppo IdGruppo=" & Chr(34) & IdCliente(RecCli.Fields("NumeroProgressivo").Value, Mid(RecCli.Fields("DataArrivo").Value, 3, 2)) & "0" & Chr(34) & ">" & vbCrLf
            StrXML += "<Ospite Id = " & Chr(34) & IdCliente(RecCli.Fields("NumeroProgressivo").Value, Mid(RecCli.Fields("DataArrivo").Value, 3, 2)) & Chr(34) & " IdCamera=" & Chr(34) & RecCli.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" & Chr(34) & TipoAll(RecCli) & Chr(34) & ">" & vbCrLf
            StrXML += "  <DataDiArrivo>" & Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf
            ' In the history store the departure written is DataPartenzaReale, not DataPartenza.
            StrXML += "  <DataDiPartenza>" & Mid(RecCli.Fields("DataPartenzaReale").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataPartenzaReale").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataPartenzaReale").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf
            StrXML += "  <Provenienza>" & vbCrLf
            If RecCli.Fields("Stato").Value = "I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(RecCli.Fields("Residenza").Value) & Chr(34) & " Provincia=" & Chr(34) & CodProv(RecCli.Fields("Provincia").Value) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato(RecCli.Fields("Stato").Value) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Provenienza>" & vbCrLf
            If RecCli.Fields("Sesso").Value = "M" Then
                StrXML += "  <Sesso>1</Sesso>" & vbCrLf
            Else
                StrXML += "  <Sesso>2</Sesso>" & vbCrLf
            End If
            StrXML += "  <DataDiNascita>" & Mid(RecCli.Fields("DataNascita").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataNascita").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataNascita").Value, 7, 2) & "</DataDiNascita>" & vbCrLf
            StrXML += "  <Nascita>" & vbCrLf
            If Right(RecCli.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & " Provincia=" & Chr(34) & CodProv(Cognome(RecCli.Fields("LuogoNascita").Value, 2)) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Nascita>" & vbCrLf
            StrXML += "  <Cittadinanza Stato = " & Chr(34) & CodStato(RecCli.Fields("Nazione").Value) & Chr(34) & " />" & vbCrLf
            StrXML += "  <CampiStatistici>" & vbCrLf
            StrXML += "    <TipoTurismo></TipoTurismo>" & vbCrLf
            StrXML += "    <MezzoDiTrasporto></MezzoDiTrasporto>" & vbCrLf
            StrXML += "    <TipoPrenotazione></TipoPrenotazione>" & vbCrLf
            StrXML += "  </CampiStatistici>" & vbCrLf

            StrXML += "  <ImpostaDiSoggiorno>" & vbCrLf
            ' Nights here use DataPartenzaReale too, so the tax count follows the recorded actual
            ' departure.
            df = DateDiff("d", Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2), Mid(RecCli.Fields("DataPartenzaReale").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataPartenzaReale").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataPartenzaReale").Value, 7, 2))
            If RecCli.Fields("CodIDS").Value = TipoTassa Then
                If df > ggTassa Then
                    df = ggTassa
                End If
                StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>" & Format(ValTassa, "0.00") & "</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            Else
                StrXML += "    <CodiceImpostaSoggiorno>" & CodTassa(RecCli.Fields("CodIDS").Value) & "</CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            End If

            ' History progressive numbers carry the arrival year times 1000000, while the member
            ' link codes hold the plain number, so the year part is removed first.
            ' NumeroProgressivo 24000123 with DataArrivo "20240305" gives Val("24") = 24, then
            ' 24000123 - 24000000 = 123.
            ii = RecCli.Fields("NumeroProgressivo").Value - (1000000 * Val(Mid(RecCli.Fields("DataArrivo").Value.ToString, 3, 2)))

            ' Members are looked up with the reduced key, but their own Ospite ids below still use
            ' their unreduced NumeroProgressivo through IdCliente.
            If RecCli.Fields("CapoFamiglia").Value = "S" Then
                RecCapo = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and CodiceCapoFamiglia = " & ii & " Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
            Else
                RecCapo = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and CodiceCapoGruppo = " & ii & " Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
            End If
            If RecCli.Fields("CapoFamiglia").Value = "S" Then
                RecCapo.FindFirst("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoFamiglia = " & ii)
            Else
                RecCapo.FindFirst("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoGruppo = " & ii)
            End If

            ' Members from the history store are written inside the history head's Gruppo, in room
            ' then progressive order.
            Do Until RecCapo.NoMatch
                inum += 1
                SOLSANOR_RiceistatDT.PB1.Value = inum
                SOLSANOR_RiceistatDT.PB1.Refresh()
                SOLSANOR_RiceistatDT.Label4.Text = inum & " di " & NumCli
                SOLSANOR_RiceistatDT.Label4.Refresh()
                StrXML += "<Ospite Id = " & Chr(34) & IdCliente(RecCapo.Fields("NumeroProgressivo").Value, Mid(RecCapo.Fields("DataArrivo").Value, 3, 2)) & Chr(34) & " IdCamera=" & Chr(34) & RecCapo.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" & Chr(34) & TipoAll(RecCapo) & Chr(34) & ">" & vbCrLf
                StrXML += "  <DataDiArrivo>" & Mid(RecCapo.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(RecCapo.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(RecCapo.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf
                ' Members in the history store also report DataPartenzaReale as their departure.
                StrXML += "  <DataDiPartenza>" & Mid(RecCapo.Fields("DataPartenzaReale").Value, 1, 4) & "-" & Mid(RecCapo.Fields("DataPartenzaReale").Value, 5, 2) & "-" & Mid(RecCapo.Fields("DataPartenzaReale").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf
                StrXML += "  <Provenienza>" & vbCrLf
                If RecCapo.Fields("Stato").Value = "I" Then
                    StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(RecCapo.Fields("Residenza").Value) & Chr(34) & " Provincia=" & Chr(34) & CodProv(RecCapo.Fields("Provincia").Value) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
                Else
                    StrXML += "    <Estero Stato=" & Chr(34) & CodStato(RecCapo.Fields("Stato").Value) & Chr(34) & "/>" & vbCrLf
                End If
                StrXML += "  </Provenienza>" & vbCrLf
                If RecCapo.Fields("Sesso").Value = "M" Then
                    StrXML += "  <Sesso>1</Sesso>" & vbCrLf
                Else
                    StrXML += "  <Sesso>2</Sesso>" & vbCrLf
                End If
                StrXML += "  <DataDiNascita>" & Mid(RecCapo.Fields("DataNascita").Value, 1, 4) & "-" & Mid(RecCapo.Fields("DataNascita").Value, 5, 2) & "-" & Mid(RecCapo.Fields("DataNascita").Value, 7, 2) & "</DataDiNascita>" & vbCrLf
                StrXML += "  <Nascita>" & vbCrLf
                If Right(RecCapo.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                    StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(Cognome(RecCapo.Fields("LuogoNascita").Value, 3)) & Chr(34) & " Provincia=" & Chr(34) & CodProv(Cognome(RecCapo.Fields("LuogoNascita").Value, 2)) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
                Else
                    StrXML += "    <Estero Stato=" & Chr(34) & CodStato1(Cognome(RecCapo.Fields("LuogoNascita").Value, 3)) & Chr(34) & "/>" & vbCrLf
                End If
                StrXML += "  </Nascita>" & vbCrLf
                StrXML += "  <Cittadinanza Stato = " & Chr(34) & CodStato(RecCapo.Fields("Nazione").Value) & Chr(34) & " />" & vbCrLf
                StrXML += "  <CampiStatistici>" & vbCrLf
                StrXML += "    <TipoTurismo></TipoTurismo>" & vbCrLf
                StrXML += "    <MezzoDiTrasporto></MezzoDiTrasporto>" & vbCrLf
                StrXML += "    <TipoPrenotazione></TipoPrenotazione>" & vbCrLf
                StrXML += "  </CampiStatistici>" & vbCrLf

                StrXML += "  <ImpostaDiSoggiorno>" & vbCrLf
                ' Member nights in the history store come from DataPartenzaReale, with the same
                ' TipoTassa cap.
                df = DateDiff("d", Mid(RecCapo.Fields("DataArrivo").Value, 1, 4) & "/" & Mid(RecCapo.Fields("DataArrivo").Value, 5, 2) & "/" & Mid(RecCapo.Fields("DataArrivo").Value, 7, 2), Mid(RecCapo.Fields("DataPartenzaReale").Value, 1, 4) & "/" & Mid(RecCapo.Fields("DataPartenzaReale").Value, 5, 2) & "/" & Mid(RecCapo.Fields("DataPartenzaReale").Value, 7, 2))
                If RecCapo.Fields("CodIDS").Value = TipoTassa Then
                    If df > ggTassa Then
                        df = ggTassa
                    End If
                    StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" & vbCrLf
                    StrXML += "    <ValoreImpostaUnitaria>" & Format(ValTassa, "0.00") & "</ValoreImpostaUnitaria>" & vbCrLf
                    StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                    StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                    StrXML += "</Ospite>" & vbCrLf
                Else
                    StrXML += "    <CodiceImpostaSoggiorno>" & CodTassa(RecCapo.Fields("CodIDS").Value) & "</CodiceImpostaSoggiorno>" & vbCrLf
                    StrXML += "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" & vbCrLf
                    StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                    StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                    StrXML += "</Ospite>" & vbCrLf
                End If

                ' As in the first pass, the head's flag in RecCli selects which link column the
                ' member walk keeps following.
                If RecCli.Fields("CapoFamiglia").Value = "S" Then
                    RecCapo.FindNext("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoFamiglia = " & ii)
                Else
                    RecCapo.FindNext("NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and CodiceCapoGruppo = " & ii)
                End If
            Loop

            ' Every Gruppo opened in this pass is closed here, after its member walk.
            StrXML += "</Gruppo>" & vbCrLf

            RecCli.FindNext("NumeroHotel = 1")
        Loop
        DB2.Close()


        ' Fourth pass: standalone guests from the history store, with the same filter as the
        ' second pass.
        DB2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SchedaStoricoClienti.mdb")
        RecCli = DB2.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & DR1 & "' and DataArrivo <= '" & DR2 & "' and NumeroCamera >= '" & SqlCam1 & "' and NumeroCamera <= '" & SqlCam2 & "' and ((CapoFamiglia = 'N' or CapoFamiglia = 'U') and CapoGruppo = 'N' and CodiceCapoGruppo = 0 and CodiceCapoFamiglia = 0) Order by NumeroCamera,NumeroProgressivo;", RecordsetTypeEnum.dbOpenDynaset)
        RecCli.FindFirst("NumeroHotel = 1")
        Do Until RecCli.NoMatch

            inum += 1
            SOLSANOR_RiceistatDT.PB1.Value = inum
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = inum & " di " & NumCli
            SOLSANOR_RiceistatDT.Label4.Refresh()

            StrXML += "<Ospite Id = " & Chr(34) & IdCliente(RecCli.Fields("NumeroProgressivo").Value, Mid(RecCli.Fields("DataArrivo").Value, 3, 2)) & Chr(34) & " IdCamera=" & Chr(34) & RecCli.Fields("NumeroCamera").Value & Chr(34) & " TipoAlloggiato=" & Chr(34) & TipoAll(RecCli) & Chr(34) & ">" & vbCrLf
            StrXML += "  <DataDiArrivo>" & Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2) & "</DataDiArrivo>" & vbCrLf
            ' Departure and nights for these guests both come from DataPartenzaReale.
            StrXML += "  <DataDiPartenza>" & Mid(RecCli.Fields("DataPartenzaReale").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataPartenzaReale").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataPartenzaReale").Value, 7, 2) & "</DataDiPartenza>" & vbCrLf
            StrXML += "  <Provenienza>" & vbCrLf
            If RecCli.Fields("Stato").Value = "I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(RecCli.Fields("Residenza").Value) & Chr(34) & " Provincia=" & Chr(34) & CodProv(RecCli.Fields("Provincia").Value) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato(RecCli.Fields("Stato").Value) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Provenienza>" & vbCrLf
            If RecCli.Fields("Sesso").Value = "M" Then
                StrXML += "  <Sesso>1</Sesso>" & vbCrLf
            Else
                StrXML += "  <Sesso>2</Sesso>" & vbCrLf
            End If
            StrXML += "  <DataDiNascita>" & Mid(RecCli.Fields("DataNascita").Value, 1, 4) & "-" & Mid(RecCli.Fields("DataNascita").Value, 5, 2) & "-" & Mid(RecCli.Fields("DataNascita").Value, 7, 2) & "</DataDiNascita>" & vbCrLf
            StrXML += "  <Nascita>" & vbCrLf
            If Right(RecCli.Fields("LuogoNascita").Value.ToString, 2) = " I" Then
                StrXML += "    <Italia CodiceComune = " & Chr(34) & CodComune1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & " Provincia=" & Chr(34) & CodProv(Cognome(RecCli.Fields("LuogoNascita").Value, 2)) & Chr(34) & " Stato=" & Chr(34) & "100000100" & Chr(34) & "/>" & vbCrLf
            Else
                StrXML += "    <Estero Stato=" & Chr(34) & CodStato1(Cognome(RecCli.Fields("LuogoNascita").Value, 3)) & Chr(34) & "/>" & vbCrLf
            End If
            StrXML += "  </Nascita>" & vbCrLf
            StrXML += "  <Cittadinanza Stato = " & Chr(34) & CodStato(RecCli.Fields("Nazione").Value) & Chr(34) & " />" & vbCrLf
            StrXML += "  <CampiStatistici>" & vbCrLf
            StrXML += "    <TipoTurismo></TipoTurismo>" & vbCrLf
            StrXML += "    <MezzoDiTrasporto></MezzoDiTrasporto>" & vbCrLf
            StrXML += "    <TipoPrenotazione></TipoPrenotazione>" & vbCrLf
            StrXML += "  </CampiStatistici>" & vbCrLf

            StrXML += "  <ImpostaDiSoggiorno>" & vbCrLf
            ' With DataPartenzaReale "20240307" and arrival "20240305", DateDiff gives 2 nights.
            df = DateDiff("d", Mid(RecCli.Fields("DataArrivo").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataArrivo").Value, 7, 2), Mid(RecCli.Fields("DataPartenzaReale").Value, 1, 4) & "/" & Mid(RecCli.Fields("DataPartenzaReale").Value, 5, 2) & "/" & Mid(RecCli.Fields("DataPartenzaReale").Value, 7, 2))
            If RecCli.Fields("CodIDS").Value = TipoTassa Then
                If df > ggTassa Then
                    df = ggTassa
                End If
                StrXML += "    <CodiceImpostaSoggiorno></CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>" & Format(ValTassa, "0.00") & "</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            Else
                StrXML += "    <CodiceImpostaSoggiorno>" & CodTassa(RecCli.Fields("CodIDS").Value) & "</CodiceImpostaSoggiorno>" & vbCrLf
                StrXML += "    <ValoreImpostaUnitaria>0.00</ValoreImpostaUnitaria>" & vbCrLf
                StrXML += "    <NottiImponibili>" & df & "</NottiImponibili>" & vbCrLf
                StrXML += "  </ImpostaDiSoggiorno>" & vbCrLf
                StrXML += "</Ospite>" & vbCrLf
            End If

            ' The pass ends once FindNext finds no further standalone row.
            RecCli.FindNext("NumeroHotel = 1")
        Loop
        DB2.Close()


        ' The closing tags are appended even when all four passes wrote no guest, so an empty
        ' range still produces a complete, well-formed request.
        StrXML += "</InserimentoAlloggiati>" & vbCrLf
        StrXML += "</MTO_SchedineRQ>"

        ' The assembled text is posted to the URL read from the first setup line. The third
        ' argument names this routine for InvioPost.
        Call InvioPost(StrXML, UrlID, "InvioArrivi")
    End Sub

End Module
