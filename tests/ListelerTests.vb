Imports DevExpress.XtraEditors

''' <summary>Jobs 1 to 4: the reference lists and their editors.</summary>
Public Class ListelerTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor resets the shared Islemler
    ''' settings before each one.
    ''' </summary>
    Public Sub New()
        Hazirla()
    End Sub

    ''' <summary>
    ''' Makes an empty LookUpEdit, lets the given Repository call fill it, and returns it. The test
    ''' can then read the DataSource and columns the call left behind.
    ''' </summary>
    Private Shared Function Look(doldur As Action(Of LookUpEdit)) As LookUpEdit
        Dim e As New LookUpEdit
        doldur(e)
        Return e
    End Function

    ''' <summary>
    ''' The five seeded companies include one with an empty status and one with a NULL status, and
    ''' no expected list contains them, not even Tümü. Rows come back in name order rather than id
    ''' order: Alfa (2), Beta (1), Çelik (3).
    ''' </summary>
    <Theory>
    <InlineData(DurumTip.Tümü, "2 Alfa|1 Beta|3 Çelik")>
    <InlineData(DurumTip.Aktif, "1 Beta|3 Çelik")>
    <InlineData(DurumTip.Pasif, "2 Alfa")>
    Public Sub CompanyListsAreFilteredByStatusInNameOrder(durum As DurumTip, beklenen As String)
        ' Each case clears and reseeds the table, so the outcome does not depend on which case or
        ' test ran before.
        Sql("DELETE FROM HR..TIK_TANSIRKET; INSERT INTO HR..TIK_TANSIRKET VALUES (1, N'Beta', 'Aktif'), (2, N'Alfa', 'Pasif'), " &
            "(3, N'Çelik', 'Aktif'), (4, N'Boş', ''), (5, N'Yok', NULL);")
        ' LookFirma fills an editor it is handed instead of returning one. That is why the call
        ' goes through the Look helper.
        Dim e = Look(Sub(l) Call New Repository().LookFirma(Baglanti, "HR", l, durum))
        Assert.Equal(beklenen, Liste(e.Properties.DataSource))
        ' The editor should show only the name: the id column stays hidden, but it is still the
        ' value member.
        Assert.Equal({False, True}, e.Properties.Columns.Select(Function(c) c.Visible))
        Assert.Equal({"id", "name"}, {e.Properties.ValueMember, e.Properties.DisplayMember})
        ' The grid and look factories must give the same rows as LookFirma for each status.
        Assert.Equal(beklenen, Liste(New Repository.FirmaGrid(Baglanti, "HR", durum).DataSource))
        Assert.Equal(beklenen, Liste(New Repository.FirmaLook(Baglanti, "HR", durum).Properties.DataSource))
    End Sub

    <Fact>
    Public Sub RegistryListsAreFilteredByCompanyAndStatus()
        Sql("DELETE FROM HR..TIK_SICIL; INSERT INTO HR..TIK_SICIL VALUES (1, N'Merkez', 'Aktif', 12), (2, N'Fabrika', 'Pasif', 12), " &
            "(3, N'Depo', 'Aktif', 7), (4, N'Şube', 'Aktif', NULL), (5, N'Eski', '', 7);")
        ' Company 12 with Aktif leaves only Merkez. Fabrika shares the company but is Pasif.
        Assert.Equal("1 Merkez", Liste(New Repository.Sicil(Baglanti, "HR", 12, DurumTip.Aktif)))
        ' Company 0 with Tümü spans companies 12 and 7 in name order. It still leaves out Şube,
        ' whose company is NULL, and Eski, whose status is empty.
        Assert.Equal("3 Depo|2 Fabrika|1 Merkez", Liste(New Repository.Sicil(Baglanti, "HR", 0, DurumTip.Tümü)))
        ' SicilGrid takes no filter, so all five rows come back, including the NULL-company and
        ' empty-status ones.
        Assert.Equal("3 Depo|5 Eski|2 Fabrika|1 Merkez|4 Şube", Liste(New Repository.SicilGrid(Baglanti, "HR").DataSource))
        ' LookSicil clears its columns, so it can run again when the company changes.
        Dim e = Look(Sub(l) Call New Repository().LookSicil(Baglanti, "HR", l, 12, DurumTip.Pasif))
        ' The same editor is refilled for another company and status. Only the second call's rows
        ' should remain.
        Call New Repository().LookSicil(Baglanti, "HR", e, 7, DurumTip.Aktif)
        Assert.Equal("3 Depo", Liste(e.Properties.DataSource))
        ' Two columns, not four, after two fills of one editor.
        Assert.Equal(2, e.Properties.Columns.Count)
    End Sub

    <Fact>
    Public Sub OtherReferenceListsComeInTheirOrder()
        ' Every table gets the same two rows, and their id order is the opposite of their name
        ' order (Ç sorts before Ü). Each expected string therefore shows which ordering a list
        ' uses.
        For Each tablo In {"TIK_TANDEPARTMAN", "TIK_TANAYRILIS", "TIK_TANMESLEK", "TIK_IZINTAN", "TIK_SERVISGUZERGAH", "TIK_TANTUTANAKTIP", "TIK_TANTUTKARAR"}
            Sql("DELETE FROM HR.." & tablo & "; INSERT INTO HR.." & tablo & " VALUES (1, N'Ücretli'), (2, N'Çalışma');")
        Next
        ' Personnel are inserted with id 2 first, so an id-ordered result cannot come from
        ' insertion order.
        Sql("DELETE FROM HR..TIK_PERSONEL; INSERT INTO HR..TIK_PERSONEL VALUES (2, N'Ayşe', N'Yılmaz', 0, '', '', '', '', NULL), " &
            "(1, N'Ali', N'Kaya', 0, '', '', '', '', NULL);")
        Dim r As New Repository
        Dim idSirasi = "1 Ücretli|2 Çalışma"
        Assert.Equal(idSirasi, Liste(Look(Sub(l) r.LookDepartman(Baglanti, "HR", l)).Properties.DataSource))
        Assert.Equal(idSirasi, Liste(Look(Sub(l) r.LookAyrilis(Baglanti, "HR", l)).Properties.DataSource))
        Assert.Equal(idSirasi, Liste(Look(Sub(l) r.LookMeslek(Baglanti, "HR", l)).Properties.DataSource))
        Assert.Equal(idSirasi, Liste(Look(Sub(l) r.LookGuzergah(Baglanti, "HR", l)).Properties.DataSource))
        Assert.Equal(idSirasi, Liste(Look(Sub(l) r.LookTutanakTip(Baglanti, "HR", l)).Properties.DataSource))
        Assert.Equal(idSirasi, Liste(r.TutanakKarar(Baglanti, "HR")))
        ' Leave lists are the exception: they are sorted by name, so Çalışma comes before Ücretli.
        Assert.Equal("2 Çalışma|1 Ücretli", Liste(Look(Sub(l) r.LookIzin(Baglanti, "HR", l)).Properties.DataSource))
        Assert.Equal("2 Çalışma|1 Ücretli", Liste(New Repository.IzinLook(Baglanti, "HR").Properties.DataSource))
        ' Each personnel row is expected to read id, first name and surname, in id order.
        Assert.Equal("1 Ali Kaya|2 Ayşe Yılmaz", Liste(Look(Sub(l) r.LookPersonel(Baglanti, "HR", l)).Properties.DataSource))
        Assert.Equal(idSirasi, Liste(New Repository.DepartmanGrid(Baglanti, "HR").DataSource))
        Assert.Equal("1 Ali Kaya|2 Ayşe Yılmaz", Liste(New Repository.PersonelGrid(Baglanti, "HR").DataSource))
    End Sub

    <Fact>
    Public Sub ProvinceAndDistrictListsFollowCountryAndProvince()
        ' The second value separates provinces (2) from districts (3), and districts name their
        ' province. The expected orders follow the last value, not the name: Keçiören (1) comes
        ' before Çankaya (2).
        Sql("DELETE FROM HRMASTER..BOLGE; INSERT INTO HRMASTER..BOLGE VALUES (N'Ankara', 2, N'TÜRKİYE', '', 2), (N'Adana', 2, N'TÜRKİYE', '', 1), " &
            "(N'Berlin', 2, N'ALMANYA', '', 1), (N'Çankaya', 3, N'TÜRKİYE', N'Ankara', 2), (N'Keçiören', 3, N'TÜRKİYE', N'Ankara', 1), " &
            "(N'Seyhan', 3, N'TÜRKİYE', N'Adana', 1);")
        ' An empty country still yields the TÜRKİYE provinces and leaves out Berlin.
        Dim bolge As New Repository.BolgeDoldur(Baglanti, "HRMASTER", "", "Ankara")
        Assert.Equal("Adana|Ankara", Liste(bolge.IlDoldur()))
        Assert.Equal("Keçiören|Çankaya", Liste(bolge.IlceDoldur()))
        Assert.Equal("Berlin", Liste(New Repository.BolgeDoldur(Baglanti, "HRMASTER", "ALMANYA", "").IlDoldur()))
        Dim combo As New ComboBoxEdit
        bolge.IlDoldur(combo)
        ' Filling the same combo twice still leaves two items, so each fill replaces the previous
        ' items.
        bolge.IlDoldur(combo)
        Assert.Equal({"Adana", "Ankara"}, combo.Properties.Items.Cast(Of String))
        ' A district fill into the combo replaces the province items with Adana's single district.
        Call New Repository.BolgeDoldur(Baglanti, "HRMASTER", "", "Adana").IlceDoldur(combo)
        Assert.Equal({"Seyhan"}, combo.Properties.Items.Cast(Of String))
    End Sub
End Class
