''' <summary>
''' Links each tax code in the Imposta table of SOLSANOR_RICEISTAT.MDB for hotel 1 to an invoice
''' item from VociFattura in department 'IDS'. On load it fills a list with fixed-width rows, fills
''' the tax-code combo, and fills an item combo whose entries are the code padded to 6 columns
''' followed by the description. Picking a list row or a tax code loads the editing fields. Picking
''' an item fills its description. Saving writes CodVoce and DescVoce back and rebuilds the list.
''' Each handler opens and closes its own database under the folder named by the SHDATI environment
''' variable.
''' </summary>
Public Class SOLSANOR_RI_ParImp
    Public Db1 As DAO.Database
    Public Rs1 As DAO.Recordset
    Public Riga As String
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub SOLSANOR_RI_ParImp_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim Db2 As DAO.Database = SOLSANOR_RI_routine.DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SOLSANOR_RICEISTAT.MDB")
        Dim Rs2 As DAO.Recordset = Db2.OpenRecordset("Imposta", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ListBox1.Items.Clear()
        ComboBox1.Items.Clear()
        Riga = ""
        

        ' FindFirst and FindNext walk every row with NumeroHotel = 1, and the loop stops once
        ' NoMatch turns true.
        Rs2.FindFirst("NumeroHotel = 1")

        While Rs2.NoMatch = False
            ComboBox1.Items.Add(Rs2.Fields("CodImposta").Value)
            ' The row layout is: tax code padded to 5 columns, value to 10, type cut and padded to
            ' 50, item code to 6, and description cut to 30 then padded to 50. The item code
            ' therefore starts at column 66 (5+10+50+1). Codes longer than 5 or values longer than
            ' 10 characters would give Space a negative count.
            Riga = Rs2.Fields("CodImposta").Value & Space(5 - Len(Rs2.Fields("CodImposta").Value))
            Riga &= Rs2.Fields("ValImposta").Value & Space(10 - Len(Rs2.Fields("ValImposta").Value))
            Riga &= Strings.Left(Rs2.Fields("TipoImposta").Value.ToString, 50) & Space(50 - Len(Strings.Left(Rs2.Fields("TipoImposta").Value.ToString, 50)))
            Riga &= Rs2.Fields("CodVoce").Value.ToString & Space(6 - Len(Rs2.Fields("CodVoce").Value.ToString))
            Riga &= Strings.Left(Rs2.Fields("DescVoce").Value.ToString, 30) & Space(50 - Len(Strings.Left(Rs2.Fields("DescVoce").Value.ToString, 30)))
            ListBox1.Items.Add(Riga)
            Rs2.FindNext("NumeroHotel = 1")

        End While
        Db2.Close()


        Db2 = SOLSANOR_RI_routine.DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "VOCIFATTURA.MDB")
        Rs2 = Db2.OpenRecordset("Select NumeroHotel,Codice,Descrizione from VociFattura Where NumeroHotel = 1 and Reparto = 'IDS' Order by Codice;", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ComboBox2.Items.Clear()
        ' "0" is a placeholder meaning no item, and Button1 refuses to save while it is shown.
        ComboBox2.Items.Add("0")
        Rs2.FindFirst("NumeroHotel = 1")
        While Not Rs2.NoMatch
            ' The code is trimmed and padded to 6 columns, so its digits sit inside the first 5
            ' characters that other handlers read with Val.
            ComboBox2.Items.Add(Rs2.Fields("Codice").Value.ToString.Trim & Space(6 - Len(Rs2.Fields("Codice").Value.ToString.Trim)) & Rs2.Fields("Descrizione").Value)
            Rs2.FindNext("NumeroHotel = 1")
        End While
        ComboBox2.Text = ComboBox2.Items(0)
        Db2.Close()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

        ' The first 3 characters give the tax code. Mid from column 66 for 36 characters takes the
        ' 6-column item code plus up to 30 description characters, matching ComboBox2's entry
        ' format.
        ComboBox1.Text = Strings.Left(ListBox1.Text, 3).Trim
        ComboBox2.Text = Mid(ListBox1.Text, 66, 36).Trim
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        Dim Db2 As DAO.Database = SOLSANOR_RI_routine.DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "VOCIFATTURA.MDB")
        Dim rs2 As DAO.Recordset = Db2.OpenRecordset("Select NumeroHotel,Codice,Descrizione from VociFattura Where NumeroHotel = 1 and Reparto = 'IDS' Order by Codice;", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' Val reads the leading number, so "12    Minibar" becomes 12 and "0" becomes 0. Codice is
        ' compared as a number.
        rs2.FindFirst("NumeroHotel = 1 and Codice = " & Val(Strings.Left(ComboBox2.Text, 5)))
        If rs2.NoMatch = False Then
            TextBox5.Text = rs2.Fields("Descrizione").Value
        Else
            TextBox5.Text = " "
        End If
        Db2.Close()
        ' Restores the narrow width after a choice, the same width MouseLeave sets.
        ComboBox2.Width = 74
    End Sub

    Private Sub ComboBox1_SelectedValueChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedValueChanged
        Db1 = SOLSANOR_RI_routine.DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SOLSANOR_RiceIstat.MDB")
        Rs1 = Db1.OpenRecordset("Imposta", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' Doubling single quotes keeps the code valid inside the quoted criterion.
        Rs1.FindFirst("CodImposta = '" & Replace(Strings.Left(ComboBox1.Text, 3).Trim, "'", "''") & "'")
        If Rs1.NoMatch = False Then
            TextBox2.Text = Rs1.Fields("ValImposta").Value
            TextBox3.Text = Rs1.Fields("TipoImposta").Value
            ' Rebuilds the text in the same code-plus-description layout as the combo entries.
            ComboBox2.Text = Trim(Rs1.Fields("CodVoce").Value & Space(6 - Len(Rs1.Fields("CodVoce").Value.ToString)) & Rs1.Fields("DescVoce").Value)
            TextBox5.Text = Rs1.Fields("DescVoce").Value
        Else
            TextBox2.Text = " "
            TextBox3.Text = " "
            ' With no matching tax code, the item falls back to the "0" placeholder, which blocks
            ' saving.
            ComboBox2.Text = "0"
            TextBox5.Text = " "
        End If
        Db1.Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Saving needs a non-blank tax code and a chosen item other than the placeholder.
        If ComboBox1.Text.Trim > "" And ComboBox2.Text.Trim <> "0" Then
            Db1 = SOLSANOR_RI_routine.DAODBEngine_definst.Workspaces(0).OpenDatabase(Environ("SHDATI") & "SOLSANOR_RiceIstat.MDB")
            Rs1 = Db1.OpenRecordset("Imposta", DAO.RecordsetTypeEnum.dbOpenDynaset)
            Rs1.FindFirst("CodImposta = '" & Replace(Strings.Left(ComboBox1.Text, 3).Trim, "'", "''") & "'")
            If Rs1.NoMatch = False Then
                Rs1.Edit()
                ' Only the numeric code from the first 5 characters is stored, and the description
                ' comes from TextBox5.
                Rs1.Fields("CodVoce").Value = Val(Strings.Left(ComboBox2.Text, 5))
                Rs1.Fields("DescVoce").Value = TextBox5.Text
                Rs1.Update()
            End If
            ' The list is rebuilt from the same recordset so it shows the updated values, using
            ' the same column layout as the load handler.
            ListBox1.Items.Clear()
            Riga = ""
            Rs1.FindFirst("NumeroHotel = 1")
            While Rs1.NoMatch = False
                Riga = Rs1.Fields("CodImposta").Value & Space(5 - Len(Rs1.Fields("CodImposta").Value))
                Riga &= Rs1.Fields("ValImposta").Value & Space(10 - Len(Rs1.Fields("ValImposta").Value))
                Riga &= Strings.Left(Rs1.Fields("TipoImposta").Value.ToString, 50) & Space(50 - Len(Strings.Left(Rs1.Fields("TipoImposta").Value.ToString, 50)))
                Riga &= Rs1.Fields("CodVoce").Value.ToString & Space(6 - Len(Rs1.Fields("CodVoce").Value.ToString))
                Riga &= Strings.Left(Rs1.Fields("DescVoce").Value.ToString, 30) & Space(50 - Len(Strings.Left(Rs1.Fields("DescVoce").Value.ToString, 30)))
                ListBox1.Items.Add(Riga)
                Rs1.FindNext("NumeroHotel = 1")

            End While
            Db1.Close()
        Else
            MsgBox("Dati incompleti, registrazione non effettuata!", MsgBoxStyle.Critical, "Salva modifiche")
        End If

    End Sub

    Private Sub ComboBox2_MouseHover(sender As System.Object, e As System.EventArgs) Handles ComboBox2.MouseHover
        ' Widens the combo while hovered so long descriptions can be read. MouseLeave and a
        ' selection shrink it back to 74.
        ComboBox2.Width = 364
    End Sub

    Private Sub ComboBox2_MouseLeave(sender As System.Object, e As System.EventArgs) Handles ComboBox2.MouseLeave
        ComboBox2.Width = 74
    End Sub
End Class
