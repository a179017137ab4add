' KeyCode: the caption of stock class 10 (004's price list reads it).
Partial Module KeyCode
    Public sStokSinifTipi10 As String = "Sınıf 10"
End Module
