Imports DevExpress.XtraEditors
Imports ObredexCommon
Imports PelviVia.Library

''' <summary>
''' The calling program's part: sets Islemler from App.config, then shows the library's lists and
''' its personnel print.
''' </summary>
Module Ornek
    Sub Main()
        ' Every setting comes from App.config's appSettings, using the keys Baglanti, IKName,
        ' DizaynPath, KULYETKIKOD and Master. A key that is missing reads as Nothing.
        Dim ayar = ConfigurationManager.AppSettings
        ' The library reads these shared Islemler values. They are set before any Repository call,
        ' because the next lines take the connection from Islemler.Command.
        Islemler.Command = New SqlCommand With {.Connection = New SqlConnection(ayar("Baglanti"))}
        Islemler.ApplicationName = "Örnek"
        Islemler.IKName = ayar("IKName")
        ' The template folder is taken relative to the program's folder. For example, "Dizayn"
        ' under C:\App\ gives C:\App\Dizayn. A rooted value is kept as it is, as Path.Combine
        ' does.
        Islemler.Path.DizaynPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ayar("DizaynPath"))
        Islemler.KulInfo.KULYETKIKOD = ayar("KULYETKIKOD")

        Dim cn = Islemler.Command.Connection
        Dim firma As New LookUpEdit, sicil As New LookUpEdit, personel As New LookUpEdit
        Dim il As New ComboBoxEdit, ilce As New ComboBoxEdit
        Dim yazdir As New Button With {.Text = "Yazdır", .AutoSize = True}
        Dim r As New Repository
        r.LookFirma(cn, Islemler.IKName, firma, DurumTip.Aktif)
        r.LookSicil(cn, Islemler.IKName, sicil, 0, DurumTip.Tümü)
        r.LookPersonel(cn, Islemler.IKName, personel)
        Call New Repository.BolgeDoldur(cn, ayar("Master"), "", "").IlDoldur(il)
        ' Each change of province builds a new BolgeDoldur with the chosen il.Text, which refills
        ' the district list.
        AddHandler il.SelectedIndexChanged, Sub() Call New Repository.BolgeDoldur(cn, ayar("Master"), "", il.Text).IlceDoldur(ilce)
        AddHandler yazdir.Click, Sub()
                                     ' With no person chosen, the button does nothing.
                                     If personel.EditValue Is Nothing Then Return
                                     Call New ISnap().SnapView("Kart", CInt(personel.EditValue))
                                 End Sub

        Dim duzen As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(10)}
        ' The first tuple's CType makes the array's element type (String, Control), so the other
        ' controls fit in it. Each pair becomes a label and its control in the two-column layout.
        For Each satir In {("Şirket", CType(firma, Control)), ("Sicil", sicil), ("Personel", personel), ("İl", il), ("İlçe", ilce), ("", yazdir)}
            duzen.Controls.Add(New Label With {.Text = satir.Item1, .AutoSize = True, .Anchor = AnchorStyles.Left})
            satir.Item2.Width = 300
            duzen.Controls.Add(satir.Item2)
        Next
        Dim pencere As New Form With {.Text = "Örnek", .Width = 460, .Height = 300}
        pencere.Controls.Add(duzen)
        ' This call blocks until the window is closed.
        Application.Run(pencere)
    End Sub
End Module
