' Builds XML request messages for a remote service and passes each one to InvioPost, with
' InvioLettura asking for the records in a date range and InvioCancellazione listing records to
' delete. Both methods first read connection settings from a per-structure setup text file into
' module-level variables shared with the rest of the module. The setup file is chosen from the
' first three characters of the combo box text. Cancellation also queries a current and a
' historical Access database through DAO, counting matching rows to size the progress bar and then
' walking them again to emit one Alloggiato element per row.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Drawing.Printing
Imports System.Text
Imports Word = Microsoft.Office.Interop.Word
Imports System.IO.Directory
Imports System.Web


Partial Module SOLSANOR_RI_routine

    ''' <summary>
    ''' DataR1 and DataR2 are read by fixed positions: day from characters 1-2, month from 4-5, year
    ''' from 7-10. A "gg/mm/aaaa" layout fits this, and any other layout yields garbled dates.
    ''' </summary>
    Public Sub InvioLettura(DataR1 As String, DataR2 As String)
        'Invio dell'XML di richiesta dati a Ricestat
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            ' Exits before any file is touched when the placeholder entry is selected.
            MsgBox("Non è stata selezionata nessuna struttura!", vbCritical, "Lettura strutture")
            Exit Sub
        End If
        'Prelevo i dati per il collegamento alla struttura
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") > "" Then
            ' Val drops leading zeros, so a selection starting "007" opens SOLSANOR_RI_Setup7.txt.
            ' A non-numeric prefix gives 0, and so Setup0.txt.
            nf = FreeFile()
            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)
            ' The file must hold these nine lines in this exact order. LineInput reads them one
            ' after another and raises an error if the file ends early. The values stay in
            ' module-level variables after the call.
            UrlID = LineInput(nf)
            IdSH = LineInput(nf)
            PwdSH = LineInput(nf)
            IdCli = LineInput(nf)
            PwdCli = LineInput(nf)
            CodComune = LineInput(nf)
            NomeStr = LineInput(nf)
            ' Cam1 and Cam2 bound the room numbers in the cancellation queries; the read request
            ' does not use them.
            Cam1 = LineInput(nf)
            Cam2 = LineInput(nf)
            FileClose(nf)
        Else
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", vbCritical, "Errore setup")
            Exit Sub
        End If

        'Trasformo le date di richiesta dati nel formato AAAA-MM-GG
        Dim strdata1 As String = Mid(DataR1, 7, 4) & "-" & Mid(DataR1, 4, 2) & "-" & Mid(DataR1, 1, 2)
        ' Reorders into year-month-day with dashes, so "gg/mm/aaaa" becomes "aaaa-mm-gg".
        Dim strdata2 As String = Mid(DataR2, 7, 4) & "-" & Mid(DataR2, 4, 2) & "-" & Mid(DataR2, 1, 2)

        'Costruzione e invio delle informazioni
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf
        StrXML = StrXML & "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf
        StrXML = StrXML & "<POS>" & vbCrLf
        StrXML = StrXML & " <Source>" & vbCrLf
        ' The Type 4 requestor carries IdSH and PwdSH, and the Type 10 requestor carries IdCli and
        ' PwdCli, all taken from the setup file.
        StrXML = StrXML & "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf
        StrXML = StrXML & " </Source>" & vbCrLf
        StrXML = StrXML & " <Source>" & vbCrLf
        StrXML = StrXML & "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf
        StrXML = StrXML & " </Source>" & vbCrLf
        StrXML = StrXML & "</POS>" & vbCrLf
        StrXML = StrXML & "<RequestSegments>" & vbCrLf
        StrXML = StrXML & " <RequestSegment>" & vbCrLf
        StrXML = StrXML & "  <SearchCriteria>" & vbCrLf
        StrXML = StrXML & "   <Criterion>" & vbCrLf
        StrXML = StrXML & "    <DateRange Start=""" & strdata1 & """ End=""" & strdata2 & """/>" & vbCrLf
        StrXML = StrXML & "   </Criterion>" & vbCrLf
        StrXML = StrXML & "  </SearchCriteria>" & vbCrLf
        StrXML = StrXML & " </RequestSegment>" & vbCrLf
        StrXML = StrXML & "</RequestSegments>" & vbCrLf
        StrXML = StrXML & "</MTO_SchedineRQ>" & vbCrLf
        ' InvioPost receives the assembled text, the URL from the setup file's first line, and a
        ' tag naming the calling routine.
        InvioPost(StrXML, UrlID, "InvioLettura")

    End Sub
    ''' <summary>
    ''' Validation and setup loading match InvioLettura. The dates, however, are compacted to
    ''' "aaaammgg" because DataArrivo is compared as text, and in that layout string order equals
    ''' chronological order.
    ''' </summary>
    Public Sub InvioCancellazione(DataR1 As String, DataR2 As String)
        'Invio dell'XML di cancellazione schedine a Ricestat
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", vbCritical, "Lettura strutture")
            Exit Sub
        End If

        'Prelevo i dati per il collegamento alla struttura
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") > "" Then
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
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", vbCritical, "Errore setup")
            Exit Sub
        End If

        Dim db As DAO.Database
        Dim RS As DAO.Recordset

        'Trasformo le date di richiesta dati nel formato AAAAMMGG
        Dim strdata1 As String = Mid(DataR1, 7, 4) & Mid(DataR1, 4, 2) & Mid(DataR1, 1, 2)
        Dim strdata2 As String = Mid(DataR2, 7, 4) & Mid(DataR2, 4, 2) & Mid(DataR2, 1, 2)

        'Conteggio progressivo schedine da cancellare
        SOLSANOR_RiceistatDT.PB1.Minimum = 0
        ' Resets the bar before counting, so a previous run's position is not shown.
        SOLSANOR_RiceistatDT.PB1.Value = 0

        'Conteggio record
        db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "Scheda_Cliente.mdb")
        ' NumeroCamera is compared as text, so the room range is lexicographic: with Cam1 "2" and
        ' Cam2 "9", room "10" falls inside because "10" sorts after "2" is false, wait, it sorts
        ' before "2", and room "10" is therefore excluded even though 10 is numerically greater.
        RS = db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & SqlApici(strdata1) & "' and DataArrivo <= '" & SqlApici(strdata2) & "' and NumeroCamera >= '" & SqlApici(Cam1) & "' and NumeroCamera <= '" & SqlApici(Cam2) & "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)
        RS.FindFirst("NumeroHotel = 1")
        ' A DAO dynaset's RecordCount covers only the rows visited so far, so moving to the last
        ' match makes it report the full total.
        RS.FindLast("NumeroHotel = 1")
        Dim rc As Integer = RS.RecordCount
        db.Close()
        ' The historical database is queried with the same table and filter, and its count is
        ' added so that rc covers both sources.
        db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SchedaStoricoClienti.mdb")
        RS = db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & SqlApici(strdata1) & "' and DataArrivo <= '" & SqlApici(strdata2) & "' and NumeroCamera >= '" & SqlApici(Cam1) & "' and NumeroCamera <= '" & SqlApici(Cam2) & "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)
        RS.FindFirst("NumeroHotel = 1")
        RS.FindLast("NumeroHotel = 1")
        rc = rc + RS.RecordCount
        db.Close()

        ' Maximum equals the combined count, so the two loops below step the bar from 1 up to rc.
        SOLSANOR_RiceistatDT.PB1.Maximum = rc
        Dim a As Integer = 0
        SOLSANOR_RiceistatDT.Label4.Text = a & " di " & rc

        'Costruzione e invio delle informazioni
        strdata1 = Mid(DataR1, 7, 4) & Mid(DataR1, 4, 2) & Mid(DataR1, 1, 2)
        ' Rebuilds the same compact "aaaammgg" strings used for the counting queries.
        strdata2 = Mid(DataR2, 7, 4) & Mid(DataR2, 4, 2) & Mid(DataR2, 1, 2)
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf
        StrXML = StrXML & "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf
        StrXML = StrXML & "<POS>" & vbCrLf
        StrXML = StrXML & " <Source>" & vbCrLf
        StrXML = StrXML & "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf
        StrXML = StrXML & " </Source>" & vbCrLf
        StrXML = StrXML & " <Source>" & vbCrLf
        StrXML = StrXML & "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf
        StrXML = StrXML & " </Source>" & vbCrLf
        StrXML = StrXML & "</POS>" & vbCrLf
        ' Opens the deletion block, which receives one Alloggiato child per matched row before it
        ' is closed.
        StrXML = StrXML & "<Eliminazione >" & vbCrLf

        'Elenco di tutte le schedine del periodo da eliminare
        db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "Scheda_Cliente.mdb")
        RS = db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & SqlApici(strdata1) & "' and DataArrivo <= '" & SqlApici(strdata2) & "' and NumeroCamera >= '" & SqlApici(Cam1) & "' and NumeroCamera <= '" & SqlApici(Cam2) & "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' NoMatch stays false while FindFirst or FindNext lands on a row, so the loop ends once no
        ' further row matches.
        RS.FindFirst("NumeroHotel = 1")

        Do While RS.NoMatch = False
            a = a + 1
            SOLSANOR_RiceistatDT.PB1.Value = a
            ' Refresh forces a redraw on every row, because the loop runs without yielding to the
            ' message loop.
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = a & " di " & rc
            SOLSANOR_RiceistatDT.Label4.Refresh()
            ' IdCliente gets NumeroProgressivo and characters 3-4 of DataArrivo; in the "aaaammgg"
            ' layout these are the last two digits of the year.
            StrXML = StrXML & "<Alloggiato Id = """ & IdCliente(RS.Fields("NumeroProgressivo").Value, Mid(RS.Fields("DataArrivo").Value, 3, 2)) & """ />" & vbCrLf
            RS.FindNext("NumeroHotel = 1")
        Loop

        db.Close()
        ' The counter a carries on from the first loop, so the label reads continuously across
        ' both databases.
        db = DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SchedaStoricoClienti.mdb")
        RS = db.OpenRecordset("Select * from Scheda_Cliente Where NumeroHotel = 1 and DataArrivo >= '" & SqlApici(strdata1) & "' and DataArrivo <= '" & SqlApici(strdata2) & "' and NumeroCamera >= '" & SqlApici(Cam1) & "' and NumeroCamera <= '" & SqlApici(Cam2) & "' Order by NumeroCamera,NumeroProgressivo;", DAO.RecordsetTypeEnum.dbOpenDynaset)
        RS.FindFirst("NumeroHotel = 1")

        Do While RS.NoMatch = False
            a = a + 1
            SOLSANOR_RiceistatDT.PB1.Value = a
            SOLSANOR_RiceistatDT.PB1.Refresh()
            SOLSANOR_RiceistatDT.Label4.Text = a & " di " & rc
            SOLSANOR_RiceistatDT.Label4.Refresh()
            StrXML = StrXML & "<Alloggiato Id = """ & IdCliente(RS.Fields("NumeroProgressivo").Value, Mid(RS.Fields("DataArrivo").Value, 3, 2)) & """ />" & vbCrLf
            RS.FindNext("NumeroHotel = 1")
        Loop

        db.Close()

        ' The closing tag repeats the opening tag's trailing space; XML allows whitespace before
        ' the closing bracket.
        StrXML = StrXML & "</Eliminazione >" & vbCrLf
        StrXML = StrXML & "</MTO_SchedineRQ>"
        ' The tag passed here tells InvioPost that the message is a cancellation.
        InvioPost(StrXML, UrlID, "InvioCancellazione")

    End Sub

    'Raddoppia gli apici per l'uso dei valori nelle stringhe SQL
    Private Function SqlApici(Valore As String) As String
        ' Doubles each single quote, so a value such as l'albergo becomes l''albergo and stays
        ' inside the quoted SQL literal.
        Return Replace(Valore, "'", "''")
    End Function
End Module
