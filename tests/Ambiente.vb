' Base dei test: per ogni test una cartella dati nuova (SHDATI), la finestra principale aperta
' come all'avvio, con la struttura del file di setup 1 scelta, e il servizio simulato in ascolto
' sulla porta del file di setup (http_proxy vi porta anche le richieste all'indirizzo fisso).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class Ambiente
    Implements IDisposable

    Private Shared Avviato As Boolean
    Protected ReadOnly Finestra As SOLSANOR_RiceistatDT

    Protected Sub New()
        If Not Avviato Then
            ServizioWeb.ServizioWeb.Avvia("8089")
            Directory.CreateDirectory(Path.Combine(Application.StartupPath, "SOLSANOR_RiceIstat"))
            Avviato = True
        End If
        Dim Dati As String = Path.Combine(Path.GetTempPath(), "DalreDex_" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(Dati)
        Environment.SetEnvironmentVariable("SHDATI", Dati)
        Finestra = My.Forms.SOLSANOR_RiceistatDT
        Finestra.Show()
        Finestra.ComboBox1.SelectedIndex = 1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finestra.Close()
    End Sub

    ' Aggiunge un record alla tabella: coppie nome del campo, valore.
    Protected Shared Sub Inserisci(Db As String, Tabella As String, ParamArray Campi() As Object)
        Dim D As DAO.Database = DAODBEngine_definst.OpenDatabase(Environ("SHDATI") & Db)
        Dim Rs As DAO.Recordset = D.OpenRecordset(Tabella)
        Rs.AddNew()
        For i As Integer = 0 To Campi.Length - 1 Step 2
            Rs.Fields(Campi(i)).Value = Campi(i + 1)
        Next
        Rs.Update()
        D.Close()
    End Sub

    ' I record che soddisfano il criterio, ciascuno come i campi chiesti uniti da "|".
    Protected Shared Function Leggi(Db As String, Tabella As String, Criterio As String, ParamArray Campi() As String) As List(Of String)
        Dim Righe As New List(Of String)
        Dim D As DAO.Database = DAODBEngine_definst.OpenDatabase(Environ("SHDATI") & Db)
        Dim Rs As DAO.Recordset = D.OpenRecordset(Tabella)
        Rs.FindFirst(Criterio)
        While Not Rs.NoMatch
            Righe.Add(String.Join("|", Array.ConvertAll(Campi, Function(c) Rs.Fields(c).Value.ToString())))
            Rs.FindNext(Criterio)
        End While
        D.Close()
        Return Righe
    End Function
End Class
