Public Class TarihFark


    Public Function YasHesapla(Dt1 As Date, Dt2 As Date) As Integer
        ' Division gives a Double that is rounded on return, so 548 days yields 2, not 1.
        Try

            Return ((Dt2 - Dt1).Days / 365)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
