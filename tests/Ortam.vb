Imports ObredexCommon

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the calling program sets up: Islemler from the connection string that the test command
''' puts in SQL_CONNECTION (the SQL Server stand-in, catalogs HR and HRMASTER from Schema.sql).
''' </summary>
Public Module Ortam
    Public ReadOnly Baglanti As New SqlConnection(Environment.GetEnvironmentVariable("SQL_CONNECTION"))

    Public Sub Hazirla(Optional yetkiKodu As String = "")
        Islemler.Command = New SqlCommand With {.Connection = Baglanti}
        Islemler.ApplicationName = "Personel"
        Islemler.IKName = "HR"
        Islemler.Path.DizaynPath = IO.Path.Combine(IO.Path.GetTempPath(), "dizayn-test")
        Islemler.KulInfo.KULYETKIKOD = yetkiKodu
    End Sub

    Public Sub Sql(metin As String)
        Using cn As New SqlConnection(Baglanti.ConnectionString), cm As New SqlCommand(metin, cn)
            cn.Open()
            cm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A list's rows as "id name|id name", in their order.</summary>
    Public Function Liste(kaynak As Object) As String
        Return String.Join("|", CType(kaynak, DataTable).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function
End Module
