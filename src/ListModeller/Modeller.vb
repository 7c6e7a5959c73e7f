' Plain department records whose properties start at zero, empty or False; TANDEPARTMAN nests
' children in AltDepartman, which stays Nothing until assigned.
Namespace ListModeller
Public Class Modeller


    Public Class DEPARTMAN

        Public Property DEPARMANID As Integer = 0
        Public Property DEPARTMANPRNID As Integer = 0
        Public Property DEPARTMANACIKLAMA As String = ""

    End Class

    Public Class TANDEPARTMAN
        Public Property TANDEPID As Integer = 0
        Public Property TANDEPKOD As String = ""
        Public Property TANDEPACIK As String = ""
        Public Property TANDEPBAGLIKOD As String = ""
        Public Property TANDEPTUR As Boolean = False

        Public Property AltDepartman As List(Of TANDEPARTMAN)

    End Class

End Class
End Namespace
