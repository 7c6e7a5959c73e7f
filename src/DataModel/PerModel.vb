Namespace Global.PelviVia.DataModel

    ''' <summary>
    ''' The personnel data set: its tables carry the columns of TIK_PERSONEL and TIK_PERYAKINLIK
    ''' (Schema.sql), typed alike, with the schema's NOT NULL columns not allowing DBNull.
    ''' </summary>
    Partial Public Class PerModel
        Inherits DataSet

        ''' <summary>
        ''' Rows added to this table raise an error when PERID, PERMAAS or one of the four bank
        ''' columns is left DBNull. Only the names, PERBANKSIGORTALILIKTURU and the surname may stay
        ''' empty.
        ''' </summary>
        Public Class PERSONELDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("PERSONEL")
                Columns.Add("PERID", GetType(Integer)).AllowDBNull = False
                Columns.Add("PERADI", GetType(String))
                Columns.Add("PERSOYAD", GetType(String))
                ' Decimal keeps the salary exact, with no floating-point rounding.
                Columns.Add("PERMAAS", GetType(Decimal)).AllowDBNull = False
                Columns.Add("PERUCRETTIPI", GetType(String)).AllowDBNull = False
                Columns.Add("PERBANKADI", GetType(String)).AllowDBNull = False
                Columns.Add("PERBANKSUBE", GetType(String)).AllowDBNull = False
                Columns.Add("PERBANKSUBEKOD", GetType(String)).AllowDBNull = False
                Columns.Add("PERBANKSIGORTALILIKTURU", GetType(String))
            End Sub
        End Class

        ''' <summary>
        ''' No primary key or relation to PERSONEL is set on this table, so PERYAKPERID values are
        ''' not checked against PERID.
        ''' </summary>
        Public Class PERYAKINLIKDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("PERYAKINLIK")
                Columns.Add("PERYAKID", GetType(Integer)).AllowDBNull = False
                Columns.Add("PERYAKPERID", GetType(Integer)).AllowDBNull = False
                Columns.Add("PERYAKADSOYAD", GetType(String))
                Columns.Add("PERYAKYAKINLIK", GetType(String))
            End Sub
        End Class
    End Class
End Namespace
