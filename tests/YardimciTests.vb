Imports System.Globalization
Imports DevExpress.XtraEditors

''' <summary>Jobs 7 to 9: editor values to SQL text, relation lists and age.</summary>
Public Class YardimciTests
    <Fact>
    Public Sub DateEditorsGiveMinuteText()
        ' Seconds are dropped, not rounded: 14:30:59 gives 14:30 as yyyyMMdd HH:mm.
        Assert.Equal("20240305 14:30", IConvert.Tarih(New DateEdit With {.EditValue = #3/5/2024 2:30:59 PM#}))
        ' The offset value keeps its own clock time. With +03:00 it is still 14:30, not shifted.
        Assert.Equal("20240305 14:30", IConvert.Tarih2(New DateTimeOffsetEdit With {.EditValue = New DateTimeOffset(2024, 3, 5, 14, 30, 59, TimeSpan.FromHours(3))}))
        Assert.Equal("", IConvert.Tarih(New DateEdit))
        Assert.Equal("", IConvert.Tarih2(New DateTimeOffsetEdit))
    End Sub

    <Fact>
    Public Sub NumberTextUsesADotAndZeroForEmpty()
        Dim kultur = CultureInfo.CurrentCulture
        Try
            ' Turkish culture reads a comma as the decimal mark, and Rakam must still output a
            ' dot. Empty and missing values give "0", and non-numbers throw.
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("tr-TR")
            Assert.Equal("1234.5", IConvert.Rakam(New TextEdit With {.Text = "1234,5"}))
            Assert.Equal("0", IConvert.Rakam(New TextEdit With {.EditValue = ""}))
            Assert.Equal("0", IConvert.Rakam(New TextEdit))
            Assert.ThrowsAny(Of InvalidCastException)(Function() IConvert.Rakam(New TextEdit With {.Text = "abc"}))
        Finally
            ' The culture is restored even after a failure, so later tests keep theirs.
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try
    End Sub

    ''' <summary>
    ''' Only Çocuk, Babası and Annesi have degrees. The Çocuk list starts with an empty entry.
    ''' </summary>
    <Theory>
    <InlineData("Eş", "")>
    <InlineData("Çocuk", "|Öz|Üvey|Evlat Edinilmiş|Anne Babasını Kaybetmiş Torun|Nafakası Sağlanan Çocuk")>
    <InlineData("Babası", "Öz|Üvey")>
    <InlineData("Annesi", "Öz|Üvey")>
    <InlineData("Diğer", "")>
    <InlineData("Kardeş", "")>
    Public Sub RelationDegreesFollowTheRelation(yakinlik As String, beklenen As String)
        Assert.Equal(beklenen, String.Join("|", New IArray().YakinlikSelected(yakinlik)))
    End Sub

    <Fact>
    Public Sub AgeCountsWholeYears()
        Dim t = #1/1/2000#
        ' 548 days is about a year and a half and counts as 1. 364 days counts as 0, so partial
        ' years are dropped.
        Assert.Equal(1, New TarihFark().YasHesapla(t, t.AddDays(548)))
        Assert.Equal(0, New TarihFark().YasHesapla(t, t.AddDays(364)))
    End Sub
End Class
