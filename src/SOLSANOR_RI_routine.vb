Imports System.IO
Imports System.Net
Imports System.Text

Partial Module SOLSANOR_RI_routine
#Region "Variabili files di impostazione"
    ''' <summary>
    ''' Filled in by each Lettura routine from the first five lines of the selected structure's
    ''' setup file: UrlID is line one, IdSH and PwdSH go into the type 4 RequestorID, and IdCli and
    ''' PwdCli go into the type 10 RequestorID.
    ''' </summary>
    Public UrlID As String
    Public IdSH As String
    Public PwdSH As String
    Public IdCli As String
    Public PwdCli As String
#End Region

#Region "Variabili strutture"
    ''' <summary>
    ''' These are lines six to nine of the same setup file, always read in this order. The request
    ''' builders shown here read them but never put them into the XML.
    ''' </summary>
    Public CodComune As String
    Public NomeStr As String
    Public Cam1 As String
    Public Cam2 As String
#End Region

#Region "Accessi ai database"
    Public Db1 As DAO.Database
    Public Rs1 As DAO.Recordset
    ''' <summary>
    ''' This is the single DAO engine that CreazioneDatabase uses both to open an existing MDB and
    ''' to create a new one.
    ''' </summary>
    Friend DAODBEngine_definst As New DAO.DBEngine
#End Region

    ''' <summary>
    ''' StrXML holds the last request built. nf is the file number shared by InvioPost and the
    ''' Lettura routines. responseFromServer holds the body of the last reply, and callers read it
    ''' right after InvioPost returns.
    ''' </summary>
    Public StrXML As String         'stringa XML di invio
    Public nf As Integer
    Public responseFromServer As String

    Public TipoTassa As Integer
    Public ValTassa As Decimal
    Public ggTassa As Integer

    ''' <summary>
    ''' Builds or extends an Access database from a description file. TConfig plus ".DBT" is read
    ''' line by line. A line starting with "[" opens a table, and every other line adds one field to
    ''' the current table. Each table is appended to the database only when the next "[" line or the
    ''' end of the file is reached. Errors never stop the routine: the handler at err_creatbl
    ''' resumes at the next statement.
    ''' </summary>
    Public Sub CreazioneDatabase(ByRef TConfig As String)
        'Primo parametro -- nome del database
        'Secondo parametro -- nome delle tabelle precedute da [ e seguite da ]
        'Successive righe -- nome del campo, tipo e dimensione(solo per memo e testi)
        Dim strDb As String 'Parametro - nome database
        Dim strTab As String 'Parametro - nome tabella
        Dim db As DAO.Database
        Dim td As DAO.TableDef

        Dim i As Short 'Contatore per filenum
        Dim strRiga As String 'Per le righe che vengono lette

        Dim PK As String
        Dim err1 As Short
        On Error GoTo err_creatbl
        PK = ""
        ' Takes everything after the first backslash as the database name, so "CONF\ANAG" gives
        ' "ANAG", stored as "ANAG.MDB" in the folder named by the SHDATI environment variable.
        ' With no backslash, InStr returns 0 and the whole string is used.
        strDb = Right(TConfig, Len(TConfig) - InStr(TConfig, "\"))
        ' Dir returns an empty string when the file is absent, so an existing database is reopened
        ' and only missing tables are created.
        If Dir(Environ("SHDATI") & strDb & ".MDB") > "" Then
            db = DAODBEngine_definst.OpenDatabase(Environ("SHDATI") & strDb & ".MDB")
        Else
            db = DAODBEngine_definst.Workspaces(0).CreateDatabase(Environ("SHDATI") & strDb & ".MDB", ";LANGID=0x0409;CP=1252;COUNTRY=0")
        End If

        ' The first line is read before the loop so that each pass handles one line already in
        ' hand and then reads the next. The final line therefore is processed after the loop ends.
        i = FreeFile()
        FileOpen(i, TConfig & ".DBT", OpenMode.Input)
        strRiga = LineInput(i)
        While Not EOF(i)
            ' Cleared on every line so that a 3265 left over from an earlier table cannot trigger
            ' creation of the wrong table.
            err1 = 0
            If Left(strRiga, 1) = "[" Then 'E' 1 tabella
                strTab = Mid(strRiga, 2, InStr(strRiga, "]") - 2)
                ' PK is still empty only for the first table, when there is no previous td to
                ' append. From the second table onward, the previous table is appended before td
                ' is switched.
                If PK > "" Then 'test per PK
                    db.TableDefs.Append(td)
                Else
                    PK = strTab
                End If
                ' When the table does not exist this raises error 3265. The handler stores the
                ' code in err1 and resumes at the following If, which then creates a new TableDef.
                td = db.TableDefs(strTab)
                If err1 = 3265 Then 'Se la tabella è da creare...)
                    td = db.CreateTableDef(strTab)
                End If
            Else 'Fields del db
                With td
                    ' Fields are comma separated: the second is the name, the third the DAO type
                    ' and the fourth the size. The first field is skipped. Val turns an empty or
                    ' non-numeric entry into 0.
                    .Fields.Append(.CreateField(TagliaTesto(strRiga, 2), Val(TagliaTesto(strRiga, 3)), Val(TagliaTesto(strRiga, 4))))
                End With
            End If
            strRiga = LineInput(i)
        End While
        ' The last line of the file is handled here as a field of the last table, so the
        ' description file must end with a field line and not with a "[" line.
        With td
            .Fields.Append(.CreateField(TagliaTesto(strRiga, 2), Val(TagliaTesto(strRiga, 3)), Val(TagliaTesto(strRiga, 4))))
        End With
        db.TableDefs.Append(td)

        db.Close()
        FileClose(i)

        Exit Sub
        'Errori
err_creatbl:
        ' Error 91 (object not set) and 3265 are recorded in err1 before resuming. Any other
        ' error, such as appending a table or field that already exists, is simply skipped by the
        ' final Resume Next.
        If Err.Number = 91 Then
            err1 = 91
            Resume Next
        End If
        If Err.Number = 3265 Then 'Errore di tabella non trovata
            err1 = 3265
            Resume Next
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the pos-th comma-separated item of Testo, and the item must be followed by a comma.
    ''' For example, "x,NOME,10,50," with pos 2: the first pass finds the comma at 2 and takes "x",
    ''' and the second pass finds the comma at 7 and takes Mid from 3 for 4 characters, giving
    ''' "NOME".
    ''' </summary>
    Public Function TagliaTesto(ByRef Testo As String, ByRef pos As Short) As String
        'Questa funzione ha bisogno che gli venga passata la variabile con il testo da 
        'tagliare e la stringa che mi dice dove mi e' piazzato il cursore
        Dim risp As String
        Dim i As Integer
        Dim k As Short
        Dim inter As Integer
        Dim punto_iniz As Integer
        ' With pos 0 or less the loop does not run, so a single space is returned.
        risp = " "
        'inter contiene l'intervallo del taglia testo
        inter = pos 'Facendo inter = Pos mi calcola una sola presentazioni
        punto_iniz = 0
        For i = 1 To inter
            ' The search starts just after the previous comma, so each pass moves one item to the
            ' right.
            k = InStr(punto_iniz + 1, Testo, ",")
            risp = Mid(Testo, punto_iniz + 1, k - punto_iniz - 1)
            punto_iniz = k
        Next
        Return (risp)
    End Function

    ''' <summary>
    ''' Logs the request to a timestamped Req file and shows it in TextBox5. It then POSTs it to
    ''' UrlID, stores the reply in the shared responseFromServer, shows the reply in TextBox4 and
    ''' logs it to a matching Res file. Network errors are not caught here, so they reach the caller
    ''' before responseFromServer is updated.
    ''' </summary>
    Public Sub InvioPost(StrXML As String, UrlID As String, NomeFileReq As String)
        nf = FreeFile()
        ' The file name is Req + NomeFileReq + "_" + yyyyMMddHHmmss + ".xml" under the
        ' SOLSANOR_RiceIstat folder beside the executable. The folder must already exist, or
        ' FileOpen fails.
        FileOpen(nf, Application.StartupPath & "\SOLSANOR_RiceIstat\Req" & NomeFileReq & "_" & Format(Year(Now), "0000") & Format(Month(Now), "00") & Format(Date.Today.Day, "00") & Format(Hour(Now), "00") & Format(Minute(Now), "00") & Format(Second(Now), "00") & ".xml", OpenMode.Output)
        Print(nf, StrXML)
        FileClose(nf)

        SOLSANOR_RiceistatDT.TextBox5.Text = StrXML

        'Invio del POST al web server
        Dim request As WebRequest = WebRequest.Create(UrlID)

        'Set the Method property of the request to POST.
        request.Method = "POST"
        ' Convert the POST data to a byte array.
        Dim byteArray() As Byte = Encoding.UTF8.GetBytes(StrXML)

        ' Set the ContentType property of the WebRequest.
        request.ContentType = "text/xml"

        ' The length is the UTF-8 byte count, not the string length, so accented characters in the
        ' XML still match the body actually written.
        request.ContentLength = byteArray.Length

        'Get the request stream.
        Dim dataStream As Stream = request.GetRequestStream()

        ' Write the data to the request stream.
        dataStream.Write(byteArray, 0, byteArray.Length)

        ' Close the Stream object.
        dataStream.Close()

        ' Get the response.
        Dim response As WebResponse = request.GetResponse()

        ' Get the stream containing content returned by the server.
        dataStream = response.GetResponseStream()

        ' Open the stream using a StreamReader for easy access.
        Dim reader As New StreamReader(dataStream)

        ' Read the content.
        responseFromServer = reader.ReadToEnd()

        ' The reply is shown before the streams are closed. Closing the reader also closes the
        ' response stream it wraps, and response.Close releases the connection.
        SOLSANOR_RiceistatDT.TextBox4.Text = responseFromServer

        ' Clean up the streams.
        reader.Close()
        dataStream.Close()
        response.Close()

        nf = FreeFile()
        ' Uses the same timestamp pattern with a Res prefix, so each request and reply can be
        ' paired by name.
        FileOpen(nf, Application.StartupPath & "\SOLSANOR_RiceIstat\Res" & NomeFileReq & "_" & Format(Year(Now), "0000") & Format(Month(Now), "00") & Format(Date.Today.Day, "00") & Format(Hour(Now), "00") & Format(Minute(Now), "00") & Format(Second(Now), "00") & ".xml", OpenMode.Output)
        Print(nf, responseFromServer)
        FileClose(nf)

    End Sub

#Region "Richieste dati da parte di ISTAT"
    ''' <summary>
    ''' Each Lettura routine follows the same steps. It stops if no structure is selected, loads the
    ''' nine setup lines into the shared fields and builds a request. It then sends the request
    ''' through InvioPost. This variant sends only the type 4 RequestorID, uses a fixed endpoint
    ''' instead of UrlID and does not pass the reply on.
    ''' </summary>
    Public Sub LetturaStrutture()
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        End If
        ' The setup file number is the numeric value of the first three characters of the selected
        ' item, so "012 Hotel" gives "SOLSANOR_RI_Setup12.txt". The relative IMPOSTAZIONI path is
        ' resolved against the current directory.
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") > "" Then
            nf = FreeFile()
            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)
            ' The order of these reads fixes the setup file format, and a file with fewer than
            ' nine lines makes LineInput fail at end of file.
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
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
            Exit Sub
        End If
        ' Values are concatenated straight into attributes, so any quote or "<" in a setup value
        ' ends up unescaped in the XML.
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf &
            "<MTO_PmsRQ>" & vbCrLf &
            "<POS>" & vbCrLf &
            " <Source>" & vbCrLf &
            "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf &
            " </Source>" & vbCrLf &
            "</POS>" & vbCrLf &
            "<RequestSegments>" & vbCrLf &
            " <RequestSegment>" & vbCrLf &
            "  <SearchCriteria>" & vbCrLf &
            "   <Criterion>" & vbCrLf &
            "   </Criterion>" & vbCrLf &
            "  </SearchCriteria>" & vbCrLf &
            " </RequestSegment>" & vbCrLf &
            "</RequestSegments>" & vbCrLf &
        "</MTO_PmsRQ>"

        ' The request is posted to a fixed address that does not depend on UrlID from the setup
        ' file.
        InvioPost(StrXML, "http://ws.unicom.uno/MTO_PmsRQ.php", "LettStrutture")

    End Sub

    ''' <summary>
    ''' Sends both RequestorIDs and asks for the ListaResidenze list of type "Stati" at the
    ''' structure's own UrlID.
    ''' </summary>
    Public Sub LetturaStati()
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        End If
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") > "" Then
            nf = FreeFile()
            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)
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
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
            Exit Sub
        End If
        ' The POS section carries two Source elements, type 4 with the IdSH credentials and type
        ' 10 with the IdCli credentials. Only the Criterion element differs between this routine
        ' and LetturaComuni and LetturaTipoTurismo.
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf &
            "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf &
            "<POS>" & vbCrLf &
            " <Source>" & vbCrLf &
            "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf &
            " </Source>" & vbCrLf &
            " <Source>" & vbCrLf &
            "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf &
            " </Source>" & vbCrLf &
            "</POS>" & vbCrLf &
            "<RequestSegments>" & vbCrLf &
            " <RequestSegment>" & vbCrLf &
            "  <SearchCriteria>" & vbCrLf &
            "   <Criterion>" & vbCrLf &
            "    <ListaResidenze tipo=""Stati"" />" & vbCrLf &
            "   </Criterion>" & vbCrLf &
            "  </SearchCriteria>" & vbCrLf &
            " </RequestSegment>" & vbCrLf &
        "</RequestSegments>" & vbCrLf &
        "</MTO_SchedineRQ>"

        InvioPost(StrXML, UrlID, "LettStati")

        ' This relies on InvioPost having just set responseFromServer. "ST" tells ElaboraDati
        ' which list the reply contains.
        ElaboraDati("ST", responseFromServer)
    End Sub

    ''' <summary>
    ''' Same as LetturaStati, but requests the residence list of type "Comuni" and passes the reply
    ''' to ElaboraDati with code "CO".
    ''' </summary>
    Public Sub LetturaComuni()
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        End If
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") > "" Then
            nf = FreeFile()
            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)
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
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
            Exit Sub
        End If
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf &
            "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf &
            "<POS>" & vbCrLf &
            " <Source>" & vbCrLf &
            "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf &
            " </Source>" & vbCrLf &
            " <Source>" & vbCrLf &
            "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf &
            " </Source>" & vbCrLf &
            "</POS>" & vbCrLf &
            "<RequestSegments>" & vbCrLf &
            " <RequestSegment>" & vbCrLf &
            "  <SearchCriteria>" & vbCrLf &
            "   <Criterion>" & vbCrLf &
            "    <ListaResidenze tipo=""Comuni"" />" & vbCrLf &
            "   </Criterion>" & vbCrLf &
            "  </SearchCriteria>" & vbCrLf &
            " </RequestSegment>" & vbCrLf &
        "</RequestSegments>" & vbCrLf &
        "</MTO_SchedineRQ>"

        InvioPost(StrXML, UrlID, "LettComuni")

        ElaboraDati("CO", responseFromServer)
    End Sub

    ''' <summary>
    ''' Same pattern, but the criterion is ListaStatistiche of type "TipoTurismo", and the reply
    ''' goes to ElaboraDati with code "TT".
    ''' </summary>
    Public Sub LetturaTipoTurismo()
        If SOLSANOR_RiceistatDT.ComboBox1.Text = "<nessuna>" Then
            MsgBox("Non è stata selezionata nessuna struttura!", MsgBoxStyle.Critical, "Lettura strutture")
            Exit Sub
        End If
        If Dir("IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt") > "" Then
            nf = FreeFile()
            FileOpen(nf, "IMPOSTAZIONI/SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt", OpenMode.Input)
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
            MsgBox("Il file di setup 'SOLSANOR_RI_Setup" & Val(Microsoft.VisualBasic.Left(SOLSANOR_RiceistatDT.ComboBox1.Text, 3)) & ".txt' non è stato creato nella cartella 'IMPOSTAZIONI'!", MsgBoxStyle.Critical, "Errore setup")
            Exit Sub
        End If
        StrXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf &
            "<MTO_SchedineRQ xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ws.webci.it/webci.xsd"" Version=""1.0"" PrimaryLangID=""it"">" & vbCrLf &
            "<POS>" & vbCrLf &
            " <Source>" & vbCrLf &
            "  <RequestorID Type = ""4"" ID = """ & IdSH & """ MessagePassword = """ & PwdSH & """/>" & vbCrLf &
            " </Source>" & vbCrLf &
            " <Source>" & vbCrLf &
            "  <RequestorID Type = ""10"" ID = """ & IdCli & """ MessagePassword = """ & PwdCli & """/>" & vbCrLf &
            " </Source>" & vbCrLf &
            "</POS>" & vbCrLf &
            "<RequestSegments>" & vbCrLf &
            " <RequestSegment>" & vbCrLf &
            "  <SearchCriteria>" & vbCrLf &
            "   <Criterion>" & vbCrLf &
            "    <ListaStatistiche tipo=""TipoTurismo"" />" & vbCrLf &
            "   </Criterion>" & vbCrLf &
            "  </SearchCriteria>" & vbCrLf &
            " </RequestSegment>" & vbCrLf &
        "</RequestSegments>" & vbCrLf &
        "</MTO_SchedineRQ>"

        InvioPost(StrXML, UrlID, "LettTipoTur")

        ElaboraDati("TT", responseFromServer)
    End Sub

#End Region

End Module
