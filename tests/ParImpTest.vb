' Parametri dell'imposta di soggiorno: la finestra si apre col pulsante della principale e i passi
' si compiono mentre è aperta.
Public Class ParImpTest
    Inherits Ambiente

    <Fact>
    Public Sub ParametriImpostaSalvaLaVoceDellaRegolaScelta()
        ' Only the rules of hotel 1 are expected in the list, so X9 of hotel 2 stays out.
        Inserisci("SOLSANOR_RICEISTAT.MDB", "Imposta", "NumeroHotel", 1, "CodImposta", "A1", "ValImposta", "2.00", "TipoImposta", "Adulti", "CodVoce", 12345, "DescVoce", "Imposta di soggiorno")
        Inserisci("SOLSANOR_RICEISTAT.MDB", "Imposta", "NumeroHotel", 1, "CodImposta", "E1", "ValImposta", " ", "TipoImposta", "Esenti", "CodVoce", 0, "DescVoce", " ")
        Inserisci("SOLSANOR_RICEISTAT.MDB", "Imposta", "NumeroHotel", 2, "CodImposta", "X9", "ValImposta", "9.00", "TipoImposta", "Altra", "CodVoce", 0, "DescVoce", " ")
        ' Only the IDS voce is expected among the choices, after a leading "0"; the BAR voce is
        ' left out.
        Inserisci("VociFattura.MDB", "VociFattura", "NumeroHotel", 1, "Codice", 12345, "Descrizione", "Imposta di soggiorno", "Reparto", "IDS")
        Inserisci("VociFattura.MDB", "VociFattura", "NumeroHotel", 1, "Codice", 60, "Descrizione", "Bar", "Reparto", "BAR")
        Dim Elenco As New List(Of String)
        Dim Voci As New List(Of String)
        Dim VoceA1 As String = ""
        Dim Errore As Exception = Nothing
        Dim Finestra2 As SOLSANOR_RI_ParImp = My.Forms.SOLSANOR_RI_ParImp
        ' The steps run from Shown because the form must be open. An exception is kept and
        ' rethrown after the click returns, so it fails the test instead of being lost inside the
        ' handler.
        AddHandler Finestra2.Shown,
            Sub()
                Try
                    Voci.AddRange(Finestra2.ComboBox2.Items.Cast(Of String)())
                    ' Choosing rule A1 brings up its stored voce 12345, which is read back as
                    ' VoceA1.
                    Finestra2.ComboBox1.SelectedIndex = 0
                    VoceA1 = Finestra2.ComboBox2.Text
                    ' The E1 rule is selected in the list and given voce 12345 before saving.
                    Finestra2.ListBox1.SelectedIndex = 1
                    Finestra2.ComboBox2.SelectedIndex = 1
                    Finestra2.Button1.PerformClick()
                    Elenco.AddRange(Finestra2.ListBox1.Items.Cast(Of String)().Select(Function(r) r.TrimEnd()))
                Catch ex As Exception
                    Errore = ex
                End Try
                Finestra2.Close()
            End Sub

        Finestra.Button12.PerformClick()

        If Errore IsNot Nothing Then Throw Errore
        Assert.Equal({"0", "12345 Imposta di soggiorno"}, Voci)
        Assert.Equal("12345 Imposta di soggiorno", VoceA1)
        ' The list rows are fixed-width columns, so trailing padding is trimmed before comparing.
        Assert.Equal({"A1   2.00      Adulti" & Space(44) & "12345 Imposta di soggiorno", "E1             Esenti" & Space(44) & "12345 Imposta di soggiorno"}, Elenco)
        ' After the save both rules carry voce 12345 and its description.
        Assert.Equal({"A1|12345|Imposta di soggiorno", "E1|12345|Imposta di soggiorno"}, Leggi("SOLSANOR_RICEISTAT.MDB", "Imposta", "CodVoce = 12345", "CodImposta", "CodVoce", "DescVoce"))
    End Sub
End Class
