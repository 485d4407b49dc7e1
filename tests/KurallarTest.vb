''' <summary>
''' The rules, branches and refusals that the jobs rest on.
''' </summary>
Public Class KurallarTest
    <Fact>
    Sub evrak_satirsatis_redleri()
        Dim okc As OKC = bagla(0)
        ' The refusals come in order: no document; a line over the receipt limit; a section 2 line
        ' over TEKSTIL's 50.00 limit, while exactly 50 passes.
        Assert.Equal("Belge Başlatılmamış", okc.evrak_satirsatis("A", "", "1", "1", "1", "False", "", "", ""))
        okc.tip_fis()
        Assert.Equal("Fiş Limiti Aşıldı", okc.evrak_satirsatis("A", "", "1", "1", "9900.01", "False", "", "", ""))
        Assert.Equal("Departman Limiti Aşıldı", okc.evrak_satirsatis("A", "", "1", "2", "50.01", "False", "", "", ""))
        Assert.Equal("0", okc.evrak_satirsatis("A", "", "1", "2", "50", "False", "", "", ""))
        ' With the 50 line this makes 60 lines in all, so the next one is the first refused.
        For i As Integer = 2 To 60
            okc.evrak_satirsatis("A", "", "1", "1", "1", "False", "", "", "")
        Next
        Assert.Equal("Satır Sayısı Aşıldı", okc.evrak_satirsatis("A", "", "1", "1", "1", "False", "", "", ""))
    End Sub

    <Fact>
    Sub sepetgonder_redleri()
        Dim okc As OKC = bagla(0)
        ' "Sepet Boş" comes with no document open. The zero-total refusal comes once a document is
        ' open but has no lines.
        Assert.Equal("Sepet Boş", okc.evrak_sepetyazdir())
        okc.tip_fis()
        Assert.Equal("Sepet tutarı sıfır veya sıfırdan küçük olamaz!", okc.evrak_sepetyazdir())
    End Sub

    <Fact>
    Sub cihaz_cevaplari()
        ' Type 9: the third section is numbered 5 on the device, so a line of section 3 is refused.
        Dim okc As OKC = bagla(0, 5)
        okc.tip_fis()
        okc.evrak_satirsatis("A", "", "1", "3", "1", "False", "", "", "")
        ' The device's type 9 answer comes back as a message that starts with this text.
        Assert.StartsWith("Sepet POS tarafından işlenemedi", okc.evrak_sepetyazdir())

        ' Status -1: a 300TR payment with no open document.
        okc = satis(1)
        ' The basket was never sent on model 1, so the device answers status -1. The driver
        ' returns its message and also shows it on the label.
        Assert.Equal("Açık belge bulunamadı", okc.odeme_nakit("25", "", "", "", ""))
        Assert.Equal("Sonuç : Açık belge bulunamadı", etiket())

        ' A receipt closed with another payment type than the first one asked, and a refused one.
        okc = satis(0)
        okc.odeme_kredi("25", "1", "5", "", "", "", "")
        Dim token As OKC_Token = okc
        ' The device's answers are fed straight to the callback. Status 0 with one payment of type
        ' 1 shows "0~1", listing the type that closed the receipt, though credit was asked. A
        ' nonzero status shows the message instead.
        token._serialInCallback(3, "{""status"":0,""paymentItems"":[{""type"":1,""amount"":2500}]}")
        Assert.Equal("Sonuç : 0~1", etiket())
        token._serialInCallback(3, "{""status"":4,""message"":""Kağıt bitti""}")
        Assert.Equal("Sonuç : Kağıt bitti", etiket())
    End Sub

    <Fact>
    Sub cihaz_bagli_degilken()
        Dim okc As OKC = satis(0)
        okc.yazarkasakapat("")
        Assert.True(Threading.SpinWait.SpinUntil(Function() Not OKC_Token.cihazbagli, 2000))
        For Each cevap As String In {okc.yazarkasabilgial(), okc.tip_fis(), okc.tip_efatura("", "", "", "", ""), okc.evrak_satirsatis("A", "", "1", "1", "1", "False", "", "", ""),
                                     okc.evrak_aratoplam(), okc.odeme_nakit("1", "", "", "", ""), okc.evrak_sepetyazdir(), okc.evrak_belgeiptal(), okc.getzno(), okc.okcmesaj_persampos()}
            ' Each of these calls, getzno and the note included, answers the same text after the
            ' link is cut.
            Assert.Equal("Cihaz Bağlantısı Sağlanmalı", cevap)
        Next
    End Sub
End Class
