' Stand-in for the DAO database engine (a COM library that can't be had here): only the members that
' DalreDex calls. Each database is one SQLite file under the name the code gives, found without
' regard to case; text columns compare without regard to case, as Jet does.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Enum RecordsetTypeEnum
    dbOpenDynaset = 2
End Enum

Public Class DBEngine
    Private ReadOnly Spazio As New Workspace

    ''' <summary>
    ''' The index is ignored, so every index gives the same workspace, unlike DAO, which raises an
    ''' error for an index outside the collection.
    ''' </summary>
    Public ReadOnly Property Workspaces(Index As Integer) As Workspace
        Get
            Return Spazio
        End Get
    End Property

    Public Function OpenDatabase(Name As String) As Database
        Return Spazio.OpenDatabase(Name)
    End Function
End Class

Public Class Workspace
    Public Function OpenDatabase(Name As String) As Database
        Dim Cartella As String = Path.GetDirectoryName(Path.GetFullPath(Name))
        For Each File As String In Directory.GetFiles(Cartella)
            If String.Equals(Path.GetFileName(File), Path.GetFileName(Name), StringComparison.OrdinalIgnoreCase) Then
                Return New Database(File)
            End If
        Next
        Throw New FileNotFoundException("Impossibile trovare il file '" & Name & "'.", Name)
    End Function

    ''' <summary>
    ''' Locale is ignored and an existing file is opened, unlike DAO, whose CreateDatabase fails
    ''' when the file already exists.
    ''' </summary>
    Public Function CreateDatabase(Name As String, Locale As String) As Database
        Return New Database(Name)
    End Function
End Class

Public Class Database
    Friend ReadOnly Conn As SqliteConnection
    Public ReadOnly TableDefs As TableDefs

    Friend Sub New(File As String)
        Conn = New SqliteConnection("Data Source=" & File & ";Version=3")
        Conn.Open()
        TableDefs = New TableDefs(Me)
    End Sub

    ''' <summary>
    ''' Type is ignored, so every recordset acts as a dynaset, unlike DAO, where a local table
    ''' opened without a type gives a table-type recordset.
    ''' </summary>
    Public Function OpenRecordset(Name As String, Optional Type As RecordsetTypeEnum = RecordsetTypeEnum.dbOpenDynaset) As Recordset
        Return New Recordset(Me, Name)
    End Function

    Public Function CreateTableDef(Name As String) As TableDef
        Return New TableDef(Me, Name, False)
    End Function

    Public Sub Close()
        Conn.Close()
    End Sub

    Friend Function Comando(Sql As String, ParamArray Valori() As Object) As SqliteCommand
        Dim Cmd As New SqliteCommand(Sql, Conn)
        For i As Integer = 0 To Valori.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, If(Valori(i), DBNull.Value))
        Next
        Return Cmd
    End Function

    ' Error 3265, "item not found in this collection", as DAO raises it.
    Friend Shared Function NonTrovato(Nome As String) As COMException
        Return New COMException("Elemento '" & Nome & "' non trovato in questo insieme.", &H800A0CC1)
    End Function
End Class

Public Class TableDefs
    Private ReadOnly Db As Database

    Friend Sub New(Db As Database)
        Me.Db = Db
    End Sub

    Default Public ReadOnly Property Item(Name As String) As TableDef
        Get
            If Db.Comando("SELECT name FROM sqlite_master WHERE type = 'table' AND name = @p0 COLLATE NOCASE", Name).ExecuteScalar() Is Nothing Then
                Throw Database.NonTrovato(Name)
            End If
            Return New TableDef(Db, Name, True)
        End Get
    End Property

    Public Sub Append(Td As TableDef)
        Dim Colonne As New List(Of String)
        For Each Fld As Field In Td.Fields.Nuovi
            Colonne.Add(Td.Colonna(Fld))
        Next
        Db.Comando("CREATE TABLE [" & Td.Name & "] (" & String.Join(", ", Colonne) & ")").ExecuteNonQuery()
        Td.Esiste = True
    End Sub
End Class

