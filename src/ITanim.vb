''' <summary>
''' Shared properties hold one process-wide copy that every caller reads and overwrites.
''' </summary>
Public Class ITanim
    ''' <summary>
    ''' Until something assigns them, these auto-implemented properties hold their type defaults:
    ''' False here and 0 for the Integer ones below.
    ''' </summary>
    Public Shared Property Cinsiyet As Boolean
    Public Shared Property Firma As Integer
    Public Shared Property IsYeri As Integer
    Public Shared Property Gorev As Integer
    Public Shared Property Departman As Integer
    ''' <summary>
    ''' The String properties stay Nothing until assigned, so readers should check for Nothing
    ''' before using the value.
    ''' </summary>
    Public Shared Property SigortaTur As String
    Public Shared Property IstihdamDurum As String
    Public Shared Property BankAd As String
    Public Shared Property BankSube As String
    Public Shared Property BankSubeKod As String

    ''' <summary>
    ''' Ozkod1 to Ozkod5 are separate slots, and writing one leaves the other four unchanged.
    ''' </summary>
    Public Shared Property Ozkod1 As String
    Public Shared Property Ozkod2 As String
    Public Shared Property Ozkod3 As String
    Public Shared Property Ozkod4 As String
    Public Shared Property Ozkod5 As String
End Class
