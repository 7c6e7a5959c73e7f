''' <summary>Jobs 5 and 6: the personnel print preview and the pay security that it rests on.</summary>
Public Class PersonelTests
    ''' <summary>
    ''' The base pay right plus the print right, comma-separated, as KULYETKIKOD holds them.
    ''' </summary>
    Private Const Yazdir = "PersonelUcret,PersonelUcretYazdir"

    Public Sub New()
        Hazirla()
        ' Two people with pay and bank values are seeded, and the constructor has already reset
        ' the rights to none. Each test therefore starts from the same data.
        Sql("DELETE FROM HR..TIK_PERSONEL; INSERT INTO HR..TIK_PERSONEL VALUES " &
            "(1, N'Ali', N'Kaya', 12500.5, N'Net', N'Ziraat', N'Kızılay', '0123', N'4A'), (2, N'Ayşe', N'Yılmaz', 9000, N'Brüt', N'Halk', N'Ulus', '0456', N'4B');")
    End Sub

    ''' <summary>The preview window that SnapView opened last: its document text and its rows.</summary>
    Private Shared Function Onizleme() As (Metin As String, Satirlar As DataTable)
        ' Takes the most recently opened form as the preview. It must hold exactly one TextBox and
        ' one DataGridView. The form is closed before returning so previews do not pile up across
        ' tests.
        Dim f = Application.OpenForms(Application.OpenForms.Count - 1)
        Dim sonuc = (f.Controls.OfType(Of TextBox).Single().Text, CType(f.Controls.OfType(Of DataGridView).Single().DataSource, DataTable))
        f.Close()
        Return sonuc
    End Function

    <Theory>
    <InlineData("", False)>
    <InlineData(Yazdir, True)>
    Public Sub PrintPreviewShowsTheTemplateAndThePersonWithPayOnlyWithTheRight(yetki As String, ucretGorunur As Boolean)
        ' Rights must be set before SnapView, because they decide whether pay columns are filled.
        Hazirla(yetki)
        IO.Directory.CreateDirectory(ObredexCommon.Islemler.Path.DizaynPath)
        ' The template file is the name plus .rcp in DizaynPath, as the expected text shows.
        IO.File.WriteAllText(IO.Path.Combine(ObredexCommon.Islemler.Path.DizaynPath, "Kart.rcp"), "Personel kartı")
        Call New ISnap().SnapView("Kart", 1)
        Dim o = Onizleme()
        Assert.Equal("Personel kartı", o.Metin)
        Dim p = o.Satirlar.Rows.Cast(Of DataRow).Single()
        Assert.Equal({"Ali", "Kaya", "4A"}, {p("PERADI"), p("PERSOYAD"), p("PERBANKSIGORTALILIKTURU")})
        ' Without the right, PERMAAS and PERBANKADI come back as DBNull. PERBANKSIGORTALILIKTURU,
        ' though named like a bank column, stays visible in both cases.
        Assert.Equal(If(ucretGorunur, {12500.5D, "Ziraat"}, {DBNull.Value, DBNull.Value}), {p("PERMAAS"), p("PERBANKADI")})
    End Sub

    <Fact>
    Public Sub PrintPreviewOpensWithoutATemplate()
        ' No Yok.rcp exists, so the text is empty, but person 2's row still appears.
        Call New ISnap().SnapView("Yok", 2)
        Dim o = Onizleme()
        Assert.Equal("", o.Metin)
        Assert.Equal("Ayşe", o.Satirlar.Rows(0)("PERADI"))
    End Sub

    ''' <summary>
    ''' Kart needs only PersonelUcret. Every other action needs both PersonelUcret and its own
    ''' right: the action right alone, or the base with a different action's right, gives False.
    ''' </summary>
    <Theory>
    <InlineData("PersonelUcret", PersonelUcretGuvenligi.Erisim.Kart, True)>
    <InlineData("", PersonelUcretGuvenligi.Erisim.Kart, False)>
    <InlineData("PersonelUcret,PersonelUcretListe", PersonelUcretGuvenligi.Erisim.Liste, True)>
    <InlineData(Yazdir, PersonelUcretGuvenligi.Erisim.Yazdir, True)>
    <InlineData("PersonelUcret,PersonelUcretDisaAktar", PersonelUcretGuvenligi.Erisim.DisaAktar, True)>
    <InlineData("PersonelUcret,PersonelUcretDuzenle", PersonelUcretGuvenligi.Erisim.Duzenle, True)>
    <InlineData("PersonelUcret,PersonelUcretListe", PersonelUcretGuvenligi.Erisim.Yazdir, False)>
    <InlineData("PersonelUcretYazdir", PersonelUcretGuvenligi.Erisim.Yazdir, False)>
    Public Sub PayRightNeedsTheBaseRightAndTheOneForTheAction(yetki As String, islem As PersonelUcretGuvenligi.Erisim, beklenen As Boolean)
        Hazirla(yetki)
        Assert.Equal(beklenen, PersonelUcretGuvenligi.Yetkili(islem))
    End Sub

    ''' <summary>
    ''' The check ignores case, and Nothing counts as not sensitive.
    ''' </summary>
    <Theory>
    <InlineData("PERMAAS", True)>
    <InlineData("PERUCRETTIPI", True)>
    <InlineData("perbanksube", True)>
    <InlineData("PERBANKSIGORTALILIKTURU", False)>
    <InlineData("PERADI", False)>
    <InlineData(Nothing, False)>
    Public Sub SensitiveColumnsArePayAndBankOnes(alan As String, beklenen As Boolean)
        Assert.Equal(beklenen, PersonelUcretGuvenligi.HassasAlan(alan))
    End Sub

    <Fact>
    Public Sub SelectListHidesSensitiveColumnsWithoutTheRight()
        Using cn As New SqlConnection(Baglanti.ConnectionString)
            cn.Open()
            Hazirla("PersonelUcret")
            ' Kart access with the base right keeps every column. Liste without PersonelUcretListe
            ' swaps each sensitive column for NULL under the same name and in the same position.
            Assert.Equal("[P].*", PersonelUcretGuvenligi.SecimAlanlari(cn, "HR"))
            Assert.Equal("[P].[PERID],[P].[PERADI],[P].[PERSOYAD],NULL AS [PERMAAS],NULL AS [PERUCRETTIPI],NULL AS [PERBANKADI]," &
                         "NULL AS [PERBANKSUBE],NULL AS [PERBANKSUBEKOD],[P].[PERBANKSIGORTALILIKTURU]",
                         PersonelUcretGuvenligi.SecimAlanlari(cn, "HR", "P", PersonelUcretGuvenligi.Erisim.Liste))
            Hazirla()
            ' An empty alias drops the bracketed prefix.
            Assert.StartsWith("[PERID],[PERADI],", PersonelUcretGuvenligi.SecimAlanlari(cn, "HR", ""))
            ' A blank catalog name is rejected as an argument. HRMASTER fails with
            ' InvalidOperationException instead.
            Assert.Throws(Of ArgumentException)(Function() PersonelUcretGuvenligi.SecimAlanlari(cn, " "))
            Assert.Throws(Of InvalidOperationException)(Function() PersonelUcretGuvenligi.SecimAlanlari(cn, "HRMASTER"))
        End Using
    End Sub
End Class
