''' <summary>
''' One sale on the device that TOKEN_DEVICE names (else the stand-in's device.json), each call
''' printed with its answer.
''' </summary>
Module Ornek
    Dim okc As OKC = New OKC_Token

    Sub yaz(ByVal cagri As String, ByVal cevap As String)
        Console.WriteLine(cagri & " : " & cevap)
    End Sub

    Sub Main()
        yaz("yazarkasabagla", okc.yazarkasabagla("", "", "", "", ""))
        Dim bilgi As String = okc.yazarkasabilgial()
        yaz("yazarkasabilgial", bilgi)
        yaz("tip_fis", okc.tip_fis())
        yaz("evrak_satirsatis", okc.evrak_satirsatis("EKMEK", "", "2", "1", "12.50", "False", "", "", ""))
        yaz("evrak_satirsatis", okc.evrak_satirsatis("PEYNIR", "", "0.5", "1", "80", "True", "", "", ""))
        Dim kalan As String = okc.evrak_aratoplam()
        yaz("evrak_aratoplam", kalan)
        ' An X30TR takes the payment into the basket before it is sent; a 300TR takes it after.
        If bilgi.StartsWith("300TR") Then
            yaz("evrak_sepetyazdir", okc.evrak_sepetyazdir())
            yaz("odeme_nakit", okc.odeme_nakit(kalan, "", "", "", ""))
        Else
            yaz("odeme_nakit", okc.odeme_nakit(kalan, "", "", "", ""))
            yaz("evrak_sepetyazdir", okc.evrak_sepetyazdir())
        End If
        yaz("getzno", okc.getzno())
        yaz("getfisno", okc.getfisno())
        yaz("yazarkasakapat", okc.yazarkasakapat(""))
    End Sub
End Module
