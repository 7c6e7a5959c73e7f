' Stand-in for ObredexCommon, the shared library of the application that calls this one: only the
' members that the library calls, written from those callers.

''' <summary>
''' The calling program's settings, set by that program at its start.
''' </summary>
Public NotInheritable Class Islemler
    Public Shared Property Command As SqlClient.SqlCommand
    Public Shared Property ApplicationName As String
    Public Shared Property IKName As String
    Public Shared ReadOnly Property Path As New Yollar
    Public Shared ReadOnly Property KulInfo As New Kullanici

    Public Class Yollar
        ''' <summary>The folder of report templates.</summary>
        Public Property DizaynPath As String
    End Class

    Public Class Kullanici
        ''' <summary>The signed-in user's permission code.</summary>
        Public Property KULYETKIKOD As String
    End Class
End Class

Namespace Obredex.Editors
    Public Class Messages
        Private ReadOnly Baslik As String

        Public Sub New(applicationName As String)
            Baslik = applicationName
        End Sub
    End Class
End Namespace

Namespace Obredex.Yetki
    Public Enum Personel
        PersonelUcret
        PersonelUcretListe
        PersonelUcretYazdir
        PersonelUcretDisaAktar
        PersonelUcretDuzenle
    End Enum

    ''' <summary>
    ''' A plain stand-in for the sign-in and permission service: the permission code lists the
    ''' user's granted permissions by name, comma separated. Any other permission is refused.
    ''' </summary>
    Public Class Controls
        Private ReadOnly Izinler As String()

        Public Sub New(kod As String, command As SqlClient.SqlCommand)
            Izinler = Array.ConvertAll(If(kod, "").Split(","c), Function(s) s.Trim())
        End Sub

        Public Function Personel(izin As Global.ObredexCommon.Obredex.Yetki.Personel, uyari As Boolean) As Boolean
            If Array.IndexOf(Izinler, izin.ToString()) >= 0 Then Return True
            If uyari Then MessageBox.Show(izin.ToString() & " yetkiniz yok.", Islemler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Function
    End Class
End Namespace
