' Turns DevExpress editor values into text: dates as an eight-digit date, a space and 24-hour
' hours and minutes, and numbers as decimal text with a dot separator. Each shared function
' returns a fixed default for a missing or blank value and rethrows any conversion error
' unchanged.
Imports DevExpress.XtraEditors

Public Class IConvert
    Public Shared Function Tarih(ByVal Deger As DevExpress.XtraEditors.DateEdit) As String

        Try
            Dim tmpStr As String = ""
            If (Deger.EditValue Is Nothing) Then
                tmpStr = ""
            Else
                If Deger.EditValue.ToString.Trim = "" Then
                    tmpStr = ""
                Else
                    ' Seconds and smaller parts are dropped by the format.
                    tmpStr = CType(Deger.EditValue, Date).ToString("yyyyMMdd HH:mm")
                End If
            End If
            Return tmpStr
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function Tarih2(ByVal Deger As DateTimeOffsetEdit) As String

        Try
            Dim tmpStr As String = ""
            If (Deger.EditValue Is Nothing) Then
                tmpStr = ""
            Else
                If Deger.EditValue.ToString.Trim = "" Then
                    tmpStr = ""
                Else
                    ' The offset is not written, so values at different offsets that show the same
                    ' clock time give the same string.
                    tmpStr = CType(Deger.EditValue, DateTimeOffset).ToString("yyyyMMdd HH:mm")
                End If
            End If
            Return tmpStr
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function Rakam(ByVal Deger As TextEdit) As String

        Try
            Dim tmpStr As String = "0"
            If (Deger.EditValue Is Nothing) Then
                tmpStr = "0"
            Else
                If Deger.EditValue.ToString() = "" Then
                    tmpStr = "0"
                Else
                    ' The Decimal goes back to text in the current culture, so a comma-decimal
                    ' culture yields "12,5", which the Replace below turns into "12.5".
                    tmpStr = CType(Deger.EditValue, Decimal)
                End If
            End If
            Return tmpStr.ToString().Replace(",", ".")
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
