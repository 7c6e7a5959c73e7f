Public Class TarihFark


    Public Function YasHesapla(Dt1 As Date, Dt2 As Date) As Integer
        ' Integer division drops the part year, so 548 days yields 1 and 364 days 0.
        Try

            Return ((Dt2 - Dt1).Days \ 365)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
