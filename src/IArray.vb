''' <summary>
''' Holds fixed string lists used as selection choices and maps a chosen Yakinlik entry to its
''' matching degree list. YakinlikSelected returns the field arrays themselves, not copies, so a
''' caller that changes an element changes that list for every later call on this instance.
''' </summary>
Public Class IArray


    Public OgreminDurumu As String() = {"", "İlkokul", "Ortaokul", "Lise", "Ön Lisans", "Lisans", "Yüksek Lisans", "Doktora"}
    Public KanGrubu As String() = {"", "A Rh+", "A Rh-", "B Rh+", "B Rh-", "AB Rh+", "AB Rh-", "0 Rh+", "0 Rh-"}

    Public Yakinlik As String() = {"", "Eş", "Çocuk", "Babası", "Annesi", "Diğer"}
    Public YakinlikDerecesiCocuk As String() = {"", "Öz", "Üvey", "Evlat Edinilmiş", "Anne Babasını Kaybetmiş Torun", "Nafakası Sağlanan Çocuk"}
    Public YakinlikDerecesiEsDiger As String() = {""}
    Public YakinlikDerecesiBabaAnne As String() = {"Öz", "Üvey"}

    Public DemirbasState() As String = {"Aktif", "Satıldı", "Hurdaya Ayrıldı", "Kayıp"}


    ''' <summary>
    ''' Input that matches no case, including the blank first Yakinlik entry, gets a new one-blank
    ''' array; for example "Annesi" and "Babası" both give {"Öz", "Üvey"}.
    ''' </summary>
    Public Function YakinlikSelected(ByVal Secim As String) As String()
        Try
            Dim strDeger As String() = {""}
            Select Case Secim
                Case "Eş"
                    strDeger = YakinlikDerecesiEsDiger
                Case "Çocuk"
                    strDeger = YakinlikDerecesiCocuk
                Case "Babası"
                    strDeger = YakinlikDerecesiBabaAnne
                Case "Annesi"
                    strDeger = YakinlikDerecesiBabaAnne
                Case "Diğer"
                    strDeger = YakinlikDerecesiEsDiger
            End Select
            Return strDeger
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
