' Regole delle routine su cui poggiano gli invii, nei rami che gli invii di prova non toccano.
Public Class RoutineTest
    Inherits Ambiente

    <Fact>
    Public Sub ICodiciDeiLuoghiRicadonoSuiCodiciVari()
        Inserisci("Comuni.MDB", "CodiciVari", "Tipo", 3, "Sigla", "AQ", "Descrizione", "L'AQUILA", "CodicePS", "066049")
        Inserisci("Comuni.MDB", "CodiciVari", "Tipo", 0, "Sigla", "CH", "Descrizione", "SVIZZERA", "CodicePS", "100000241")
        ' The lookup ignores case and finds the Tipo 3 entry by its description.
        Assert.Equal("066049", CodComune1("l'aquila"))
        ' A country's name yields a single space as the municipality code.
        Assert.Equal(" ", CodComune1("SVIZZERA"))
        Assert.Equal("100000241", CodStato1("Svizzera"))
        ' The province lookup gives a single space even though a Tipo 3 entry has Sigla AQ.
        Assert.Equal(" ", CodProv("AQ"))
    End Sub

    <Fact>
    Public Sub CognomeDivideIlNomeAgliUltimiSpazi()
        ' Position 0 gives the last word, 1 everything before the last space, and 2 and 3 the
        ' second-last and third-last words.
        Assert.Equal({"CC", "AA BB", "BB", "AA"}, {0, 1, 2, 3}.Select(Function(p) Cognome("AA BB CC", p)))
        Assert.Equal("", Cognome("   ", 3))
        ' A single word is returned only at position 0; every other position gives an empty
        ' string.
        Assert.Equal({"ROSSI", "", "", ""}, {0, 1, 2, 3}.Select(Function(p) Cognome("ROSSI", p)))
        Assert.Equal("COMO", Cognome("COMO CO", 2))
    End Sub
End Class