Public Class TableDef
    Friend ReadOnly Db As Database
    Public ReadOnly Name As String
    Public ReadOnly Fields As Fields
    Friend Esiste As Boolean

    Friend Sub New(Db As Database, Name As String, Esiste As Boolean)
        Me.Db = Db
        Me.Name = Name
        Me.Esiste = Esiste
        Fields = New Fields(Me)
    End Sub

    ''' <summary>
    ''' Size is never enforced, because a TEXT column takes any length, unlike a DAO text field,
    ''' which holds at most Size characters.
    ''' </summary>
    Public Function CreateField(Name As String, Type As Integer, Size As Integer) As Field
        Return New Field(Name, Nothing) With {.Type = Type, .Size = Size}
    End Function

    ' DAO's type numbers: 10 text and 12 memo are text, 5 to 7 (currency, single, double) real,
    ' the others (boolean, byte, integer, long) whole numbers.
    Friend Function Colonna(Fld As Field) As String
        Select Case Fld.Type
            Case 10, 12
                Return "[" & Fld.Name & "] TEXT COLLATE NOCASE"
            Case 5, 6, 7
                Return "[" & Fld.Name & "] REAL"
            Case Else
                Return "[" & Fld.Name & "] INTEGER"
        End Select
    End Function
End Class

Public Class Fields
    Private ReadOnly Tabella As TableDef
    Private ReadOnly Rs As Recordset
    Friend ReadOnly Nuovi As New List(Of Field)

    Friend Sub New(Tabella As TableDef)
        Me.Tabella = Tabella
    End Sub

    Friend Sub New(Rs As Recordset)
        Me.Rs = Rs
    End Sub

    ''' <summary>
    ''' An unknown name fails here only on reading, or at Update after a write, unlike DAO, which
    ''' raises error 3265 at the lookup.
    ''' </summary>
    Default Public ReadOnly Property Item(Name As String) As Field
        Get
            Return New Field(Name, Rs)
        End Get
    End Property

    ' On a table that exists the column is added at once, and adding it twice fails.
    Public Sub Append(Fld As Field)
        If Tabella.Esiste Then
            Tabella.Db.Comando("ALTER TABLE [" & Tabella.Name & "] ADD COLUMN " & Tabella.Colonna(Fld)).ExecuteNonQuery()
        Else
            Nuovi.Add(Fld)
        End If
    End Sub
End Class

Public Class Field
    Public ReadOnly Name As String
    Friend Type As Integer
    Friend Size As Integer
    Private ReadOnly Rs As Recordset

    Friend Sub New(Name As String, Rs As Recordset)
        Me.Name = Name
        Me.Rs = Rs
    End Sub

    Public Property Value As Object
        Get
            Return Rs.Leggi(Name)
        End Get
        Set(Valore As Object)
            Rs.Scrivi(Name, Valore)
        End Set
    End Property
End Class

