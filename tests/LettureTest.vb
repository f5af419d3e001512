' Letture degli elenchi dal servizio simulato, coi pulsanti della finestra principale.
Public Class LettureTest
    Inherits Ambiente

    Private Const Db As String = "SOLSANOR_RICEISTAT.MDB"

    <Fact>
    Public Sub LetturaStruttureMostraQuelleDellaSoftwareHouse()
        Dim Cartella As String = Path.Combine(Application.StartupPath, "SOLSANOR_RiceIstat")
        ' Older saved responses are removed so that Single at the end finds only the file written
        ' by this click.
        Array.ForEach(Directory.GetFiles(Cartella, "ResLettStrutture_*.xml"), AddressOf File.Delete)
        Finestra.Button1.PerformClick()
        Assert.Contains("<Nome>Hotel Prova</Nome>", Finestra.TextBox4.Text)
        Assert.Contains("<Nome>Albergo Lago</Nome>", Finestra.TextBox4.Text)
        ' The simulated service lists one more structure, which must not be shown.
        Assert.DoesNotContain("Pensione Mare", Finestra.TextBox4.Text)
        Assert.Contains("<MTO_PmsRQ>", Finestra.TextBox5.Text)
        Assert.Contains("<Nome>Albergo Lago</Nome>", File.ReadAllText(Directory.GetFiles(Cartella, "ResLettStrutture_*.xml").Single()))
    End Sub

    <Fact>
    Public Sub LetturaStatiSostituisceGliStatiDellaStruttura()
        ' The rows for hotel 1 are replaced wholesale, so 999 VECCHIO disappears, while the hotel
        ' 2 row is left untouched.
        Inserisci(Db, "Stati", "NumeroHotel", 1, "IdStato", "999", "Description", "VECCHIO")
        Inserisci(Db, "Stati", "NumeroHotel", 2, "IdStato", "888", "Description", "ALTRO")
        Finestra.Button2.PerformClick()
        Assert.Equal({"100000100|ITALIA", "100000216|GERMANIA", "100000215|FRANCIA"}, Leggi(Db, "Stati", "NumeroHotel = 1", "IdStato", "Description"))
        Assert.Equal({"888|ALTRO"}, Leggi(Db, "Stati", "NumeroHotel = 2", "IdStato", "Description"))
    End Sub

    <Fact>
    Public Sub LetturaComuniTieneGliZeriIniziali()
        Finestra.Button3.PerformClick()
        ' The leading zeros kept in IdComune and CodProv show that the codes are stored as text.
        Assert.Equal({"015146|MILANO|015|MI", "013075|COMO|013|CO", "099014|RIMINI|099|RN"}, Leggi(Db, "Comuni", "NumeroHotel = 1", "IdComune", "Description", "CodProv", "Prov"))
    End Sub

    <Fact>
    Public Sub LetturaTipoTurismo()
        Finestra.Button4.PerformClick()
        Assert.Equal({"1|Affari", "2|Cultura"}, Leggi(Db, "TipoTurismo", "NumeroHotel = 1", "IdTipoTur", "Description"))
    End Sub

    <Fact>
    Public Sub LetturaTipoPrenotazione()
        Finestra.Button5.PerformClick()
        Assert.Equal({"1|Diretta", "2|Agenzia"}, Leggi(Db, "TipoPrenotazione", "NumeroHotel = 1", "IdTipoPre", "Description"))
    End Sub

    <Fact>
    Public Sub LetturaMezzi()
        Finestra.Button6.PerformClick()
        Assert.Equal({"1|Auto", "2|Treno", "3|Aereo"}, Leggi(Db, "Mezzi", "NumeroHotel = 1", "IdMezzi", "Description"))
    End Sub

    <Fact>
    Public Sub LetturaImpostaSalvaLeRegoleDelComune()
        Finestra.Button7.PerformClick()
        ' For E1 the missing value and the voce description are stored as a single space, with
        ' CodVoce 0.
        Assert.Equal({"A1|2.00|Adulti|Imposta ordinaria per persona e per notte|0| ", "E1| |Esenti|Minori di 18 anni|0| "},
                     Leggi(Db, "Imposta", "NumeroHotel = 1", "CodImposta", "ValImposta", "TipoImposta", "Description", "CodVoce", "DescVoce"))
    End Sub
End Class
