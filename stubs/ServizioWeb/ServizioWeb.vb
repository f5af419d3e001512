' Stand-in for the tourism-statistics web service (a remote server that can't be had here). It listens
' on this machine, on the port given as first argument (8089 when none), and answers each posted
' message from the reference data in Dati.txt beside it and from the registrations it has been sent.
Public Module ServizioWeb
    Private ReadOnly Dati As New List(Of String())
    ' Ospiti registrati per struttura (id cliente del RequestorID Type 10), per Id.
    Private ReadOnly Registrati As New Dictionary(Of String, Dictionary(Of String, XmlElement))

    Sub Main(Args As String())
        Avvia(If(Args.Length > 0, Args(0), "8089"))
        Console.WriteLine("Servizio simulato in ascolto sulla porta " & If(Args.Length > 0, Args(0), "8089"))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Avvia(Porta As String)
        For Each Riga As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dati.txt"))
            If Riga.Trim() <> "" AndAlso Not Riga.StartsWith("#") Then Dati.Add(Riga.Split(";"c))
        Next
        ' Mono answers 400 to a request that came through a proxy unless the prefix names any host.
        Dim Ascolto As New HttpListener
        Ascolto.Prefixes.Add("http://*:" & Porta & "/")
        Ascolto.Start()
        Dim Servizio As New Threading.Thread(
            Sub()
                While True
                    Dim Contesto As HttpListenerContext = Ascolto.GetContext()
                    Dim Richiesta As String
                    Using Lettore As New StreamReader(Contesto.Request.InputStream, Encoding.UTF8)
                        Richiesta = Lettore.ReadToEnd()
                    End Using
                    Dim Corpo() As Byte = Encoding.UTF8.GetBytes(Rispondi(Richiesta))
                    Contesto.Response.ContentType = "text/xml; charset=utf-8"
                    Contesto.Response.ContentLength64 = Corpo.Length
                    Contesto.Response.OutputStream.Write(Corpo, 0, Corpo.Length)
                    Contesto.Response.Close()
                End While
            End Sub) With {.IsBackground = True}
        Servizio.Start()
    End Sub

    Public Function Rispondi(Richiesta As String) As String
        Dim Doc As New XmlDocument
        Try
            Doc.LoadXml(Richiesta)
        Catch ex As XmlException
            Return Involucro("Errore", "<Messaggio>" & Security.SecurityElement.Escape(ex.Message) & "</Messaggio>" & vbCrLf)
        End Try
        Dim Testo As New StringBuilder
        If Doc.DocumentElement.Name = "MTO_PmsRQ" Then
            For Each S As String() In Elenco("STRUTTURA")
                If S(1) = Richiedente(Doc, "4") Then Testo.Append(Elemento("Struttura", "IdCliente", S(2), "Nome", S(3), "Comune", S(4)))
            Next
            Return Involucro("MTO_PmsRS", Testo.ToString())
        End If

        Dim Nodo As XmlElement = Doc.SelectSingleNode("//ListaResidenze")
        If Nodo IsNot Nothing AndAlso Nodo.GetAttribute("tipo") = "Stati" Then
            For Each S As String() In Elenco("STATO")
                Testo.Append(Elemento("Residenza", "Codice", S(1), "Nome", S(2)))
            Next
        ElseIf Nodo IsNot Nothing Then
            For Each S As String() In Elenco("COMUNE")
                Testo.Append(Elemento("Residenza", "Codice", S(1), "Nome", S(2), "CodProvincia", S(3), "SiglaProvincia", S(4)))
            Next
        End If

        Nodo = Doc.SelectSingleNode("//ListaStatistiche")
        If Nodo IsNot Nothing Then
            Dim Tipo As String = Nodo.GetAttribute("tipo")
            For Each S As String() In Elenco(If(Tipo = "MezzoDiTrasporto", "MEZZO", Tipo.ToUpper()))
                Testo.Append(Elemento(Tipo, "Id", S(1), "Descrizione", S(2)))
            Next
        End If

        Nodo = Doc.SelectSingleNode("//ImpostaSoggiorno")
        If Nodo IsNot Nothing Then
            For Each S As String() In Elenco("IMPOSTA")
                If S(1) = Nodo.GetAttribute("Comune") Then
                    ' A rule with no value is sent as <Valore/>.
                    Testo.Append(Elemento("Regola", "CodiceImpostaSoggiorno", S(2), "Valore", S(3), "Label", S(4), "Descrizione", S(5)).Replace("<Valore></Valore>", "<Valore/>"))
                End If
            Next
        End If

        Dim Struttura As String = Richiedente(Doc, "10")
        If Not Registrati.ContainsKey(Struttura) Then Registrati(Struttura) = New Dictionary(Of String, XmlElement)
        Dim Ospiti As Dictionary(Of String, XmlElement) = Registrati(Struttura)
        For Each Ospite As XmlElement In Doc.SelectNodes("//InserimentoAlloggiati//Ospite")
            Dim Id As String = Ospite.GetAttribute("Id")
            If Ospiti.ContainsKey(Id) Then
                Testo.Append(Esito(Id, "Id già registrato"))
            Else
                If Ospite.ParentNode.Name = "Gruppo" Then Ospite.SetAttribute("IdGruppo", CType(Ospite.ParentNode, XmlElement).GetAttribute("IdGruppo"))
                Ospiti(Id) = Ospite
                Testo.Append(Esito(Id, ""))
            End If
        Next
        For Each Ospite As XmlElement In Doc.SelectNodes("//Aggiornamento/Ospite")
            Dim Id As String = Ospite.GetAttribute("Id")
            If Ospiti.ContainsKey(Id) Then
                If Ospiti(Id).HasAttribute("IdGruppo") Then Ospite.SetAttribute("IdGruppo", Ospiti(Id).GetAttribute("IdGruppo"))
                Ospiti(Id) = Ospite
                Testo.Append(Esito(Id, ""))
            Else
                Testo.Append(Esito(Id, "Id non registrato"))
            End If
        Next
        For Each Alloggiato As XmlElement In Doc.SelectNodes("//Eliminazione/Alloggiato")
            Dim Id As String = Alloggiato.GetAttribute("Id")
            Testo.Append(Esito(Id, If(Ospiti.Remove(Id), "", "Id non registrato")))
        Next

        Nodo = Doc.SelectSingleNode("//DateRange")
        If Nodo IsNot Nothing Then
            For Each Ospite As XmlElement In Ospiti.Values
                Dim Arrivo As String = Ospite.SelectSingleNode("DataDiArrivo").InnerText
                If Arrivo >= Nodo.GetAttribute("Start") AndAlso Arrivo <= Nodo.GetAttribute("End") Then Testo.Append(Ospite.OuterXml & vbCrLf)
            Next
        End If
        Return Involucro("MTO_SchedineRS", Testo.ToString())
    End Function

    Private Function Elenco(Tipo As String) As List(Of String())
        Return Dati.FindAll(Function(S) S(0) = Tipo)
    End Function

    Private Function Richiedente(Doc As XmlDocument, Tipo As String) As String
        Dim Nodo As XmlElement = Doc.SelectSingleNode("//RequestorID[@Type='" & Tipo & "']")
        Return If(Nodo Is Nothing, "", Nodo.GetAttribute("ID"))
    End Function

    Private Function Elemento(Nome As String, ParamArray Campi() As String) As String
        Dim Testo As String = "<" & Nome & ">"
        For i As Integer = 0 To Campi.Length - 1 Step 2
            Testo &= "<" & Campi(i) & ">" & Security.SecurityElement.Escape(Campi(i + 1)) & "</" & Campi(i) & ">"
        Next
        Return Testo & "</" & Nome & ">" & vbCrLf
    End Function

    Private Function Esito(Id As String, Errore As String) As String
        Return "<Esito Id=""" & Security.SecurityElement.Escape(Id) & """>" & If(Errore = "", "OK", "KO: " & Errore) & "</Esito>" & vbCrLf
    End Function

    Private Function Involucro(Radice As String, Testo As String) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf & "<" & Radice & ">" & vbCrLf & Testo & "</" & Radice & ">"
    End Function
End Module
