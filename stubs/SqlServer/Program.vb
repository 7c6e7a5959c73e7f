' Stand-in for SQL Server: a console program that speaks the part of the TDS protocol that SqlClient
' uses (Tds.vb) and hands each statement on to SQLite, one file for each catalog in the data folder,
' after turning the library's T-SQL into SQLite's dialect (Katalog).
' Start: SqlServer <port> <data folder> [script.sql ...]; scripts are split on GO lines.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module Program
    Sub Main(args As String())
        Dim klasor = Path.GetFullPath(args(1))
        Directory.CreateDirectory(klasor)
        Using k As New Katalog(klasor, "master")
            For Each betik In args.Skip(2)
                For Each parca In Regex.Split(File.ReadAllText(betik), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If parca.Trim() = "" Then Continue For
                    Using r = k.Calistir(parca, New List(Of SqliteParameter))
                        Do While r IsNot Nothing AndAlso r.NextResult()
                        Loop
                    End Using
                Next
            Next
        End Using
        Dim dinleyici As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        dinleyici.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0) & ", data in " & klasor)
        Do
            Dim istemci = dinleyici.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Call New TdsOturum(istemci.GetStream(), klasor).Calis()) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

''' <summary>
''' One session's SQLite side: the current catalog is the main database, other catalogs are attached
''' under their names when a statement names them.
''' </summary>
Public Class Katalog
    Implements IDisposable

    Private Const Ad_ = "(\[(?:[^\]]|\]\])+\]|\w+)"
    Private Const Bas = "^(?:\s|--[^\n]*)*"
    Private Shared ReadOnly Turkce As New CultureInfo("tr-TR")
    Private ReadOnly Klasor As String
    Private ReadOnly Ekli As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Baglanti As SqliteConnection
    Public Property Ad As String

    Public Sub New(klasor As String, ad As String)
        Me.Klasor = klasor
        Kullan(ad)
    End Sub

    ''' <summary>USE: the catalog becomes the main database of a new SQLite connection.</summary>
    Public Sub Kullan(ad As String)
        Baglanti?.Dispose()
        Ekli.Clear()
        Me.Ad = ad
        Baglanti = New SqliteConnection("Pooling=False;Data Source=" & Dosya(ad))
        Baglanti.Open()
        Baglanti.CreateCollation("Turkish_CI_AS", Function(x, y) String.Compare(x, y, Turkce, CompareOptions.IgnoreCase))
    End Sub

    ''' <summary>
    ''' Runs a batch; USE and CREATE DATABASE are taken here and give Nothing. A catalog's file is
    ''' made when it is first used.
    ''' </summary>
    Public Function Calistir(sql As String, parametreler As List(Of SqliteParameter)) As SqliteDataReader
        Dim m = Regex.Match(sql, Bas & "USE\s+" & Ad_ & "\s*;?\s*$", RegexOptions.IgnoreCase)
        If m.Success Then
            Kullan(Adi(m.Groups(1).Value))
            Return Nothing
        End If
        If Regex.IsMatch(sql, Bas & "CREATE\s+DATABASE\s+" & Ad_ & "\s*;?\s*$", RegexOptions.IgnoreCase) Then Return Nothing
        Dim komut As New SqliteCommand(Cevir(sql), Baglanti)
        komut.Parameters.AddRange(parametreler)
        Return komut.ExecuteReader()
    End Function

    ''' <summary>
    ''' The T-SQL that the library sends, in SQLite's dialect; string literals are left as they are.
    ''' </summary>
    Public Function Cevir(sql As String) As String
        Dim parcalar = Regex.Split(sql, "('(?:[^']|'')*')")
        For i = 0 To parcalar.Length - 1 Step 2
            Dim p = Regex.Replace(parcalar(i), "\bWITH\s*\(\s*NOLOCK\s*\)", "", RegexOptions.IgnoreCase)
            If i < parcalar.Length - 1 Then p = Regex.Replace(Regex.Replace(p, "(?<![\w\]])N$", ""), "\+(\s*)$", "||$1")
            If i > 0 Then p = Regex.Replace(p, "^(\s*)\+", "$1||")
            p = Regex.Replace(p, "(?:" & Ad_ & "\s*\.\s*)?\bsys\s*\.\s*(columns|tables|schemas)\b",
                              Function(k) SysGorunum(If(k.Groups(1).Success, Adi(k.Groups(1).Value), Ad), k.Groups(2).Value.ToLowerInvariant()),
                              RegexOptions.IgnoreCase)
            parcalar(i) = Regex.Replace(p, Ad_ & "\s*\.\s*\.", Function(k) Q(Sema(Adi(k.Groups(1).Value))) & ".")
        Next
        Return String.Concat(parcalar)
    End Function

    ''' <summary>
    ''' sys.tables, sys.columns and sys.schemas of a catalog as temp views over its sqlite_master;
    ''' every table stands in schema dbo.
    ''' </summary>
    Private Function SysGorunum(katalog As String, gorunum As String) As String
        Dim s = Sema(katalog)
        Dim onek = katalog.ToUpperInvariant() & ".sys."
        Dim ana = Q(s) & ".sqlite_master"
        Using komut As New SqliteCommand(
            "CREATE TEMP VIEW IF NOT EXISTS " & Q(onek & "tables") & " AS SELECT rootpage AS object_id, name, 1 AS schema_id FROM " & ana & " WHERE type = 'table';" &
            "CREATE TEMP VIEW IF NOT EXISTS " & Q(onek & "columns") & " AS SELECT m.rootpage AS object_id, c.name AS name, c.cid + 1 AS column_id FROM " & ana &
            " m JOIN pragma_table_info(m.name, '" & s.Replace("'", "''") & "') c WHERE m.type = 'table';" &
            "CREATE TEMP VIEW IF NOT EXISTS " & Q(onek & "schemas") & " AS SELECT 1 AS schema_id, 'dbo' AS name;", Baglanti)
            komut.ExecuteNonQuery()
        End Using
        Return "temp." & Q(onek & gorunum)
    End Function

    ''' <summary>The schema under which a catalog is open: main for the current one.</summary>
    Private Function Sema(katalog As String) As String
        If String.Equals(katalog, Ad, StringComparison.OrdinalIgnoreCase) Then Return "main"
        If Ekli.Add(katalog) Then
            Using komut As New SqliteCommand("ATTACH DATABASE @dosya AS " & Q(katalog), Baglanti)
                komut.Parameters.AddWithValue("@dosya", Dosya(katalog))
                komut.ExecuteNonQuery()
            End Using
        End If
        Return katalog
    End Function

    ''' <summary>The declared type of a result column read from a table, or "" for an expression.</summary>
    Public Function Tanim(satir As Data.DataRow) As String
        If IsDBNull(satir("BaseTableName")) Then Return ""
        Using komut As New SqliteCommand("SELECT type FROM pragma_table_info(@tablo, @sema) WHERE name = @kolon", Baglanti)
            komut.Parameters.AddWithValue("@tablo", satir("BaseTableName"))
            komut.Parameters.AddWithValue("@sema", satir("BaseSchemaName"))
            komut.Parameters.AddWithValue("@kolon", satir("BaseColumnName"))
            Return If(komut.ExecuteScalar()?.ToString(), "")
        End Using
    End Function

    Private Function Dosya(katalog As String) As String
        Return Path.Combine(Klasor, katalog.ToUpperInvariant() & ".db")
    End Function

    Private Shared Function Adi(ad As String) As String
        Return If(ad.StartsWith("["), ad.Substring(1, ad.Length - 2).Replace("]]", "]"), ad)
    End Function

    Private Shared Function Q(ad As String) As String
        Return """" & ad.Replace("""", """""") & """"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Baglanti.Dispose()
    End Sub
End Class