' A dynaset on a table or on the code's own single-table SQL: the rowids of its records in the
' query's order, with the current record read from the file.
Public Class Recordset
    Private ReadOnly Db As Database
    Private ReadOnly Tabella As String
    Private ReadOnly Righe As New List(Of Long)
    Private ReadOnly Trovati As New Dictionary(Of String, HashSet(Of Long))
    Private Pos As Integer = -1
    Private Riga As Dictionary(Of String, Object)
    Private Buffer As Dictionary(Of String, Object)
    Private Nuovo As Boolean
    Public ReadOnly Fields As Fields
    Public ReadOnly Property NoMatch As Boolean

    Friend Sub New(Db As Database, Origine As String)
        Me.Db = Db
        Fields = New Fields(Me)
        Dim Sql As String = "SELECT rowid FROM [" & Origine & "]"
        Tabella = Origine
        Dim Query As Match = Regex.Match(Origine, "^\s*select\s.*?\sfrom\s+(\[?(\w+)\]?)(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Query.Success Then
            Tabella = Query.Groups(2).Value
            Sql = "SELECT rowid FROM " & Query.Groups(1).Value & Query.Groups(3).Value
        End If
        Using Lettore As SqliteDataReader = Db.Comando(Sql).ExecuteReader()
            While Lettore.Read()
                Righe.Add(Lettore.GetInt64(0))
            End While
        End Using
        If Righe.Count > 0 Then Vai(0)
    End Sub

    ''' <summary>
    ''' The full count is known at once, unlike a DAO dynaset, whose RecordCount counts only the
    ''' records visited until MoveLast.
    ''' </summary>
    Public ReadOnly Property RecordCount As Integer
        Get
            Return Righe.Count
        End Get
    End Property

    Public Sub FindFirst(Criteria As String)
        Cerca(Criteria, 0, 1)
    End Sub

    Public Sub FindNext(Criteria As String)
        Cerca(Criteria, Pos + 1, 1)
    End Sub

    Public Sub FindLast(Criteria As String)
        Cerca(Criteria, Righe.Count - 1, -1)
    End Sub

    ' The records that meet a criterion are read once and kept until the next Update.
    Private Sub Cerca(Criteria As String, Da As Integer, Passo As Integer)
        Dim Insieme As HashSet(Of Long) = Nothing
        If Not Trovati.TryGetValue(Criteria, Insieme) Then
            Insieme = New HashSet(Of Long)
            ' Criteria reach SQLite unchanged, so Jet-only syntax such as #date# literals fails
            ' here, unlike DAO.
            Using Lettore As SqliteDataReader = Db.Comando("SELECT rowid FROM [" & Tabella & "] WHERE " & Criteria).ExecuteReader()
                While Lettore.Read()
                    Insieme.Add(Lettore.GetInt64(0))
                End While
            End Using
            Trovati(Criteria) = Insieme
        End If
        Dim i As Integer = Da
        While i >= 0 AndAlso i < Righe.Count
            If Insieme.Contains(Righe(i)) Then
                _NoMatch = False
                Vai(i)
                Exit Sub
            End If
            i += Passo
        End While
        _NoMatch = True
    End Sub

    Private Sub Vai(Indice As Integer)
        Pos = Indice
        Riga = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Using Lettore As SqliteDataReader = Db.Comando("SELECT * FROM [" & Tabella & "] WHERE rowid = @p0", Righe(Pos)).ExecuteReader()
            Lettore.Read()
            For c As Integer = 0 To Lettore.FieldCount - 1
                Riga(Lettore.GetName(c)) = Lettore.GetValue(c)
            Next
        End Using
    End Sub

    Friend Function Leggi(Nome As String) As Object
        If Buffer IsNot Nothing AndAlso Buffer.ContainsKey(Nome) Then Return Buffer(Nome)
        If Riga Is Nothing Then Throw NessunRecord()
        If Not Riga.ContainsKey(Nome) Then Throw Database.NonTrovato(Nome)
        Return Riga(Nome)
    End Function

    Friend Sub Scrivi(Nome As String, Valore As Object)
        If Buffer Is Nothing Then Throw New COMException("Update o CancelUpdate senza AddNew o Edit.", &H800A0BCC)
        Buffer(Nome) = Valore
    End Sub

    Public Sub AddNew()
        Buffer = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Nuovo = True
    End Sub

    Public Sub Edit()
        If Riga Is Nothing Then Throw NessunRecord()
        Buffer = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Nuovo = False
    End Sub

    ' A new record joins the end of the dynaset; the current record stays where it was.
    Public Sub Update()
        If Buffer Is Nothing Then Throw New COMException("Update o CancelUpdate senza AddNew o Edit.", &H800A0BCC)
        Dim Nomi As New List(Of String)
        Dim Valori As New List(Of Object)
        For Each Campo As KeyValuePair(Of String, Object) In Buffer
            Nomi.Add("[" & Campo.Key & "]")
            Valori.Add(Campo.Value)
        Next
        Dim Segnaposti As New List(Of String)
        For i As Integer = 0 To Nomi.Count - 1
            Segnaposti.Add("@p" & i)
        Next
        If Nuovo Then
            Db.Comando("INSERT INTO [" & Tabella & "] (" & String.Join(", ", Nomi) & ") VALUES (" & String.Join(", ", Segnaposti) & ")", Valori.ToArray()).ExecuteNonQuery()
            Righe.Add(CLng(Db.Comando("SELECT last_insert_rowid()").ExecuteScalar()))
        Else
            For i As Integer = 0 To Nomi.Count - 1
                Nomi(i) &= " = " & Segnaposti(i)
            Next
            Valori.Add(Righe(Pos))
            Db.Comando("UPDATE [" & Tabella & "] SET " & String.Join(", ", Nomi) & " WHERE rowid = @p" & Nomi.Count, Valori.ToArray()).ExecuteNonQuery()
            Vai(Pos)
        End If
        Buffer = Nothing
        Trovati.Clear()
    End Sub

    ' The deleted record leaves the dynaset; FindNext goes on from the record after it.
    Public Sub Delete()
        If Riga Is Nothing Then Throw NessunRecord()
        Db.Comando("DELETE FROM [" & Tabella & "] WHERE rowid = @p0", Righe(Pos)).ExecuteNonQuery()
        Righe.RemoveAt(Pos)
        Pos -= 1
        Riga = Nothing
    End Sub

    ' Error 3021, "no current record".
    Private Shared Function NessunRecord() As COMException
        Return New COMException("Nessun record corrente.", &H800A0BCD)
    End Function
End Class
