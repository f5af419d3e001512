' Loads coded reference lists into a local Access database and turns names, flags and numbers into
' those codes. ElaboraDati uses the module-level Db1 and Rs1 to clear and refill one table of
' SOLSANOR_RICEISTAT.MDB from tagged text. The lookup functions read that table back by name or
' code, and CodComune1 and CodStato1 fall back to the CodiciVari table of Comuni.mdb. Each lookup
' opens and closes its own database under the folder held in the SHDATI environment variable, so
' calls need no set-up order. CodiciTassa fills the shared fields TipoTassa, ggTassa and ValTassa
' instead of returning a value.
Option Explicit On

Imports DAO
Imports VB = Microsoft.VisualBasic

Partial Module SOLSANOR_RI_routine


    ''' <summary>
    ''' Replaces the NumeroHotel = 1 rows of one table with the records found in Testo, which is
    ''' scanned as plain text for tags rather than parsed as XML.
    ''' </summary>
    Public Sub ElaboraDati(Tipo As String, Testo As String)
        ' SHDATI is joined to the file name with no separator added, so its value must already end
        ' with one.
        Db1 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "SOLSANOR_RICEISTAT.MDB")
        ' TT, TP, MT, CO, ST and IM each select a table; the same code picks the parser in the
        ' second Select.
        Select Case Tipo
            Case "TT"
                Rs1 = Db1.OpenRecordset("TipoTurismo", RecordsetTypeEnum.dbOpenDynaset)
            Case "TP"
                Rs1 = Db1.OpenRecordset("TipoPrenotazione", RecordsetTypeEnum.dbOpenDynaset)
            Case "MT"
                Rs1 = Db1.OpenRecordset("Mezzi", RecordsetTypeEnum.dbOpenDynaset)
            Case "CO"
                Rs1 = Db1.OpenRecordset("Comuni", RecordsetTypeEnum.dbOpenDynaset)
            Case "ST"
                Rs1 = Db1.OpenRecordset("Stati", RecordsetTypeEnum.dbOpenDynaset)
            Case "IM"
                Rs1 = Db1.OpenRecordset("Imposta", RecordsetTypeEnum.dbOpenDynaset)

        End Select
        ' Every row with NumeroHotel = 1 is removed before inserting, so a call replaces the list
        ' instead of adding to it. FindFirst restarts from the top after each Delete because the
        ' deleted row is no longer a valid position.
        Rs1.FindFirst("NumeroHotel = 1")
        While Rs1.NoMatch = False
            Rs1.Delete()
            Rs1.FindFirst("NumeroHotel = 1")
        End While
        Dim pos As Integer
        Dim Id As String
        Dim Des As String
        Dim Des1 As String
        Select Case Tipo
            Case "MT"
                ' Each value is read one character at a time up to the next "<". A value therefore
                ' cannot contain "<", and text such as "&amp;" is stored without decoding. Within
                ' each record the tags must appear in the order searched.
                pos = InStr(Testo, "<MezzoDiTrasporto>")
                ' InStr returns 0 when no further opening tag exists, which ends the loop; an
                ' input with no record leaves the table empty for NumeroHotel 1.
                While pos > 0
                    ' The searches run forward from the last position read, so each Id found
                    ' belongs to the current record. Adding the tag length, 4 for "<Id>", puts pos
                    ' on the first value character: for "<Id>7</Id>" the scan collects "7".
                    pos = InStr(pos + 1, Testo, "<Id>")
                    pos = pos + 4
                    Id = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Id = Id & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    pos = InStr(pos + 1, Testo, "<Descrizione>")
                    pos = pos + 13
                    Des = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des = Des & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While
                    Rs1.AddNew()
                    Rs1.Fields("NumeroHotel").Value = 1
                    ' Val turns "05" into 5 and any non-numeric text into 0, so leading zeros are
                    ' not kept in IdMezzi.
                    Rs1.Fields("IdMezzi").Value = Val(Id)
                    Rs1.Fields("Description").Value = Des
                    Rs1.Update()
                    ' Starting from pos + 1, just past the last value read, finds the next record
                    ' rather than the current one again.
                    pos = InStr(pos + 1, Testo, "<MezzoDiTrasporto>")
                End While

            ' Same scan as the MT case, with the TipoTurismo tag and the IdTipoTur field.
            Case "TT"
                pos = InStr(Testo, "<TipoTurismo>")
                While pos > 0
                    pos = InStr(pos + 1, Testo, "<Id>")
                    pos = pos + 4
                    Id = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Id = Id & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    pos = InStr(pos + 1, Testo, "<Descrizione>")
                    pos = pos + 13
                    Des = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des = Des & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While
                    Rs1.AddNew()
                    Rs1.Fields("NumeroHotel").Value = 1
                    Rs1.Fields("IdTipoTur").Value = Val(Id)
                    Rs1.Fields("Description").Value = Des
                    Rs1.Update()
                    pos = InStr(pos + 1, Testo, "<TipoTurismo>")
                End While
            ' Same scan again, with the TipoPrenotazione tag and the IdTipoPre field.
            Case "TP"
                pos = InStr(Testo, "<TipoPrenotazione>")
                While pos > 0
                    pos = InStr(pos + 1, Testo, "<Id>")
                    pos = pos + 4
                    Id = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Id = Id & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    pos = InStr(pos + 1, Testo, "<Descrizione>")
                    pos = pos + 13
                    Des = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des = Des & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While
                    Rs1.AddNew()
                    Rs1.Fields("NumeroHotel").Value = 1
                    Rs1.Fields("IdTipoPre").Value = Val(Id)
                    Rs1.Fields("Description").Value = Des
                    Rs1.Update()
                    pos = InStr(pos + 1, Testo, "<TipoPrenotazione>")
                End While
            ' Records are Residenza blocks with Codice and Nome, where 8 and 6 are the tag
            ' lengths. Id is stored as text, so leading zeros survive, unlike the Val conversions
            ' above.
            Case "ST"
                pos = InStr(Testo, "<Residenza>")
                While pos > 0
                    pos = InStr(pos + 1, Testo, "<Codice>")
                    pos = pos + 8
                    Id = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Id = Id & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    pos = InStr(pos + 1, Testo, "<Nome>")
                    pos = pos + 6
                    Des = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des = Des & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While
                    Rs1.AddNew()
                    Rs1.Fields("NumeroHotel").Value = 1
                    Rs1.Fields("IdStato").Value = Id
                    Rs1.Fields("Description").Value = Des
                    Rs1.Update()
                    pos = InStr(pos + 1, Testo, "<Residenza>")
                End While

            ' Also reads Residenza blocks, but takes four values in order. The Prov and CodProv
            ' columns written here are what the CodProv function searches and returns.
            Case "CO"
                pos = InStr(Testo, "<Residenza>")
                While pos > 0
                    pos = InStr(pos + 1, Testo, "<Codice>")
                    pos = pos + 8
                    Id = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Id = Id & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While
                    pos = InStr(pos + 1, Testo, "<Nome>")
                    pos = pos + 6
                    Des = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des = Des & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    ' 14 and 16 are the lengths of "<CodProvincia>" and "<SiglaProvincia>".
                    pos = InStr(pos + 1, Testo, "<CodProvincia>")
                    pos = pos + 14
                    Des1 = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des1 = Des1 & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    pos = InStr(pos + 1, Testo, "<SiglaProvincia>")
                    pos = pos + 16
                    Dim Des2 As String = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des2 = Des2 & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    Rs1.AddNew()
                    Rs1.Fields("NumeroHotel").Value = 1
                    Rs1.Fields("IdComune").Value = Id
                    Rs1.Fields("Description").Value = Des
                    Rs1.Fields("CodProv").Value = Des1
                    Rs1.Fields("Prov").Value = Des2
                    Rs1.Update()

                    pos = InStr(pos + 1, Testo, "<Residenza>")
                End While

            Case "IM"

                pos = InStr(Testo, "<Regola>")
                While pos > 0
                    ' 24 is the length of "<CodiceImpostaSoggiorno>", so pos lands on its value.
                    pos = InStr(pos + 1, Testo, "<CodiceImpostaSoggiorno>")
                    pos = pos + 24
                    Id = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Id = Id & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While

                    ' Searching for "<Valore" without the closing bracket finds both the
                    ' self-closing and the normal form, and the 9-character compare tells them
                    ' apart. For "<Valore/>", pos + 8 lands on ">" and the next search starts just
                    ' after it. For "<Valore>12</Valore>", pos + 8 lands on "1".
                    pos = InStr(pos + 1, Testo, "<Valore")
                    If Mid(Testo, pos, 9) = "<Valore/>" Then
                        pos = pos + 8
                        Des = " "
                    Else
                        pos = pos + 8
                        Des = ""
                        While Mid(Testo, pos, 1) <> "<"
                            Des = Des & Mid(Testo, pos, 1)
                            pos = pos + 1
                        End While
                    End If
                    pos = InStr(pos + 1, Testo, "<Label>")
                    pos = pos + 7
                    Des1 = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des1 = Des1 & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While
                    pos = InStr(pos + 1, Testo, "<Descrizione>")
                    pos = pos + 13
                    Dim Des2 As String = ""
                    While Mid(Testo, pos, 1) <> "<"
                        Des2 = Des2 & Mid(Testo, pos, 1)
                        pos = pos + 1
                    End While
                    ' An empty "<Valore></Valore>" also becomes a single space, so ValImposta
                    ' never receives an empty string.
                    If Des = "" Then Des = " "
                    Rs1.AddNew()
                    Rs1.Fields("NumeroHotel").Value = 1
                    Rs1.Fields("CodImposta").Value = Id
                    Rs1.Fields("ValImposta").Value = Des
                    Rs1.Fields("TipoImposta").Value = Des1
                    ' Descrizione text longer than 200 characters is cut to its first 200.
                    Rs1.Fields("Description").Value = Left(Des2, 200)
                    ' Every row loaded here has CodVoce 0, so CodTassa matches these rows only
                    ' when called with 0.
                    Rs1.Fields("CodVoce").Value = 0
                    Rs1.Fields("DescVoce").Value = " "
                    Rs1.Update()
                    pos = InStr(pos + 1, Testo, "<Regola>")
                End While
        End Select
        ' Rs1 belongs to Db1 and is not read after this point.
        Db1.Close()
    End Sub

    ''' <summary>
    ''' A Prog with exactly 8 characters is returned unchanged; any other value is offset by the
    ''' year. For Prog = 123 and Anno = "24", the result is 24 * 1000000 + 123 = "24000123". That
    ''' result has 8 digits, so passing it back in returns it as is.
    ''' </summary>
    Public Function IdCliente(ByVal Prog As Integer, ByVal Anno As String) As String
        If Len(Prog.ToString) = 8 Then
            IdCliente = Prog.ToString
        Else
            IdCliente = (Prog + (Val(Anno) * 1000000)).ToString
        End If
    End Function
    ''' <summary>
    ''' The checks run in a fixed order and the first match wins. A row with CapoFamiglia = "S" gets
    ''' "17" even if it also has CapoGruppo = "S" or a CodiceCapoGruppo; only rows matching none of
    ''' the four tests get "16".
    ''' </summary>
    Public Function TipoAll(Rs As Recordset) As String
        If Rs.Fields("CapoFamiglia").Value = "S" Then
            TipoAll = "17"
            Exit Function
        End If
        If Rs.Fields("CapoGruppo").Value = "S" Then
            TipoAll = "18"
            Exit Function
        End If
        If Rs.Fields("CodiceCapoFamiglia").Value > 0 Then
            TipoAll = "19"
            Exit Function
        End If
        If Rs.Fields("CodiceCapoGruppo").Value > 0 Then
            TipoAll = "20"
            Exit Function
        End If
        TipoAll = "16"
    End Function

    ''' <summary>
    ''' Maps a province abbreviation to its province code through the Prov and CodProv columns that
    ''' ElaboraDati writes for Tipo "CO"; a single space means no match.
    ''' </summary>
    Public Function CodProv(ByVal Prov As String) As String
        Dim Db3 As Database
        Dim Rs3 As Recordset

        Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "SOLSANOR_RiceIstat.mdb")
        Rs3 = Db3.OpenRecordset("Comuni", RecordsetTypeEnum.dbOpenDynaset)
        ' Doubling single quotes keeps a value containing an apostrophe from ending the criteria
        ' string early.
        Rs3.FindFirst("Prov = '" & Replace(Prov, "'", "''") & "'")
        If Rs3.NoMatch = False Then
            CodProv = Rs3.Fields("CodProv").Value
        Else
            CodProv = " "
        End If
        Db3.Close()
    End Function

    ''' <summary>
    ''' Looks up a country abbreviation among the Tipo = 0 rows of CodiciVari in Comuni.mdb and
    ''' returns CodicePS, or a single space when none matches.
    ''' </summary>
    Public Function CodStato(ByVal SiglaStato As String) As String
        Dim Db3 As Database
        Dim Rs3 As Recordset

        Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "Comuni.mdb")
        Rs3 = Db3.OpenRecordset("CodiciVari", RecordsetTypeEnum.dbOpenDynaset)
        Rs3.FindFirst("Tipo = 0 and Sigla = '" & Replace(SiglaStato, "'", "''") & "'")
        If Rs3.NoMatch = False Then
            CodStato = Rs3.Fields("CodicePS").Value
        Else
            CodStato = " "
        End If
        Db3.Close()
    End Function

    ''' <summary>
    ''' Looks up a town by its exact name, first in the Comuni table loaded by ElaboraDati and then
    ''' among the Tipo = 3 rows of CodiciVari, returning a single space if neither has it.
    ''' </summary>
    Public Function CodComune1(ByVal NomeComune As String) As String
        Dim Db3 As Database
        Dim Rs3 As Recordset

        Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "SOLSANOR_RiceIstat.mdb")
        Rs3 = Db3.OpenRecordset("Comuni", RecordsetTypeEnum.dbOpenDynaset)
        Rs3.FindFirst("Description = '" & Replace(NomeComune, "'", "''") & "'")
        If Rs3.NoMatch = False Then
            CodComune1 = Rs3.Fields("IdComune").Value
            Db3.Close()
        Else
            ' Db3 is closed before it is reused for the second database, so only one file is open
            ' at a time.
            Db3.Close()
            Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "Comuni.mdb")
            Rs3 = Db3.OpenRecordset("CodiciVari", RecordsetTypeEnum.dbOpenDynaset)
            Rs3.FindFirst("Tipo = 3 and Descrizione = '" & Replace(NomeComune, "'", "''") & "'")
            If Rs3.NoMatch = False Then
                CodComune1 = Rs3.Fields("CodicePS").Value
            Else
                CodComune1 = " "
            End If

            Db3.Close()
        End If
    End Function

    ''' <summary>
    ''' Same two-step search as CodComune1, using the Stati table first and then the Tipo = 0 rows
    ''' of CodiciVari.
    ''' </summary>
    Public Function CodStato1(ByVal NomeStato As String) As String
        Dim Db3 As Database
        Dim Rs3 As Recordset

        Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "SOLSANOR_RiceIstat.mdb")
        Rs3 = Db3.OpenRecordset("Stati", RecordsetTypeEnum.dbOpenDynaset)
        Rs3.FindFirst("Description = '" & Replace(NomeStato, "'", "''") & "'")
        If Rs3.NoMatch = False Then
            CodStato1 = Rs3.Fields("IdStato").Value
            Db3.Close()
        Else
            Db3.Close()
            Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "Comuni.mdb")
            Rs3 = Db3.OpenRecordset("CodiciVari", RecordsetTypeEnum.dbOpenDynaset)
            Rs3.FindFirst("Tipo = 0 and Descrizione = '" & Replace(NomeStato, "'", "''") & "'")
            If Rs3.NoMatch = False Then
                CodStato1 = Rs3.Fields("CodicePS").Value
            Else
                CodStato1 = " "
            End If

            Db3.Close()
        End If
    End Function

    ''' <summary>
    ''' Splits a name at its spaces. Param 0 gives the last word, 1 everything before it, 2 the
    ''' second-to-last word and 3 everything before that. For "Anna Maria Bianchi" these are
    ''' "Bianchi", "Anna Maria", "Maria" and "Anna". Param outside 0 to 3 throws an index error.
    ''' </summary>
    Public Function Cognome(ByVal Testo As String, ByVal Param As Integer) As String
        Dim pos1 As Integer
        Dim pos2 As Integer
        Dim stringa As String
        Dim NC(3) As String

        If Trim(Testo) > "" Then
            ' Two leading spaces give both scans a separator to stop at, so a name of one or two
            ' words keeps its first letter and Mid never starts at 0.
            stringa = "  " & Trim(Testo)
            pos1 = Len(stringa)
            ' Chr(160), the non-breaking space, counts as a separator only in this first scan; the
            ' second scan stops at plain spaces only.
            While Mid(stringa, pos1, 1) <> " " And Mid(stringa, pos1, 1) <> Chr(160) And pos1 > 1
                pos1 = pos1 - 1
            End While

            ' Trace for "Mario Rossi": stringa is "  Mario Rossi" (13 characters), and the scan
            ' stops at 8, so NC(0) is the last 5 characters, "Rossi".
            NC(0) = Right(stringa, Len(stringa) - pos1)

            NC(1) = Left(stringa, pos1)

            pos2 = pos1 - 1
            pos1 = pos1 - 1
            ' Continuing the trace, pos2 = 7 and the scan stops at 2, the second padding space.
            ' NC(2) becomes "Mario " and NC(3) a single space, which Trim reduces to "".
            While Mid(stringa, pos1, 1) <> " " And pos1 > 1
                pos1 = pos1 - 1
            End While
            NC(2) = Mid(stringa, pos1 + 1, pos2 - pos1 + 1)
            NC(3) = Mid(stringa, 1, pos1 - 1)

            Cognome = Trim(NC(Param))
        Else
            ' Empty, blank or all-space text gives "" for every Param.
            Cognome = ""
        End If
    End Function

    ''' <summary>
    ''' Sets the module fields from two databases in a required order: TipoTassa must be read from
    ''' Generale before it selects the VociFattura row whose Importo becomes ValTassa.
    ''' </summary>
    Public Sub CodiciTassa()
        Dim Db3 As Database
        Dim Rs3 As Recordset

        Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "Ids.mdb")
        Rs3 = Db3.OpenRecordset("Generale", RecordsetTypeEnum.dbOpenDynaset)
        Rs3.FindFirst("NumeroHotel = 1")
        If Rs3.NoMatch = False Then
            TipoTassa = Rs3.Fields("CodStd").Value
            ggTassa = Rs3.Fields("ggMax").Value
        Else
            TipoTassa = 0
            ggTassa = 0
        End If
        Db3.Close()
        Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "VociFattura.mdb")
        Rs3 = Db3.OpenRecordset("VociFattura", RecordsetTypeEnum.dbOpenDynaset)
        ' If Generale has no NumeroHotel 1 row, TipoTassa is 0 here and the search looks for
        ' Codice = 0.
        Rs3.FindFirst("NumeroHotel = 1 and Codice = " & TipoTassa)
        If Rs3.NoMatch = False Then
            ValTassa = Rs3.Fields("Importo").Value
        Else
            ValTassa = 0
        End If
        Db3.Close()

    End Sub

    ''' <summary>
    ''' Finds the CodImposta whose CodVoce equals Codice in the Imposta table that ElaboraDati fills
    ''' for Tipo "IM".
    ''' </summary>
    Public Function CodTassa(ByVal Codice As Integer) As String
        Dim Db3 As Database
        Dim Rs3 As Recordset

        Db3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(VB.Environ("SHDATI") & "SOLSANOR_RiceIstat.mdb")
        Rs3 = Db3.OpenRecordset("Imposta", RecordsetTypeEnum.dbOpenDynaset)
        Rs3.FindFirst("NumeroHotel = 1 and CodVoce = " & Codice)
        If Rs3.NoMatch = False Then
            CodTassa = Rs3.Fields("CodImposta").Value
        Else
            ' A miss returns an empty string, unlike the single space returned by the other
            ' lookups, so callers must test for each form separately.
            CodTassa = ""
        End If

        Db3.Close()
    End Function
End Module
