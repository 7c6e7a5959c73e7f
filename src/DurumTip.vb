''' <summary>
''' Three-valued state selector whose members are numbered 1 to 3 rather than from 0.
''' </summary>
Public Enum DurumTip
    Tümü = 1
    Aktif = 2
    Pasif = 3
End Enum
