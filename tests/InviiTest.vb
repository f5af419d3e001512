Imports System.Xml

' Invii delle schedine di un periodo al servizio simulato, coi pulsanti della finestra principale.
Public Class InviiTest
    Inherits Ambiente

    ''' <summary>
    ''' The send buttons read guests from both the current database and this history database.
    ''' </summary>
    Private Const Attuali As String = "Scheda_Cliente.MDB"
    Private Const Storico As String = "SchedaStoricoClienti.MDB"

    ' Un ospite singolo straniero, in camera 101, coi campi cambiati dalle coppie nome, valore.
    Private Shared Sub Ospite(Db As String, Prog As Integer, Arrivo As String, Partenza As String, ParamArray Altri() As Object)
        ' The defaults alternate field name and value, so a field's value always sits just after
        ' its name.
        Dim Campi As New List(Of Object) From {"NumeroHotel", 1, "NumeroProgressivo", Prog, "NumeroCamera", "101", "DataArrivo", Arrivo,
            "DataPartenza", Partenza, "DataPartenzaReale", Partenza, "Partito", "N", "CapoFamiglia", "N", "CapoGruppo", "N",
            "CodiceCapoFamiglia", 0, "CodiceCapoGruppo", 0, "Stato", "D", "Residenza", "BERLINO", "Provincia", "", "Sesso", "F",
            "DataNascita", "19800101", "LuogoNascita", "GERMANIA EE D", "Nazione", "D", "CodIDS", 0}
        ' Each override pair is looked up by name and only replaces the value after it, so the
        ' list keeps its fields and order.
        For i As Integer = 0 To Altri.Length - 1 Step 2
            Campi(Campi.IndexOf(Altri(i)) + 1) = Altri(i + 1)
        Next
        ' The whole alternating name, value array goes to Inserisci as one row.
        Inserisci(Db, "Scheda_Cliente", Campi.ToArray())
    End Sub

    ''' <summary>
    ''' The two pickers bound the period that every send button works on.
    ''' </summary>
    Private Sub Periodo(Dal As Date, Al As Date)
        Finestra.DateTimePicker1.Value = Dal
        Finestra.DateTimePicker2.Value = Al
    End Sub

    ' Per ogni Ospite del messaggio: Id, tipo, partenza, codici dei luoghi e dello stato, imposta.
    Private Function Ospiti() As List(Of String)
        Dim Doc As New XmlDocument
        Doc.LoadXml(Finestra.TextBox5.Text)
        ' An XPath union returns its nodes in document order, so the joined fields follow the XML
        ' order and not the order written here. Nodes that are absent are simply dropped, which is
        ' why the expected strings differ in length.
        Return Doc.SelectNodes("//Ospite").Cast(Of XmlElement)().Select(Function(o) o.GetAttribute("Id") & ":" & o.GetAttribute("TipoAlloggiato") & "|" &
            String.Join("|", o.SelectNodes("DataDiPartenza|.//@CodiceComune|.//@Provincia|.//@Stato|.//CodiceImpostaSoggiorno|.//ValoreImpostaUnitaria|.//NottiImponibili").Cast(Of XmlNode)().Select(Function(n) n.InnerText))).ToList()
    End Function

    Private Function Esiti() As Integer
        ' Counts the OK outcomes in the response box, one per guest accepted.
        Return Text.RegularExpressions.Regex.Matches(Finestra.TextBox4.Text, ">OK</Esito>").Count
    End Function

    <Fact>
    Public Sub InvioArriviMandaFamiglieESingoliDiEntrambiIDatabase()
        ' CodStd 50 and ggMax 3 drive the tax figures. Guest 1 stays five nights (10 to 15) but is
        ' expected with 3 taxable nights at 2.50, the amount of voce 50.
        Inserisci("Ids.MDB", "Generale", "NumeroHotel", 1, "CodStd", 50, "ggMax", 3)
        Inserisci("VociFattura.MDB", "VociFattura", "NumeroHotel", 1, "Codice", 50, "Descrizione", "Imposta di soggiorno", "Reparto", "IDS", "Importo", 2.5)
        ' This rule ties voce 51 to code E1. Guests with CodIDS 51 (2 and 24000010) are expected
        ' with E1 and 0.00.
        Inserisci("SOLSANOR_RICEISTAT.MDB", "Imposta", "NumeroHotel", 1, "CodImposta", "E1", "CodVoce", 51)
        Inserisci("SOLSANOR_RICEISTAT.MDB", "Comuni", "NumeroHotel", 1, "IdComune", "013075", "Description", "COMO", "CodProv", "013", "Prov", "CO")
        Inserisci("SOLSANOR_RICEISTAT.MDB", "Stati", "NumeroHotel", 1, "IdStato", "100000216", "Description", "GERMANIA")
        Inserisci("Comuni.MDB", "CodiciVari", "Tipo", 0, "Sigla", "D", "Descrizione", "GERMANIA", "CodicePS", "100000216")
        Inserisci("Comuni.MDB", "CodiciVari", "Tipo", 0, "Sigla", "I", "Descrizione", "ITALIA", "CodicePS", "100000100")
        Ospite(Attuali, 1, "20240110", "20240115", "CapoFamiglia", "S", "Stato", "I", "Residenza", "COMO", "Provincia", "CO", "LuogoNascita", "COMO CO I", "Nazione", "I", "Sesso", "M", "CodIDS", 50)
        Ospite(Attuali, 2, "20240110", "20240112", "CodiceCapoFamiglia", 1, "CodIDS", 51)
        ' Guest 4 arrives in February, outside the January period, so 24000004 is not among the
        ' expected guests.
        Ospite(Attuali, 3, "20240120", "20240121", "NumeroCamera", "102", "CodIDS", 50)
        Ospite(Attuali, 4, "20240205", "20240206")
        Ospite(Attuali, 5, "20240125", "20240126", "CapoGruppo", "S", "NumeroCamera", "104")
        Ospite(Attuali, 6, "20240125", "20240126", "CodiceCapoGruppo", 5, "NumeroCamera", "104")
        ' The real departure (14) and not the planned one (20) sets both DataDiPartenza and the 2
        ' taxable nights.
        Ospite(Storico, 24000010, "20240112", "20240120", "DataPartenzaReale", "20240114", "CapoFamiglia", "S", "CodIDS", 51)
        Ospite(Storico, 24000011, "20240112", "20240114", "CodiceCapoFamiglia", 10)
        ' CapoFamiglia "U" is expected as type 16, the same as a plain single guest.
        Ospite(Storico, 24000012, "20240115", "20240118", "CapoFamiglia", "U", "NumeroCamera", "103")
        Periodo(#1/1/2024#, #1/31/2024#)

        Finestra.Button8.PerformClick()

        ' Current records appear as 24000000 plus their progressive (1 gives 24000001), while
        ' history records keep their own number. A family head is expected as 17 and its member as
        ' 19, a group head as 18 and its member as 20.
        Assert.Equal({"24000001:17|2024-01-15|013075|013|100000100|013075|013|100000100|100000100||2.50|3",
                      "24000002:19|2024-01-12|100000216|100000216|100000216|E1|0.00|2",
                      "24000005:18|2024-01-26|100000216|100000216|100000216||0.00|1",
                      "24000006:20|2024-01-26|100000216|100000216|100000216||0.00|1",
                      "24000003:16|2024-01-21|100000216|100000216|100000216||2.50|1",
                      "24000010:17|2024-01-14|100000216|100000216|100000216|E1|0.00|2",
                      "24000011:19|2024-01-14|100000216|100000216|100000216||0.00|2",
                      "24000012:16|2024-01-18|100000216|100000216|100000216||0.00|3"}, Ospiti())
        ' A group's Id is the head's Id followed by a 0 (24000001 gives 240000010), and the head
        ' is the first guest inside it.
        Assert.Contains("<Gruppo IdGruppo=""240000010"">" & vbCrLf & "<Ospite Id = ""24000001""", Finestra.TextBox5.Text)
        Assert.Contains("<Gruppo IdGruppo=""240000100"">" & vbCrLf & "<Ospite Id = ""24000010""", Finestra.TextBox5.Text)
        Assert.Contains("<Gruppo IdGruppo=""240000050"">" & vbCrLf & "<Ospite Id = ""24000005""", Finestra.TextBox5.Text)
        ' Exactly three groups, two families and one group, close right after a guest.
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(Finestra.TextBox5.Text, "</Ospite>\s*</Gruppo>").Count)
        Assert.Equal(8, Esiti())
        Assert.Equal("8 di 8", Finestra.Label4.Text)
    End Sub

    <Fact>
    Public Sub InvioPartenzeMandaGliOspitiPartitiNelPeriodo()
        ' Only guests with Partito "S" are expected in the departure message, so 21 and 23 are
        ' sent but 22 is not.
        Ospite(Attuali, 21, "20240201", "20240210", "DataPartenzaReale", "20240205", "Partito", "S", "CodIDS", 7)
        Ospite(Attuali, 22, "20240202", "20240204")
        Ospite(Storico, 24000023, "20240203", "20240206", "Partito", "S", "CodIDS", 7)
        Periodo(#2/1/2024#, #2/29/2024#)
        ' The period's arrivals are sent before the departures are.
        Finestra.Button8.PerformClick()

        Finestra.Button9.PerformClick()

        ' The nights run from arrival to the real departure (1 to 5 gives 4, 3 to 6 gives 3), and
        ' the place codes come through blank.
        Assert.Equal({"24000021:16|2024-02-05| | | ||0.00|4", "24000023:16|2024-02-06| | | ||0.00|3"}, Ospiti())
        Assert.Contains("<Aggiornamento CodiceEsercizio = ""CLI001"" >", Finestra.TextBox5.Text)
        Assert.Equal(2, Esiti())
    End Sub

    <Fact>
    Public Sub InvioCancellazioneElencaLeSchedineDelPeriodo()
        Ospite(Attuali, 31, "20240305", "20240306")
        Ospite(Storico, 24000033, "20240310", "20240312")
        Ospite(Storico, 24000034, "20240401", "20240402")
        Periodo(#3/1/2024#, #3/31/2024#)
        ' Guest 24000034 arrives in April, so it falls outside the March period and is not listed
        ' for deletion.
        Finestra.Button8.PerformClick()

        Finestra.Button10.PerformClick()

        Assert.Contains("<Eliminazione >" & vbCrLf & "<Alloggiato Id = ""24000031"" />" & vbCrLf & "<Alloggiato Id = ""24000033"" />" & vbCrLf & "</Eliminazione >", Finestra.TextBox5.Text)
        Assert.Equal(2, Esiti())
        Assert.Equal("2 di 2", Finestra.Label4.Text)
    End Sub

    <Fact>
    Public Sub InvioLetturaRiportaLeSchedineMandate()
        Ospite(Attuali, 41, "20240402", "20240405")
        Periodo(#4/1/2024#, #4/30/2024#)
        Finestra.Button8.PerformClick()

        Finestra.Button11.PerformClick()

        ' The read request carries the period from the pickers as a date range.
        Assert.Contains("<DateRange Start=""2024-04-01"" End=""2024-04-30""/>", Finestra.TextBox5.Text)
        ' The response returns the guest that the arrival send had just delivered.
        Assert.Contains("<Ospite Id=""24000041""", Finestra.TextBox4.Text)
        Assert.Contains("<DataDiArrivo>2024-04-02</DataDiArrivo>", Finestra.TextBox4.Text)
    End Sub
End Class
