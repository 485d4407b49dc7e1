''' <summary>
''' A form whose lbl_sonuc label the tests read for the driver's last result, such as "Sonuç : 0".
''' </summary>
Public Class Frm_Gmp3Test
End Class
