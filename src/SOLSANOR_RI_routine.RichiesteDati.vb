' Three public routines each ask a remote service for one kind of list: booking types, the tourist
' tax for a municipality, and means of transport. Each runs the same steps. It checks that a
' structure is chosen in the form's combo box, loads nine settings from a numbered setup file into
' module-level variables, and builds an MTO_SchedineRQ XML request carrying two RequestorID
' credential pairs. It then sends the request with InvioPost and passes responseFromServer to
' ElaboraDati with a two-letter code. The settings, nf and StrXML are shared module state, so each
' call overwrites what the previous one left.
Imports System.Text.Encoding
Imports System.IO
Imports System.Net.Mail
Imports System.Runtime.InteropServices

Partial Module SOLSANOR_RI_routine

    ''' <summary>
    ''' Requests the "TipoPrenotazione" statistics list for the selected structure and forwards the
    ''' reply to ElaboraDati with code "TP".
    ''' </summary>
    Public Sub LetturaTipoPrenotazione()
        ' "<nessuna>" is the placeholder meaning no structure is chosen; the routine stops here
        ' before reading any file or sending anything.
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        End If

        ' The setup file number comes from the first three characters of the list text, e.g. "012
        ' Hotel" gives Val("012") = 12 and so "SOLSANOR_RI_Setup12.txt". With no leading digits
        ' Val gives 0. The path is relative to the current directory.
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") <> "" Then
            ' FreeFile picks an unused file number, which is kept in the shared nf until FileClose
            ' releases it.
            nf = FreeFile()

            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)

            ' The setup file must hold at least nine lines in exactly this order; LineInput raises
            ' an end-of-stream error if the file is shorter, and any extra lines are ignored.
            UrlID = LineInput(nf)
            IdSH = LineInput(nf)
            PwdSH = LineInput(nf)
            IdCli = LineInput(nf)
            PwdCli = LineInput(nf)
            CodComune = LineInput(nf)
            NomeStr = LineInput(nf)
            Cam1 = LineInput(nf)
            Cam2 = LineInput(nf)

            ' Closing here, before the request is sent, frees the file number for the next call.
            FileClose(nf)
        Else
            ' The name in the message uses the same Val of the first three characters, so "abc"
            ' would report "SOLSANOR_RI_Setup0.txt".
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
            Exit Sub
        End If

        ' Setup values are joined into the attributes verbatim with no escaping, so a quote or
        ' ampersand in the setup file reaches the XML as written. Only the Criterion element
        ' differs between the three routines.
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf _
                & "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf _
                & "<POS>" & vbCrLf _
                & " <Source>" & vbCrLf _
                & "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf _
                & " </Source>" & vbCrLf _
                & " <Source>" & vbCrLf _
                & "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf _
                & " </Source>" & vbCrLf _
                & "</POS>" & vbCrLf _
                & "<RequestSegments>" & vbCrLf _
                & " <RequestSegment>" & vbCrLf _
                & "  <SearchCriteria>" & vbCrLf _
                & "   <Criterion>" & vbCrLf _
                & "    <ListaStatistiche tipo=""TipoPrenotazione"" />" & vbCrLf _
                & "   </Criterion>" & vbCrLf _
                & "  </SearchCriteria>" & vbCrLf _
                & " </RequestSegment>" & vbCrLf _
                & "</RequestSegments>" & vbCrLf _
                & "</MTO_SchedineRQ>"

        ' The third argument is a label for this particular request; UrlID from the setup file's
        ' first line is the destination.
        Call InvioPost(StrXML, UrlID, "LettTipoPre")

        ' ElaboraDati receives whatever responseFromServer holds once InvioPost returns.
        Call ElaboraDati("TP", responseFromServer)
    End Sub
    ''' <summary>
    ''' Same flow as LetturaTipoPrenotazione, but it asks for the tourist tax (ImpostaSoggiorno) of
    ''' the municipality code CodComune and passes the reply with code "IM".
    ''' </summary>
    Public Sub LetturaImposta()
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        End If

        ' When the file is missing, nothing is read and the module variables keep the values from
        ' any earlier call.
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") <> "" Then
            nf = FreeFile()

            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)

            UrlID = LineInput(nf)
            IdSH = LineInput(nf)
            PwdSH = LineInput(nf)
            IdCli = LineInput(nf)
            PwdCli = LineInput(nf)
            ' CodComune is the sixth line of the setup file and is the only setup value this
            ' routine puts into the criterion.
            CodComune = LineInput(nf)
            NomeStr = LineInput(nf)
            Cam1 = LineInput(nf)
            Cam2 = LineInput(nf)

            FileClose(nf)
        Else
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
            Exit Sub
        End If

        ' CodComune goes into the Comune attribute as read, so an empty sixth line gives
        ' Comune="".
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf _
                & "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf _
                & "<POS>" & vbCrLf _
                & " <Source>" & vbCrLf _
                & "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf _
                & " </Source>" & vbCrLf _
                & " <Source>" & vbCrLf _
                & "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf _
                & " </Source>" & vbCrLf _
                & "</POS>" & vbCrLf _
                & "<RequestSegments>" & vbCrLf _
                & " <RequestSegment>" & vbCrLf _
                & "  <SearchCriteria>" & vbCrLf _
                & "   <Criterion>" & vbCrLf _
                & "    <ImpostaSoggiorno Comune=""" & CodComune & """ />" & vbCrLf _
                & "   </Criterion>" & vbCrLf _
                & "  </SearchCriteria>" & vbCrLf _
                & " </RequestSegment>" & vbCrLf _
                & "</RequestSegments>" & vbCrLf _
                & "</MTO_SchedineRQ>"

        ' Labelled "LettImposta" so this exchange can be told apart from the two list requests.
        Call InvioPost(StrXML, UrlID, "LettImposta")

        ' The "IM" code differs from "TP" and "MT", so ElaboraDati gets a distinct code for this
        ' reply.
        Call ElaboraDati("IM", responseFromServer)
    End Sub
    ''' <summary>
    ''' Same flow again, requesting the "MezzoDiTrasporto" statistics list and forwarding the reply
    ''' with code "MT".
    ''' </summary>
    Public Sub LetturaMezzi()
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        End If

        ' The file number is derived exactly as in the other two routines, so all three read the
        ' same setup file for a given combo box selection.
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") <> "" Then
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
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
            Exit Sub
        End If

        ' Same envelope and credentials as the booking-type request; only the tipo attribute value
        ' changes.
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf _
                & "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf _
                & "<POS>" & vbCrLf _
                & " <Source>" & vbCrLf _
                & "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf _
                & " </Source>" & vbCrLf _
                & " <Source>" & vbCrLf _
                & "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf _
                & " </Source>" & vbCrLf _
                & "</POS>" & vbCrLf _
                & "<RequestSegments>" & vbCrLf _
                & " <RequestSegment>" & vbCrLf _
                & "  <SearchCriteria>" & vbCrLf _
                & "   <Criterion>" & vbCrLf _
                & "    <ListaStatistiche tipo=""MezzoDiTrasporto"" />" & vbCrLf _
                & "   </Criterion>" & vbCrLf _
                & "  </SearchCriteria>" & vbCrLf _
                & " </RequestSegment>" & vbCrLf _
                & "</RequestSegments>" & vbCrLf _
                & "</MTO_SchedineRQ>"

        ' Labelled "LettMezzi" for this request.
        Call InvioPost(StrXML, UrlID, "LettMezzi")

        ' "MT" is passed as the code, the same way the other routines pass their own codes.
        Call ElaboraDati("MT", responseFromServer)
    End Sub
End Module
