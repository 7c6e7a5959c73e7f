' Reads small id/name reference lists from SQL Server tables in a caller-supplied catalog and
' binds them to DevExpress lookup editors. Each DataTable subclass runs its query inside its own
' constructor. It uses a private connection that copies only the caller's connection string, fills
' itself, and closes that connection in Finally, so the caller's connection is never opened or
' closed here. The Look methods configure an existing LookUpEdit. The nested Grid and Look classes
' do the same setup for a grid in-place editor or a new standalone editor: the "id" column is
' hidden, "name" is shown, ValueMember is id and DisplayMember is name. BolgeDoldur works on its
' own: it keeps a catalog name plus Ulke and Il values, and fills tables or combo boxes from the
' BOLGE table with parameterized queries.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors.Repository
Imports ObredexCommon
Imports PelviVia.Library.Repository

Public Class Repository

    Private Baglan As SqlConnection = New SqlConnection(Islemler.Command.Connection.ConnectionString)
    Private Msg As Obredex.Editors.Messages = New Obredex.Editors.Messages(Islemler.ApplicationName)

    ''' <summary>
    ''' Adds a hidden id column and a visible name column whose header doubles as the selection
    ''' prompt, then binds a Firma table filtered by Durum. The columns are not cleared first, so
    ''' calling this twice on the same editor leaves four columns. LookSicil, LookDepartman,
    ''' LookAyrilis, LookMeslek and LookPersonel clear them before adding.
    ''' </summary>
    Public Sub LookFirma(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String, ByVal _look As DevExpress.XtraEditors.LookUpEdit, ByVal Durum As DurumTip)
        Try
            Dim clmid As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmAdi As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            ' Hiding the id column leaves only names visible in the dropdown, while EditValue
            ' still carries the id through ValueMember.
            clmid.Visible = False

            _look.Properties.Columns.Add(clmid)
            _look.Properties.Columns.Add(clmAdi)
            ' The table queries the database in its constructor, so this line blocks on the round
            ' trip, and any SQL error surfaces from this call and is rethrown by the Catch.
            _look.Properties.DataSource = New PelviVia.Library.Repository.Firma(Connection, Catalog, Durum)
            _look.Properties.ValueMember = "id"
            ' "id" and "name" must match the aliases in each table's SELECT. EditValue then holds
            ' the selected row's id and the box shows its name.
            _look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same setup as LookFirma, but the list is Sicil rows narrowed by the company id Firma (0 for
    ''' no particular company) and by Durum.
    ''' </summary>
    Public Sub LookSicil(ByVal Con As SqlConnection, ByVal Catalog As String, ByVal _look As DevExpress.XtraEditors.LookUpEdit, ByVal Firma As Integer, ByVal Durum As DurumTip)
        Try
            ' Clearing first lets the method be called again on the same editor, for example with
            ' another Firma, without stacking duplicate columns.
            _look.Properties.Columns.Clear()
            Dim clmid As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmAdi As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            clmid.Visible = False

            _look.Properties.Columns.Add(clmid)
            _look.Properties.Columns.Add(clmAdi)
            ' For example, Firma = 5 and Durum = Aktif bind only rows whose SICILDURUM is 'Aktif'
            ' and whose SIRID is 5.
            _look.Properties.DataSource = New PelviVia.Library.Repository.Sicil(Con, Catalog, Firma, Durum)
            _look.Properties.ValueMember = "id"
            _look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Binds the department list, ordered by TANDEPID rather than by name.
    ''' </summary>
    Public Sub LookDepartman(Con As SqlConnection, Catalog As String, look As DevExpress.XtraEditors.LookUpEdit)
        Try
            Dim ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            ClmId.Visible = False
            ' Clear runs after the column objects are created but before they are added, so a
            ' repeat call replaces the previous pair.
            look.Properties.Columns.Clear()
            look.Properties.Columns.Add(ClmId)
            look.Properties.Columns.Add(ClmName)
            look.Properties.DataSource = New PelviVia.Library.Repository.Departman(Con, Catalog)
            look.Properties.ValueMember = "id"
            look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for the Ayrilis table, ordered by TANAYRILID. The bare Throw rethrows the
    ''' caught exception with its original stack trace.
    ''' </summary>
    Public Sub LookAyrilis(Con As SqlConnection, Catalog As String, look As DevExpress.XtraEditors.LookUpEdit)
        Try
            Dim clmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            clmId.Visible = False
            look.Properties.Columns.Clear()
            look.Properties.Columns.Add(clmId)
            look.Properties.Columns.Add(clmName)
            look.Properties.DataSource = New PelviVia.Library.Repository.Ayrilis(Con, Catalog)
            look.Properties.ValueMember = "id"
            look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for the Meslek table, ordered by TANMESID; repeat calls replace the columns
    ''' because they are cleared first.
    ''' </summary>
    Public Sub LookMeslek(Con As SqlConnection, Catalog As String, Look As DevExpress.XtraEditors.LookUpEdit)
        Try
            Dim clmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            clmId.Visible = False
            Look.Properties.Columns.Clear()
            Look.Properties.Columns.Add(clmId)
            Look.Properties.Columns.Add(clmName)
            Look.Properties.DataSource = New PelviVia.Library.Repository.Meslek(Con, Catalog)
            Look.Properties.ValueMember = "id"
            Look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Binds the Izin list, ordered by its description text. Columns are appended without clearing,
    ''' so it expects an editor that has no columns yet.
    ''' </summary>
    Public Sub LookIzin(Connection As System.Data.SqlClient.SqlConnection, Catalog As String, ByVal _look As DevExpress.XtraEditors.LookUpEdit)
        Try
            Dim clmid As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmAdi As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            clmid.Visible = False
            _look.Properties.Columns.Add(clmid)
            _look.Properties.Columns.Add(clmAdi)
            _look.Properties.DataSource = New PelviVia.Library.Repository.Izin(Connection, Catalog)
            _look.Properties.ValueMember = "id"
            _look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Binds the Guzergah list ordered by GUZERGAHID. Like LookIzin, it appends columns without
    ''' clearing, so it should be called once per editor.
    ''' </summary>
    Public Sub LookGuzergah(Con As SqlConnection, Catalog As String, look As DevExpress.XtraEditors.LookUpEdit)
        Try
            Dim clmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            clmId.Visible = False
            look.Properties.Columns.Add(clmId)
            look.Properties.Columns.Add(clmName)
            look.Properties.DataSource = New PelviVia.Library.Repository.Guzergah(Con, Catalog)
            look.Properties.ValueMember = "id"
            look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Binds the TutanakTip list ordered by TANTUTID. Columns are appended without clearing, so it
    ''' should be called once per editor.
    ''' </summary>
    Public Sub LookTutanakTip(Con As SqlConnection, Catalog As String, Look As DevExpress.XtraEditors.LookUpEdit)
        Try
            Dim clmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")
            clmId.Visible = False
            Look.Properties.Columns.Add(clmId)
            Look.Properties.Columns.Add(clmName)
            Look.Properties.DataSource = New PelviVia.Library.Repository.TutanakTip(Con, Catalog)
            Look.Properties.ValueMember = "id"
            Look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns a plain DataTable of TIK_TANTUTKARAR id/name pairs instead of binding an editor,
    ''' leaving the caller to choose the target. The table is disconnected, so it stays usable after
    ''' the connection is closed.
    ''' </summary>
    Public Function TutanakKarar(Con As SqlConnection, Catalog As String) As DataTable
        Dim sqlCon As SqlConnection = New SqlConnection
        Try
            ' Only the connection string is copied, so the passed connection's own open or closed
            ' state is left as it is.
            sqlCon.ConnectionString = Con.ConnectionString
            If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            sqlCon.Open()
            Dim sqlCom As SqlCommand = New SqlCommand
            sqlCom.Connection = sqlCon
            ' Catalog is placed in front of "..", so a catalog named Demo gives
            ' Demo..TIK_TANTUTKARAR, the table in that database's default schema. WITH(NOLOCK)
            ' reads without taking shared locks, so rows from uncommitted transactions can appear.
            sqlCom.CommandText = "SELECT TANTUTKARID id,TANTUTKARACIKLAMA name FROM " & Catalog & "..TIK_TANTUTKARAR WITH(NOLOCK) order by TANTUTKARID"
            Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
            Dim dt As DataTable = New DataTable
            ' Because the connection is already open, Fill uses it and leaves it open afterwards,
            ' which is why an explicit Close follows.
            sqlAd.Fill(dt)
            If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Return dt
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally closes the connection on both the return path and the exception path.
            ' Closing an already closed SqlConnection has no effect, so the earlier Close does no
            ' harm.
            sqlCon.Close()
        End Try
    End Function


    ''' <summary>
    ''' Binds the Personel list. Its visible column header is "Adı Soyadı" rather than the selection
    ''' prompt used by the other lists, and columns are cleared first.
    ''' </summary>
    Public Sub LookPersonel(Con As SqlConnection, Catalog As String, look As DevExpress.XtraEditors.LookUpEdit)
        Try
            look.Properties.Columns.Clear()
            Dim clmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
            Dim clmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Adı Soyadı")
            clmId.Visible = False
            look.Properties.Columns.Add(clmId)
            look.Properties.Columns.Add(clmName)
            look.Properties.DataSource = New PelviVia.Library.Repository.Personel(Con, Catalog)
            look.Properties.ValueMember = "id"
            look.Properties.DisplayMember = "name"
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Grid in-place editor version of LookFirma, for a grid column so that every cell of that
    ''' column edits a company id through the same list.
    ''' </summary>
    Public Class FirmaGrid
        Inherits RepositoryItemLookUpEdit

        ''' <summary>
        ''' These are instance fields, so each editor owns its own column objects and two grids
        ''' never share a LookUpColumnInfo.
        ''' </summary>
        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        ''' <summary>
        ''' The query runs once, when the editor is constructed. Later changes to TIK_TANSIRKET are
        ''' not seen until a new instance is created.
        ''' </summary>
        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String, Durum As DurumTip)
            Try
                ClmId.Visible = False

                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.Firma(Connection, Catalog, Durum)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Standalone LookUpEdit that configures itself in its constructor, so it can be created in
    ''' code already bound to the Firma list.
    ''' </summary>
    Public Class FirmaLook
        Inherits DevExpress.XtraEditors.LookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String, Durum As DurumTip)
            Try
                ClmId.Visible = False
                Me.Properties.Columns.Add(ClmId)
                Me.Properties.Columns.Add(ClmName)
                Me.Properties.DataSource = New Repository.Firma(Connection, Catalog, Durum)
                Me.Properties.ValueMember = "id"
                Me.Properties.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' DataTable of company id/name rows that loads itself in its constructor, so creating an
    ''' instance is running the query.
    ''' </summary>
    Public Class Firma
        Inherits DataTable

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String, Durum As DurumTip)
            Dim Con As SqlConnection = New SqlConnection
            Try
                Dim sorgu As String = ""
                ' Durum picks the status filter. Tümü keeps every row whose SIRDURUM is not the
                ' empty string. Because NULL <> '' is not true in SQL, rows with a NULL status are
                ' left out as well.
                If Durum = DurumTip.Tümü Then
                    sorgu = "WHERE SIRDURUM <> '' ORDER BY name"
                ElseIf Durum = DurumTip.Aktif Then
                    sorgu = "WHERE SIRDURUM = 'Aktif' ORDER BY name"
                ElseIf Durum = DurumTip.Pasif Then
                    ' Each branch carries its own ORDER BY. A Durum matching none of the three
                    ' leaves sorgu empty, which returns all rows in no guaranteed order.
                    sorgu = "WHERE SIRDURUM = 'Pasif' ORDER BY name"
                End If

                Con.ConnectionString = Connection.ConnectionString
                If Con.State = ConnectionState.Open Then Con.Close()
                Con.Open()

                Dim Com As SqlCommand = New SqlCommand
                Com.Connection = Con
                ' With Durum Aktif and catalog Demo, the text becomes "select SIRID id, SIRAD name
                ' FROM Demo..TIK_TANSIRKET WITH(NOLOCK) WHERE SIRDURUM = 'Aktif' ORDER BY name".
                ' The ORDER BY uses the SELECT alias.
                Com.CommandText = "select SIRID id, SIRAD name FROM " & Catalog & "..TIK_TANSIRKET WITH(NOLOCK) " & sorgu & ""

                Dim Ad As SqlDataAdapter = New SqlDataAdapter(Com)
                ' Fill(Me) loads the rows into this table itself and creates the id and name
                ' columns from the result set, which the editors' ValueMember and DisplayMember
                ' point at.
                Ad.Fill(Me)
                If Con.State = ConnectionState.Open Then Con.Close()
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs after both success and failure, so the private connection never outlives
                ' the constructor.
                Con.Close()
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Fills lists from the BOLGE table in the Master catalog: rows with BOLGEFLAG 2 matched by
    ''' country, and rows with BOLGEFLAG 3 matched by Il. The filter values are fixed at
    ''' construction, so a different Il needs a new instance.
    ''' </summary>
    Public Class BolgeDoldur
        ''' <summary>
        ''' Only this connection's ConnectionString is read; each query builds and closes its own
        ''' connection from it.
        ''' </summary>
        Private con As SqlConnection
        Private Master As String
        Private Ulke, Il As String
        Public Sub New(ByVal _con As SqlConnection, ByVal _Master As String, ByVal _Ulke As String, ByVal _Il As String)
            Try
                con = _con
                Master = _Master
                Ulke = _Ulke
                Il = _Il
                ' In VB, Nothing compares equal to "", so a missing or an empty Ulke both fall
                ' back to "TÜRKİYE". Il gets no default, so an empty Il matches only rows whose
                ' BOLGEIL is the empty string.
                If Ulke = "" Then
                    Ulke = "TÜRKİYE"
                End If
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Returns the BOLGEADI values with BOLGEFLAG 2 for the stored Ulke, in BOLGEITEMNO order.
        ''' The country is sent as a parameter, while Master is joined into the text as the catalog
        ''' name.
        ''' </summary>
        Public Function IlDoldur() As DataTable
            Dim locNewCon As SqlConnection = New SqlConnection(con.ConnectionString)
            Try
                If locNewCon.State = ConnectionState.Open Then locNewCon.Close()
                locNewCon.Open()
                Dim sqlCommand As SqlCommand = New SqlCommand
                sqlCommand.Connection = locNewCon
                sqlCommand.Parameters.Clear()
                sqlCommand.CommandText = "SELECT BOLGEADI FROM " & Master & "..BOLGE WHERE BOLGEFLAG = 2 AND BOLGEULKE=@pBOLGEULKE ORDER BY BOLGEITEMNO"
                ' AddWithValue infers the parameter type from the String value; the value travels
                ' separately from the SQL text, so quotes in Ulke need no escaping.
                sqlCommand.Parameters.AddWithValue("@pBOLGEULKE", Ulke)
                Dim sqlAdapter As SqlDataAdapter = New SqlDataAdapter
                sqlAdapter.SelectCommand = sqlCommand
                Dim locDT As DataTable = New DataTable
                sqlAdapter.Fill(locDT)
                If locNewCon.State = ConnectionState.Open Then locNewCon.Close()
                Return locDT
            Catch ex As Exception
                Throw
            Finally
                locNewCon.Close()
            End Try
        End Function

        ''' <summary>
        ''' Overload that replaces the combo's items with the names from IlDoldur(). Clear runs
        ''' before the query, so if the query throws, the combo is left empty.
        ''' </summary>
        Public Sub IlDoldur(ByVal combo As DevExpress.XtraEditors.ComboBoxEdit)
            Try
                combo.Properties.Items.Clear()
                Dim Dt As DataTable = IlDoldur()
                For i As Integer = 0 To Dt.Rows.Count - 1
                    ' Only the first column, BOLGEADI, is read. Each value is added as text, so
                    ' the combo holds names and no ids.
                    combo.Properties.Items.Add(Dt.Rows(i)(0).ToString)
                Next
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Same shape as IlDoldur, but it returns BOLGEFLAG 3 rows whose BOLGEIL equals the Il
        ''' passed to the constructor, in BOLGEITEMNO order.
        ''' </summary>
        Public Function IlceDoldur() As DataTable
            Dim locNewCon As SqlConnection = New SqlConnection(con.ConnectionString)
            Try
                If locNewCon.State = ConnectionState.Open Then locNewCon.Close()
                locNewCon.Open()
                Dim sqlCommand As SqlCommand = New SqlCommand
                sqlCommand.Connection = locNewCon
                sqlCommand.Parameters.Clear()
                sqlCommand.CommandText = "SELECT BOLGEADI FROM " & Master & "..BOLGE WHERE BOLGEFLAG=3 AND BOLGEIL=@pBOLGEIL ORDER BY BOLGEITEMNO"
                sqlCommand.Parameters.AddWithValue("@pBOLGEIL", Il)
                Dim sqlAdapter As SqlDataAdapter = New SqlDataAdapter
                sqlAdapter.SelectCommand = sqlCommand
                Dim locDT As DataTable = New DataTable
                sqlAdapter.Fill(locDT)
                If locNewCon.State = ConnectionState.Open Then locNewCon.Close()
                Return locDT
            Catch ex As Exception
                Throw
            Finally
                locNewCon.Close()
            End Try
        End Function

        ''' <summary>
        ''' Fills the combo from IlceDoldur(). Il is only set by the constructor, so this must be
        ''' called on a BolgeDoldur built with the wanted Il.
        ''' </summary>
        Public Sub IlceDoldur(ByVal combo As DevExpress.XtraEditors.ComboBoxEdit)
            Try
                combo.Properties.Items.Clear()
                Dim Dt As DataTable = IlceDoldur()
                For i As Integer = 0 To Dt.Rows.Count - 1
                    ' Rows become plain strings in query order; an empty result leaves the combo
                    ' with no items.
                    combo.Properties.Items.Add(Dt.Rows(i)(0).ToString)
                Next
            Catch ex As Exception
                Throw
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Grid editor over SicilGridDt, which lists every Sicil row with no status or company filter.
    ''' </summary>
    Public Class SicilGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False

                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                ' Uses the unfiltered table, so ids of both active and passive records, in any
                ' company, still resolve to a name in the grid.
                Me.DataSource = New Repository.SicilGridDt(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Unfiltered Sicil list ordered by name. Unlike Sicil, it takes no Firma or Durum, so every
    ''' row of TIK_SICIL is included.
    ''' </summary>
    Public Class SicilGridDt
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                sqlCom.CommandText = "select SICILID id, SICILUNVAN name FROM " & Catalog & "..TIK_SICIL WITH(NOLOCK) ORDER BY name"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw ex
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Sicil rows filtered by status and by company id. The two fragments are built separately and
    ''' then joined, with sorgu supplying the WHERE and Firmas starting with AND.
    ''' </summary>
    Public Class Sicil
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String, Firma As Integer, Durum As DurumTip)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                Dim sorgu As String = ""
                If Durum = DurumTip.Tümü Then
                    sorgu = "WHERE SICILDURUM <> ''"
                ElseIf Durum = DurumTip.Aktif Then
                    sorgu = "WHERE SICILDURUM = 'Aktif'"
                ElseIf Durum = DurumTip.Pasif Then
                    sorgu = "WHERE SICILDURUM = 'Pasif'"
                End If

                Dim Firmas As String = ""
                If Firma = 0 Then
                    ' Firma 0 selects no particular company. The clause then compares SIRID with
                    ' the empty string instead of a fixed id, and rows with a NULL SIRID drop out.
                    Firmas = " AND SIRID <> ''"
                Else
                    ' Firma is an Integer, so only its digits are joined into the text: Firma = 12
                    ' gives "AND SIRID = 12".
                    Firmas = "AND SIRID = " & Firma & ""
                End If

                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                ' With Durum Pasif and Firma 12, the text ends "WHERE SICILDURUM = 'Pasif' AND
                ' SIRID = 12 ORDER BY name". The space joined here separates the two fragments.
                sqlCom.CommandText = "select SICILID id, SICILUNVAN name FROM " & Catalog & "..TIK_SICIL WITH(NOLOCK) " & sorgu & " " & Firmas & " ORDER BY name"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw ex
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Grid editor bound to the Departman table, built once when the editor is constructed.
    ''' </summary>
    Public Class DepartmanGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False
                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.Departman(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Department id/name rows ordered by TANDEPID, loaded in the constructor on a private
    ''' connection that Finally always closes.
    ''' </summary>
    Public Class Departman
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                ' Read with NOLOCK, like most lists here, so uncommitted department rows can
                ' appear.
                sqlCom.CommandText = "SELECT TANDEPID id,TANDEPACIK name FROM " & Catalog & "..TIK_TANDEPARTMAN WITH(NOLOCK) order by TANDEPID"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Grid editor bound to the Ayrilis table; its columns and data source are set once in the
    ''' constructor.
    ''' </summary>
    Public Class AyrilisGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False
                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.Ayrilis(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Ayrilis id/name rows ordered by TANAYRILID. The bare Throw rethrows with the original stack
    ''' trace, and Finally closes the connection.
    ''' </summary>
    Public Class Ayrilis
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                sqlCom.CommandText = "SELECT TANAYRILID id,TANAYRILACIKLAMA name FROM " & Catalog & "..TIK_TANAYRILIS WITH(NOLOCK) order by TANAYRILID"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class


    ''' <summary>
    ''' Grid editor bound to the Meslek table, queried once at construction.
    ''' </summary>
    Public Class MeslekGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False

                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.Meslek(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Meslek id/name rows ordered by TANMESID, read with NOLOCK into this table on a private
    ''' connection.
    ''' </summary>
    Public Class Meslek
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                sqlCom.CommandText = "SELECT TANMESID id,TANMESACIKLAMA name FROM " & Catalog & "..TIK_TANMESLEK WITH(NOLOCK) order by TANMESID"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class


    ''' <summary>
    ''' Grid editor bound to the Izin table, built the same way as the other grid editors.
    ''' </summary>
    Public Class IzinGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False

                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.Izin(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Standalone editor bound to the Izin list; it is the only class that checks the column count
    ''' before adding columns.
    ''' </summary>
    Public Class IzinLook
        Inherits DevExpress.XtraEditors.LookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False
                ' Columns are added only when the editor has none yet, so columns that are already
                ' present are kept instead of being doubled.
                If Me.Properties.Columns.Count = 0 Then
                    Me.Properties.Columns.Add(ClmId)
                    Me.Properties.Columns.Add(ClmName)
                End If

                Me.Properties.DataSource = New Repository.Izin(Connection, Catalog)
                Me.Properties.ValueMember = "id"
                Me.Properties.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Izin id/name rows ordered by description. This query has no NOLOCK hint, so it reads under
    ''' the connection's normal locking and can wait on open writers.
    ''' </summary>
    Public Class Izin
        Inherits DataTable

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Dim Con As SqlConnection = New SqlConnection
            Try
                Con.ConnectionString = Connection.ConnectionString
                If Con.State = ConnectionState.Open Then Con.Close()
                Con.Open()
                Dim Com As SqlCommand = New SqlCommand
                Com.Connection = Con
                Com.CommandText = "select IZINTANID id,IZINTANACIKLAMA name from " & Catalog & "..TIK_IZINTAN ORDER BY IZINTANACIKLAMA"
                Dim Ad As SqlDataAdapter = New SqlDataAdapter(Com)
                Ad.Fill(Me)
                If Con.State = ConnectionState.Open Then Con.Close()
            Catch ex As Exception
                Throw ex
            Finally
                Con.Close()
            End Try
        End Sub
    End Class


    ''' <summary>
    ''' Grid editor bound to the Guzergah table, queried once at construction.
    ''' </summary>
    Public Class GuzergahGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False

                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.Guzergah(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Guzergah id/name rows from TIK_SERVISGUZERGAH ordered by GUZERGAHID, read with NOLOCK.
    ''' </summary>
    Public Class Guzergah
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                sqlCom.CommandText = "SELECT GUZERGAHID id,GUZERGAHADI name FROM " & Catalog & "..TIK_SERVISGUZERGAH WITH(NOLOCK) order by GUZERGAHID"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class


    ''' <summary>
    ''' Grid editor bound to the TutanakTip table, queried once at construction.
    ''' </summary>
    Public Class TutanakTipGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Lütfen Seçim Yapınız ...")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False

                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.TutanakTip(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' TutanakTip id/name rows ordered by TANTUTID, loaded in the constructor; Finally closes the
    ''' private connection on every path.
    ''' </summary>
    Public Class TutanakTip
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                sqlCom.CommandText = "SELECT TANTUTID id,TANTUTTIP name FROM " & Catalog & "..TIK_TANTUTANAKTIP WITH(NOLOCK) order by TANTUTID"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw ex
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Grid editor bound to the Personel table, with the same header as LookPersonel.
    ''' </summary>
    Public Class PersonelGrid
        Inherits RepositoryItemLookUpEdit

        Private ClmId As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("id", "Id")
        ''' <summary>
        ''' The visible column carries "Adı Soyadı" instead of the selection prompt used by the
        ''' other editors.
        ''' </summary>
        Private ClmName As New DevExpress.XtraEditors.Controls.LookUpColumnInfo("name", "Adı Soyadı")

        Public Sub New(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal Catalog As String)
            Try
                ClmId.Visible = False

                Me.Columns.Add(ClmId)
                Me.Columns.Add(ClmName)
                Me.DataSource = New Repository.Personel(Connection, Catalog)
                Me.ValueMember = "id"
                Me.DisplayMember = "name"
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Personel rows with a combined name, ordered by PERID, loaded in the constructor on a private
    ''' connection.
    ''' </summary>
    Public Class Personel
        Inherits DataTable

        Public Sub New(ByVal Con As SqlConnection, ByVal Catalog As String)
            Dim sqlCon As SqlConnection = New SqlConnection
            Try
                sqlCon.ConnectionString = Con.ConnectionString
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                sqlCon.Open()
                Dim sqlCom As SqlCommand = New SqlCommand
                sqlCom.Connection = sqlCon
                ' PERADI and PERSOYAD are joined with one space, so "Ali" and "Kaya" become "Ali
                ' Kaya". Under SQL Server's default setting, a NULL in either part makes the whole
                ' name NULL, so that row shows blank text.
                sqlCom.CommandText = "SELECT PERID id,PERADI + ' ' + PERSOYAD name FROM " & Catalog & "..TIK_PERSONEL WITH(NOLOCK) order by PERID"
                Dim sqlAd As SqlDataAdapter = New SqlDataAdapter(sqlCom)
                sqlAd.Fill(Me)
                If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
            Catch ex As Exception
                Throw
            Finally
                sqlCon.Close()
            End Try
        End Sub
    End Class
End Class
