' Prints one personnel record through a Snap report and decides which personnel columns the
' current user may see. SnapView first loads the design into a fresh control with
' SnapDocumentLoad, then queries the person's row using a column list from
' PersonelUcretGuvenligi.SecimAlanlari, and finally binds the data and opens a print preview.
' SecimAlanlari returns every column when Yetkili grants the requested wage access. Otherwise it
' replaces each column that HassasAlan marks as sensitive with NULL under the same name. SnapView
' uses HassasAlan again to let those columns hold NULL in its typed table.
Imports System.IO
Imports ObredexCommon.Islemler
Imports ObredexCommon.Obredex.Editors
Imports PelviVia.DataModel.PerModel

Public Class ISnap
    ''' <summary>
    ''' Connection shared by SnapView and the SecimAlanlari call it makes; it is opened per call and
    ''' closed in Finally.
    ''' </summary>
    Dim Baglan As New SqlClient.SqlConnection(ObredexCommon.Islemler.Command.Connection.ConnectionString)
    Dim Msg As New Messages(ObredexCommon.Islemler.ApplicationName)

    Public Sub SnapView(DosKod As String, PerId As Integer)
        Try
            Dim td As New DevExpress.Snap.SnapControl
            td.Document.Text = ""
            SnapDocumentLoad(td, DosKod)


            ' Closing first keeps Open from throwing if an earlier call left the connection open.
            If Baglan.State = ConnectionState.Open Then Baglan.Close()
            Baglan.Open()
            Dim Cm As New SqlClient.SqlCommand
            Cm.Connection = Baglan
            Cm.Parameters.Clear()
            ' The database name is bracketed with any ] doubled, so it stays one identifier; the
            ' person id travels as a parameter.
            Cm.CommandText = "SELECT " & PersonelUcretGuvenligi.SecimAlanlari(Baglan, ObredexCommon.Islemler.IKName, "P", PersonelUcretGuvenligi.Erisim.Yazdir) & " FROM [" & ObredexCommon.Islemler.IKName.Replace("]", "]]") & "]..TIK_PERSONEL P WHERE PERID=@pPERID"
            Cm.Parameters.AddWithValue("@pPERID", PerId)
            Dim da As New SqlClient.SqlDataAdapter(Cm)
            Dim ds As New DataSet
            Dim Per As New PelviVia.DataModel.PerModel.PERSONELDataTable
            ' Masked columns come back as NULL, which a typed column that disallows nulls would
            ' reject during Fill, so only sensitive columns are relaxed.
            For Each c As DataColumn In Per.Columns
                If PersonelUcretGuvenligi.HassasAlan(c.ColumnName) Then c.AllowDBNull = True
            Next
            Dim PerYak As New PelviVia.DataModel.PerModel.PERYAKINLIKDataTable
            da.Fill(Per)
            ds.Tables.Add(Per)
            Cm.Parameters.Clear()
            Cm.CommandText = "select * from [" & ObredexCommon.Islemler.IKName.Replace("]", "]]") & "]..TIK_PERYAKINLIK WHERE PERYAKPERID=@pPERYAKPERID"
            Cm.Parameters.AddWithValue("@pPERYAKPERID", PerId)
            da.Fill(PerYak)
            ds.Tables.Add(PerYak)
            If Baglan.State = ConnectionState.Open Then Baglan.Close()
            td.DataSource = ds.Tables.Item(0)
            td.ShowPrintPreview()

        Catch ex As Exception
            Throw ex
        Finally
            Baglan.Close()
        End Try
    End Sub
    Public Sub SnapDocumentLoad(snap As DevExpress.Snap.SnapControl, DosKod As String)
        Try

            ' For DosKod "A1" this gives DizaynPath & "\A1.rcp".
            Dim Dosya As String = ObredexCommon.Islemler.Path.DizaynPath & "\" & DosKod & ".rcp"
            If My.Computer.FileSystem.DirectoryExists(ObredexCommon.Islemler.Path.DizaynPath) Then
            Else
                My.Computer.FileSystem.CreateDirectory(ObredexCommon.Islemler.Path.DizaynPath)
            End If


            ' A missing design file yields an empty document instead of an error.
            If My.Computer.FileSystem.FileExists(Dosya) Then

                snap.LoadDocument(Dosya)

            Else
                snap.Text = ""
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class
Public NotInheritable Class PersonelUcretGuvenligi

    Public Enum Erisim
        Kart
        Liste
        Yazdir
        DisaAktar
        Duzenle
    End Enum

    ''' <summary>
    ''' The base wage permission must pass first; Liste, Yazdir, DisaAktar and Duzenle each need one
    ''' more check, while Kart needs only the base one.
    ''' </summary>
    Public Shared Function Yetkili(Optional islem As Erisim = Erisim.Kart,
                                   Optional uyari As Boolean = False) As Boolean
        Dim p As New ObredexCommon.Obredex.Yetki.Controls(ObredexCommon.Islemler.KulInfo.KULYETKIKOD, ObredexCommon.Islemler.Command)
        If Not p.Personel(ObredexCommon.Obredex.Yetki.Personel.PersonelUcret, uyari) Then Return False
        Select Case islem
            Case Erisim.Liste : Return p.Personel(ObredexCommon.Obredex.Yetki.Personel.PersonelUcretListe, uyari)
            Case Erisim.Yazdir : Return p.Personel(ObredexCommon.Obredex.Yetki.Personel.PersonelUcretYazdir, uyari)
            Case Erisim.DisaAktar : Return p.Personel(ObredexCommon.Obredex.Yetki.Personel.PersonelUcretDisaAktar, uyari)
            Case Erisim.Duzenle : Return p.Personel(ObredexCommon.Obredex.Yetki.Personel.PersonelUcretDuzenle, uyari)
        End Select
        Return True
    End Function

    Public Shared Function HassasAlan(alan As String) As Boolean
        ' Null becomes empty, and upper-casing makes the match case-insensitive.
        alan = If(alan, "").ToUpperInvariant()
        ' "PerMaas" and "PERBANKIBAN" are sensitive; "PERBANKSIGORTALILIKTURU" is the one PERBANK
        ' column left visible.
        Return alan.Contains("MAAS") OrElse alan.Contains("UCRET") _
            OrElse (alan.StartsWith("PERBANK", StringComparison.Ordinal) AndAlso alan <> "PERBANKSIGORTALILIKTURU")
    End Function

    Public Shared Function SecimAlanlari(cn As SqlClient.SqlConnection,
                                         veritabani As String,
                                         Optional takmaAd As String = "P",
                                         Optional islem As Erisim = Erisim.Kart) As String
        If String.IsNullOrWhiteSpace(veritabani) Then Throw New ArgumentException("Personel veritabanı seçilmemiş.")
        ' VB compares Nothing equal to "", so a null or empty alias gives bare column names.
        Dim kolon As String = If(takmaAd = "", "", "[" & takmaAd.Replace("]", "]]") & "].")
        If Yetkili(islem) Then Return kolon & "*"

        Dim db As String = "[" & veritabani.Replace("]", "]]") & "]"
        Dim liste As New List(Of String)
        ' Reads the columns of dbo.TIK_PERSONEL in declared order from the chosen database's
        ' catalog; cn must already be open.
        Using cm As New SqlClient.SqlCommand(
            "SELECT C.name FROM " & db & ".sys.columns C " &
            "JOIN " & db & ".sys.tables T ON T.object_id=C.object_id " &
            "JOIN " & db & ".sys.schemas S ON S.schema_id=T.schema_id " &
            "WHERE S.name=N'dbo' AND T.name=N'TIK_PERSONEL' ORDER BY C.column_id", cn)
            Using dr = cm.ExecuteReader()
                Do While dr.Read()
                    Dim ad As String = CStr(dr("name"))
                    Dim ozlu As String = "[" & ad.Replace("]", "]]") & "]"
                    ' With alias P, PERMAAS becomes "NULL AS [PERMAAS]" and PERAD becomes
                    ' "[P].[PERAD]", so the result keeps every column name.
                    liste.Add(If(HassasAlan(ad), "NULL AS " & ozlu, kolon & ozlu))
                Loop
            End Using
        End Using
        ' No columns found means the table could not be read, and an empty select list would be
        ' invalid SQL.
        If liste.Count = 0 Then Throw New InvalidOperationException("Personel tablosunun alanları okunamadı.")
        Return String.Join(",", liste)
    End Function

End Class
