''' <summary>
''' Tests the state the application is in once it has started. The first combo box lists
''' "&lt;nessuna&gt;" followed by the single structure, and each expected Access database under
''' SHDATI opens with its tables. The second test writes a .DBT definition and creates the database
''' from it, then adds one row. It then extends the definition with a new field and a new table and
''' runs creation again, checking that the old row survives and the new table takes rows.
''' </summary>
Public Class AvvioTest
    Inherits Ambiente

    <Fact>
    Public Sub AvvioElencaLeStruttureECreaIDatabase()
        Assert.Equal({"<nessuna>", "001 Hotel Prova"}, Finestra.ComboBox1.Items.Cast(Of String)())
        Dim Tabelle As New Dictionary(Of String, String()) From {
            {"SOLSANOR_RICEISTAT.MDB", {"TipoTurismo", "TipoPrenotazione", "Mezzi", "Comuni", "Stati", "Imposta"}},
            {"Comuni.MDB", {"CodiciVari"}}, {"Ids.MDB", {"Generale"}}, {"VociFattura.MDB", {"VociFattura"}},
            {"Scheda_Cliente.MDB", {"Scheda_Cliente"}}, {"SchedaStoricoClienti.MDB", {"Scheda_Cliente"}}}
        For Each Db As KeyValuePair(Of String, String()) In Tabelle
            ' The SHDATI value is joined straight to the file name with no separator between them.
            Dim D As DAO.Database = DAODBEngine_definst.OpenDatabase(Environ("SHDATI") & Db.Key)
            For Each Tabella As String In Db.Value
                ' A missing table makes the TableDefs lookup raise an error, so the test fails
                ' there rather than at the Equal.
                Assert.Equal(Tabella, D.TableDefs(Tabella).Name)
            Next
            D.Close()
        Next
    End Sub

    <Fact>
    Public Sub UnaNuovaCreazioneCompletaIlDatabaseDallaDefinizione()
        Directory.CreateDirectory("PROVA")
        File.WriteAllText("PROVA/Prova.DBT", "Prova" & vbCrLf & "[Clienti]" & vbCrLf & "1,Codice,4,0," & vbCrLf & "2,Nome,10,50,")
        CreazioneDatabase("PROVA\Prova")
        Inserisci("Prova.MDB", "Clienti", "Codice", 7, "Nome", "Rossi")
        File.AppendAllText("PROVA/Prova.DBT", vbCrLf & "3,Citta,10,50," & vbCrLf & "[Camere]" & vbCrLf & "1,Numero,10,10,")
        ' The second run reads the same definition file, now with the Citta field and the [Camere]
        ' section appended.
        CreazioneDatabase("PROVA\Prova")
        Inserisci("Prova.MDB", "Camere", "Numero", "101")
        ' The trailing empty field shows that Citta exists on the old row but has no value.
        Assert.Equal({"7|Rossi|"}, Leggi("Prova.MDB", "Clienti", "Codice = 7", "Codice", "Nome", "Citta"))
        Assert.Equal({"101"}, Leggi("Prova.MDB", "Camere", "Numero = '101'", "Numero"))
    End Sub
End Class
