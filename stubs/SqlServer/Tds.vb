' Stand-in for SQL Server: one client's TDS session (MS-TDS), the part that SqlClient uses: PRELOGIN
' without encryption, LOGIN7, SQL batches, sp_executesql calls with int and nvarchar parameters,
' results as COLMETADATA, ROW and DONE, and failures as ERROR tokens.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Microsoft.Data.Sqlite

Public Class TdsOturum
    Private Const PaketBoyu = 4096
    Private Shared ReadOnly Harmanlama As Byte() = {&H1F, &H4, &HD0, 0, 0} ' Turkish_CI_AS
    Private Shared ReadOnly Gunler As New Date(1900, 1, 1)
    Private ReadOnly Akis As Stream
    Private ReadOnly Klasor As String
    Private ReadOnly Cevap As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Cevap)
    Private Katalog As Katalog

    Private Class Kolon
        Public Tip, Boy, Hassasiyet, Olcek As Byte
    End Class

    Public Sub New(akis As Stream, klasor As String)
        Me.Akis = akis
        Me.Klasor = klasor
    End Sub

    Public Sub Calis()
        Try
            Do
                Dim baslik(7) As Byte
                Dim ileti As New MemoryStream
                Do ' a message may span packets; the last one has the EOM bit, the reset bits are ignored
                    Akis.ReadExactly(baslik)
                    Dim govde(baslik(2) * 256 + baslik(3) - 9) As Byte
                    Akis.ReadExactly(govde)
                    ileti.Write(govde)
                Loop Until (baslik(1) And 1) = 1
                Dim veri = ileti.ToArray()
                Select Case baslik(0)
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION (not supported), INSTOPT and MARS
                        W.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2, 0, 0})
                    Case &H10
                        Giris(veri)
                    Case 1 ' SQL batch, after ALL_HEADERS
                        Dim ofs = BitConverter.ToInt32(veri, 0)
                        Yurut(Encoding.Unicode.GetString(veri, ofs, veri.Length - ofs), New List(Of SqliteParameter), False)
                    Case 3
                        Rpc(veri)
                    Case 6 ' attention
                        Done(&HFD, &H20, 0)
                End Select
                Gonder()
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            Katalog?.Dispose()
            Akis.Dispose()
        End Try
    End Sub

    ''' <summary>LOGIN7: any credentials; its database becomes the session's catalog.</summary>
    Private Sub Giris(veri As Byte())
        ' A database that does not exist is not refused at login, as SQL Server refuses it.
        ' Instead, SQLite creates its file when the catalog is opened.
        Dim db = Encoding.Unicode.GetString(veri, BitConverter.ToUInt16(veri, 68), BitConverter.ToUInt16(veri, 70) * 2)
        If db = "" Then db = "master"
        Katalog = New Katalog(Klasor, db)
        EnvChange(1, db, "master")
        ' The collation reported is always Turkish_CI_AS, whatever the database. SQL Server
        ' reports the database's own collation.
        W.Write(CByte(&HE3)) : W.Write(CUShort(8)) : W.Write(CByte(7)) : W.Write(CByte(5)) : W.Write(Harmanlama) : W.Write(CByte(0))
        EnvChange(4, PaketBoyu.ToString(), PaketBoyu.ToString())
        Dim program = "SQL Server stand-in"
        W.Write(CByte(&HAD)) : W.Write(CUShort(10 + program.Length * 2)) : W.Write(CByte(1))
        W.Write(New Byte() {&H74, 0, 0, 4}) : BVarChar(program) : W.Write(New Byte() {15, 0, 7, &HD0})
        Done(&HFD, 0, 0)
    End Sub

    ''' <summary>sp_executesql: the statement, its parameter list, then the parameters.</summary>
    Private Sub Rpc(veri As Byte())
        Dim r As New BinaryReader(New MemoryStream(veri))
        r.ReadBytes(r.ReadInt32() - 4)
        Dim uzunluk = r.ReadUInt16()
        Dim yordam = If(uzunluk = &HFFFF, r.ReadUInt16().ToString(), Encoding.Unicode.GetString(r.ReadBytes(uzunluk * 2)))
        r.ReadUInt16()
        Dim sql As String = Nothing
        Dim parametreler As New List(Of SqliteParameter)
        Try
            ' Only sp_executesql is run. SQL Server would run any stored procedure named in the
            ' call.
            If yordam <> "10" AndAlso Not yordam.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Only sp_executesql is served, not " & yordam & ".")
            Dim i = 0
            Do While r.BaseStream.Position < veri.Length
                Dim ad = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                r.ReadByte()
                Dim d = Deger(r)
                If i = 0 Then sql = CStr(d)
                ' The second value, the declaration list, is read but skipped. Parameters
                ' therefore keep the types they were sent with, whereas SQL Server converts them
                ' to the declared types.
                If i > 1 Then parametreler.Add(New SqliteParameter(ad, d))
                i += 1
            Loop
        Catch ex As Exception
            Hata(ex.Message)
            W.Write(CByte(&H79)) : W.Write(0) : Done(&HFE, 2, 0)
            Return
        End Try
        Yurut(sql, parametreler, True)
    End Sub

    Private Shared Function Deger(r As BinaryReader) As Object
        Dim tip = r.ReadByte()
        Select Case tip
            Case &H26, &H68 ' INTN, BITN
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CInt(r.ReadByte())
                    Case 2 : Return CInt(r.ReadInt16())
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case &HE7 ' NVARCHAR, or NVARCHAR(MAX) in PLP chunks
                Dim enFazla = r.ReadUInt16()
                r.ReadBytes(5)
                If enFazla <> &HFFFF Then
                    Dim n = r.ReadUInt16()
                    Return If(n = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(n))))
                End If
                If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                Dim metin As New MemoryStream
                Do
                    Dim n = r.ReadInt32()
                    If n = 0 Then Exit Do
                    metin.Write(r.ReadBytes(n))
                Loop
                Return Encoding.Unicode.GetString(metin.ToArray())
        End Select
        Throw New NotSupportedException("Parameter type 0x" & tip.ToString("X2") & " is not served.")
    End Function

    ''' <summary>
    ''' Each result set as COLMETADATA, ROW and DONE with its row count, then the closing DONE (or,
    ''' for sp_executesql, the return status and DONEPROC); a failure as an ERROR token.
    ''' </summary>
    Private Sub Yurut(sql As String, parametreler As List(Of SqliteParameter), rpc As Boolean)
        Dim durum = 0
        Dim sayi = -1
        Dim bas = Cevap.Length
        Try
            Dim onceki = Katalog.Ad
            Using okuyucu = Katalog.Calistir(sql, parametreler)
                Do While okuyucu IsNot Nothing
                    bas = Cevap.Length
                    If okuyucu.FieldCount > 0 Then Done(If(rpc, &HFF, &HFD), &H11, Sonuc(okuyucu), &HC1)
                    If Not okuyucu.NextResult() Then
                        sayi = okuyucu.RecordsAffected
                        Exit Do
                    End If
                Loop
            End Using
            If Katalog.Ad <> onceki Then EnvChange(1, Katalog.Ad, onceki)
        Catch ex As Exception
            Cevap.SetLength(bas) ' a result set that failed half-way is dropped
            Hata(ex.Message)
            durum = 2
        End Try
        If rpc Then W.Write(CByte(&H79)) : W.Write(0)
        Done(If(rpc, &HFE, &HFD), durum Or If(sayi >= 0, &H10, 0), Math.Max(sayi, 0))
    End Sub

    ''' <summary>
    ''' Types come from the columns' declared types; an expression's from its first value that is not
    ''' NULL, and int when there is none, as SQL Server types a NULL.
    ''' </summary>
    Private Function Sonuc(r As SqliteDataReader) As Integer
        Dim n = r.FieldCount
        Dim satirlar As New List(Of Object())
        Do While r.Read()
            Dim satir(n - 1) As Object
            r.GetValues(satir)
            satirlar.Add(satir)
        Loop
        Dim sema = r.GetSchemaTable()
        Dim kolonlar(n - 1) As Kolon
        W.Write(CByte(&H81)) : W.Write(CUShort(n))
        For i = 0 To n - 1
            Dim tanim = Katalog.Tanim(sema.Rows(i)).ToUpperInvariant()
            If tanim = "" Then
                Dim j = i
                Dim ornek = satirlar.Select(Function(s) s(j)).FirstOrDefault(Function(v) Not IsDBNull(v))
                tanim = If(TypeOf ornek Is String, "TEXT", If(TypeOf ornek Is Double, "FLOAT", "INT"))
            End If
            Dim k As New Kolon
            If tanim.Contains("BIT") Then
                k.Tip = &H68 : k.Boy = 1
            ElseIf tanim.Contains("INT") Then
                k.Tip = &H26 : k.Boy = If(tanim.Contains("BIGINT"), 8, 4)
            ElseIf tanim.Contains("DEC") OrElse tanim.Contains("NUM") OrElse tanim.Contains("MONEY") Then
                Dim m = Text.RegularExpressions.Regex.Match(tanim, "\((\d+)\s*(?:,\s*(\d+))?")
                k.Tip = &H6A : k.Boy = 17
                k.Hassasiyet = If(m.Success, CByte(m.Groups(1).Value), 18)
                k.Olcek = If(m.Groups(2).Success, CByte(m.Groups(2).Value), 0)
            ElseIf tanim.Contains("DATE") OrElse tanim.Contains("TIME") Then
                k.Tip = &H6F : k.Boy = 8
            ElseIf tanim.Contains("FLOA") OrElse tanim.Contains("REAL") OrElse tanim.Contains("DOUB") Then
                k.Tip = &H6D : k.Boy = 8
            Else
                k.Tip = &HE7
            End If
            kolonlar(i) = k
            W.Write(0) : W.Write(CUShort(1)) : W.Write(k.Tip)
            Select Case k.Tip
                ' Every text column is described as nvarchar(8000) with Turkish_CI_AS. SQL Server
                ' reports each column's declared length and collation.
                Case &HE7 : W.Write(CUShort(8000)) : W.Write(Harmanlama)
                Case &H6A : W.Write(k.Boy) : W.Write(k.Hassasiyet) : W.Write(k.Olcek)
                Case Else : W.Write(k.Boy)
            End Select
            BVarChar(r.GetName(i))
        Next
        Dim inv = CultureInfo.InvariantCulture
        For Each satir In satirlar
            W.Write(CByte(&HD1))
            For i = 0 To n - 1
                Dim k = kolonlar(i)
                Dim v = satir(i)
                If k.Tip = &HE7 Then
                    If IsDBNull(v) Then
                        W.Write(UShort.MaxValue)
                    Else
                        Dim b = Encoding.Unicode.GetBytes(Convert.ToString(v, inv))
                        W.Write(CUShort(b.Length)) : W.Write(b)
                    End If
                    Continue For
                End If
                If IsDBNull(v) Then
                    W.Write(CByte(0))
                    Continue For
                End If
                W.Write(k.Boy)
                Select Case k.Tip
                    Case &H26 : If k.Boy = 4 Then W.Write(Convert.ToInt32(v)) Else W.Write(Convert.ToInt64(v))
                    Case &H68 : W.Write(CByte(If(Convert.ToDouble(v, inv) <> 0, 1, 0)))
                    Case &H6D : W.Write(Convert.ToDouble(v, inv))
                    Case &H6A
                        Dim d = Math.Round(Convert.ToDecimal(v, inv), k.Olcek)
                        Dim parca = Decimal.GetBits(Decimal.Truncate(Math.Abs(d) * CDec(10 ^ k.Olcek)))
                        W.Write(CByte(If(d < 0, 0, 1))) : W.Write(parca(0)) : W.Write(parca(1)) : W.Write(parca(2)) : W.Write(0)
                    Case &H6F
                        Dim t = Convert.ToDateTime(v, inv)
                        W.Write((t.Date - Gunler).Days) : W.Write(CInt(Math.Round(t.TimeOfDay.TotalMilliseconds * 0.3)))
                End Select
            Next
        Next
        Return satirlar.Count
    End Function

    Private Sub Hata(mesaj As String)
        W.Write(CByte(&HAA)) : W.Write(CUShort(14 + mesaj.Length * 2))
        ' Every failure goes out as error number 50000 with state 1 and severity 16, carrying only
        ' the SQLite message. SQL Server sends each error's own number, state and severity.
        W.Write(50000) : W.Write(CByte(1)) : W.Write(CByte(16))
        W.Write(CUShort(mesaj.Length)) : W.Write(Encoding.Unicode.GetBytes(mesaj))
        W.Write(CByte(0)) : W.Write(CByte(0)) : W.Write(0)
    End Sub

    Private Sub EnvChange(tip As Byte, yeni As String, eski As String)
        W.Write(CByte(&HE3)) : W.Write(CUShort(3 + (yeni.Length + eski.Length) * 2)) : W.Write(tip)
        BVarChar(yeni) : BVarChar(eski)
    End Sub

    ''' <summary>A result set's DONE names SELECT as its command; SqlClient counts only the others' rows.</summary>
    Private Sub Done(token As Byte, durum As Integer, sayi As Long, Optional komut As Integer = 0)
        W.Write(token) : W.Write(CUShort(durum)) : W.Write(CUShort(komut)) : W.Write(sayi)
    End Sub

    Private Sub BVarChar(s As String)
        W.Write(CByte(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>The reply, split into packets of PaketBoyu bytes at the most.</summary>
    Private Sub Gonder()
        Dim veri = Cevap.ToArray()
        Cevap.SetLength(0)
        Dim i = 0
        Dim no = 1
        Dim son = False
        Do
            Dim n = Math.Min(PaketBoyu - 8, veri.Length - i)
            son = i + n >= veri.Length
            Akis.Write(New Byte() {4, CByte(If(son, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(no And 255), 0})
            Akis.Write(veri, i, n)
            i += n
            no += 1
        Loop Until son
    End Sub
End Class
