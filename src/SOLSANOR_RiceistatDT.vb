''' <summary>
''' Fills ComboBox1 with one entry per setup file in the IMPOSTAZIONI folder, and runs
''' CreazioneDatabase for each .DBT definition in the DBT folder, each time the form loads. Buttons
''' 1 to 7 call the reading routines with no arguments. Buttons 8 to 11 pass the two date pickers'
''' texts as a range to the sending routines. Button 12 opens SOLSANOR_RI_ParImp modally and button
''' 13 closes the form.
''' </summary>
Public Class SOLSANOR_RiceistatDT

    Private Sub SOLSANOR_RiceistatDT_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Ogni struttura compare come numero del file di setup su tre cifre, uno spazio e il nome
        ' (settima riga): le routine ritrovano il file con Val dei primi tre caratteri.
        ComboBox1.Items.Clear()
        ' Index 0 stands for no structure and is the entry selected once the list is filled.
        ComboBox1.Items.Add("<nessuna>")
        ' IMPOSTAZIONI and DBT are relative paths, so they are resolved against the current
        ' working directory.
        For Each FileSetup As String In Directory.GetFiles("IMPOSTAZIONI", "SOLSANOR_RI_Setup*.txt")
            ' Mid from character 18 skips the 17-character prefix, so SOLSANOR_RI_Setup12.txt
            ' gives Val("12.txt") = 12 and the entry begins "012 ". A name with no digits there
            ' gives 000, and a file with fewer than seven lines throws and stops the load.
            ComboBox1.Items.Add(Format(Val(Mid(Path.GetFileName(FileSetup), 18)), "000") & " " & File.ReadAllLines(FileSetup)(6))
        Next
        ComboBox1.SelectedIndex = 0

        'Creazione o completamento dei database dalle loro definizioni
        For Each FileDef As String In Directory.GetFiles("DBT", "*.DBT")
            ' Passes the definition's path without its extension, for example DBT\ANAGRAFE for
            ' DBT\ANAGRAFE.DBT.
            CreazioneDatabase("DBT\" & Path.GetFileNameWithoutExtension(FileDef))
        Next
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        LetturaStrutture()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        LetturaStati()
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        LetturaComuni()
    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        LetturaTipoTurismo()
    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        LetturaTipoPrenotazione()
    End Sub

    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        LetturaMezzi()
    End Sub

    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        LetturaImposta()
    End Sub

    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        ' Text is the picker's display string, not a Date, so changing the pickers' Format changes
        ' what the routines receive.
        InvioArrivi(DateTimePicker1.Text, DateTimePicker2.Text)
    End Sub

    Private Sub Button9_Click(sender As System.Object, e As System.EventArgs) Handles Button9.Click
        InvioPartenze(DateTimePicker1.Text, DateTimePicker2.Text)
    End Sub

    Private Sub Button10_Click(sender As System.Object, e As System.EventArgs) Handles Button10.Click
        InvioCancellazione(DateTimePicker1.Text, DateTimePicker2.Text)
    End Sub

    Private Sub Button11_Click(sender As System.Object, e As System.EventArgs) Handles Button11.Click
        InvioLettura(DateTimePicker1.Text, DateTimePicker2.Text)
    End Sub

    Private Sub Button12_Click(sender As System.Object, e As System.EventArgs) Handles Button12.Click
        ' ShowDialog on the default instance blocks this form until that dialog closes.
        SOLSANOR_RI_ParImp.ShowDialog()
    End Sub

    Private Sub Button13_Click(sender As System.Object, e As System.EventArgs) Handles Button13.Click
        Me.Close()
    End Sub
End Class
