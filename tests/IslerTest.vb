''' <summary>
''' One test for each job of the point-of-sale program, through OKC_Token on the stand-in device.
''' </summary>
Public Class IslerTest
    <Fact>
    Sub yazarkasabagla_cihaz_yoksa_kurulamadi_sonra_yeniden_baglanir()
        ' The first connect meets a device file marked unlinked. cihaz(0) then writes a linked
        ' one, and the same driver object connects.
        cihaz(0, False)
        Dim okc As OKC = New OKC_Token
        Assert.Equal("Bağlantı Kurulamadı", okc.yazarkasabagla("", "", "", "", ""))
        cihaz(0)
        Assert.Equal("0", okc.yazarkasabagla("", "", "", "", ""))
        Assert.Equal("True", cihazbaglistr)
    End Sub

    <Fact>
    Sub yazarkasakapat_baglantiyi_keser()
        Dim okc As OKC = bagla(0)
        Assert.Equal("Bağlantı Kesildi", okc.yazarkasakapat(""))
        ' The Shared flag is polled for up to 2000 ms rather than read once, so the check holds
        ' whether the state change comes during the close or just after it.
        Assert.True(Threading.SpinWait.SpinUntil(Function() Not OKC_Token.cihazbagli, 2000))
        Assert.Equal("0", okc.yazarkasakapat(""))
    End Sub

    <Fact>
    Sub yazarkasabilgial_model_ve_bolumler()
        cihaz(1)
        Dim okc As OKC = New OKC_Token
        okc.yazarkasabagla("", "", "", "", "")
        ' Only YEMEK, of type 1, shows True. TEKSTIL's 5000 is its 50.00 limit in hundredths.
        Assert.Equal("300TR~1|0.2|GIDA|0|False~2|0.1|TEKSTIL|5000|False~3|0.1|YEMEK|0|True~", okc.yazarkasabilgial())
        ' deps has one entry per section in device order, so deps(1) is TEKSTIL.
        Assert.Equal(3, deps.Length)
        Assert.Equal(5000, deps(1).limit)
    End Sub

    <Fact>
    Sub programlama_departmanlistesi_tabloyu_doldurur()
        Dim okc As OKC = bagla(0)
        ' deps is cleared first, so the check on deps(2) shows that programlama_departmanlistesi
        ' refills it on its own, not through the yazarkasabilgial call in bagla.
        deps = Nothing
        Assert.Equal("Departmanlar---1|0.2|GIDA|0|False~2|0.1|TEKSTIL|5000|False~3|0.1|YEMEK|0|True~", okc.programlama_departmanlistesi())
        Assert.True(deps(2).yemek)
    End Sub

    <Fact>
    Sub tip_belge_turu_ve_bilgileri_cihaza_gider()
        Dim okc As OKC = bagla(0)
        Assert.Equal("0", okc.tip_fatura("1234567890", "A", "123", "18.12.2026", "TL"))
        okc.evrak_satirsatis("EKMEK", "", "1", "1", "25", "False", "", "", "")
        Assert.Equal("0", okc.evrak_sepetyazdir())
        ' sonsepet reads the basket back from okc.log, so these checks need the driver to log each
        ' basket's JSON.
        Dim sepet As Basket = sonsepet()
        Assert.Equal(9005, sepet.documentType)
        Assert.Equal("1234567890", sepet.customerInfo.taxID)
        Assert.Equal("A-123", sepet.infoReceiptInfo.serialNo)

        Assert.Equal("0", okc.tip_efatura("1234567890", "A", "124", "18.12.2026", "TL"))
        okc.evrak_satirsatis("EKMEK", "", "1", "1", "25", "False", "", "", "")
        Assert.Equal("0", okc.evrak_sepetyazdir())
        Assert.Equal(9005, sonsepet().documentType)
        ' Each basket gets its own id.
        Assert.NotEqual(sepet.basketID, sonsepet().basketID)

        Assert.Equal("0", okc.tip_tahsilat("ALİ", "111", "150.5", "B", "7", "18.12.2026"))
        okc.odeme_nakit("150.5", "", "", "", "")
        Assert.Equal("0", okc.evrak_sepetyazdir())
        sepet = sonsepet()
        Assert.Equal(9002, sepet.documentType)
        Assert.Equal(15050, sepet.taxFreeAmount)
        Assert.Equal("B7", sepet.infoReceiptInfo.documentNo)
        Assert.Equal("ALİ", sepet.customerInfo.name)
    End Sub

    <Fact>
    Sub evrak_satirsatis_satiri_sepete_ekler()
        Dim okc As OKC = bagla(0)
        okc.tip_fis()
        ' The price of 10 becomes 1000 hundredths and 1.5 becomes 1500 thousandths. The tax rate
        ' 20 and vatID 1 come from section 1 as bagla read it.
        Assert.Equal("0", okc.evrak_satirsatis("ELMA", "", "1.5", "1", "10", "True", "", "", ""))
        okc.evrak_sepetyazdir()
        Dim satir As Item = sonsepet().items.Single()
        Assert.Equal({1000, 1500, 20, 1}, {satir.price, satir.quantity, satir.taxPercent, satir.vatID})
        Assert.Equal("Kilogram", satir.unit)
    End Sub

    <Fact>
    Sub evrak_aratoplam_kalani_verir()
        ' satis sells 2 x 12.50 = 25.00, so 10 in cash leaves 15. A new advance receipt then makes
        ' its 150.5 the amount left.
        Dim okc As OKC = satis(0)
        okc.odeme_nakit("10", "", "", "", "")
        Assert.Equal("15", okc.evrak_aratoplam())
        okc.tip_avansmakbuzu("ALİ", "111", "150.5")
        Assert.Equal("150.5", okc.evrak_aratoplam())
    End Sub

    <Fact>
    Sub odeme_x30tr_sepette_300tr_hemen_gider()
        ' Model 0 keeps the 25.00 card payment in the basket, leaving 0 before anything is sent.
        ' Model 1 sends the basket first, and the cash payment closes receipt 41 + 1 = 42.
        Dim okc As OKC = satis(0)
        Assert.Equal("0", okc.odeme_kredi("25", "1", "5", "", "", "", ""))
        Assert.Equal("0", okc.evrak_aratoplam())

        okc = satis(1)
        okc.evrak_sepetyazdir()
        Assert.Equal("0", okc.odeme_nakit("25", "", "", "", ""))
        Assert.Equal("42", okc.getfisno())
    End Sub

    <Fact>
    Sub evrak_sepetyazdir_fisi_kapatir_getzno_getfisno_etiket()
        ' The 25 paid becomes 2500 hundredths, which covers the 2 x 1250 line, so the device
        ' closes the receipt. Z stays 7 and the label shows status 0.
        Dim okc As OKC = satis(0)
        okc.odeme_nakit("25", "", "", "", "")
        Assert.Equal("0", okc.evrak_sepetyazdir())
        Assert.Equal(2500, sonsepet().paymentItems.Single().amount)
        Assert.Equal("7", okc.getzno())
        Assert.Equal("42", okc.getfisno())
        Assert.Equal("Sonuç : 0", etiket())
    End Sub

    <Fact>
    Sub evrak_belgeiptal_belgeyi_iptal_eder()
        ' On model 0 nothing has reached the device yet, so the void travels as a basket.
        Dim okc As OKC = satis(0)
        Assert.Equal("0", okc.evrak_belgeiptal())
        Assert.True(sonsepet().isVoid)

        okc = satis(1)
        okc.evrak_sepetyazdir()
        Assert.Equal("0", okc.evrak_belgeiptal())
        ' The device's answer to the void payment closed the document, so the basket is gone.
        Assert.Equal("Belge Başlatılmamış", okc.odeme_nakit("25", "", "", "", ""))
    End Sub

    <Fact>
    Sub odeme_iptal_300tr_iptal_odemesi_gonderir()
        ' A void payment is refused on model 0 without reaching the device.
        Assert.Equal("YOK", satis(0).odeme_iptal("1"))

        Dim okc As OKC = satis(1)
        okc.evrak_sepetyazdir()
        Assert.Equal("0", okc.odeme_nakit("10", "", "", "", ""))
        Assert.Equal("0", okc.odeme_iptal("1"))
        ' The device closed the document on the void payment, so the basket is gone.
        Assert.Equal("Belge Başlatılmamış", okc.odeme_iptal("1"))
    End Sub

    <Fact>
    Sub okcmesaj_persampos_notu_sepetle_gider()
        Dim okc As OKC = satis(1)
        Assert.Equal("0", okc.okcmesaj_persampos())
        okc.evrak_sepetyazdir()
        ' Only non-blank is checked, since the note's text is not asserted.
        Assert.False(String.IsNullOrWhiteSpace(sonsepet().note))
    End Sub

    <Fact>
    Sub programlama_fislimit_sabit()
        ' The driver is built without connecting.
        Assert.Equal("100000", New OKC_Token().programlama_fislimit())
    End Sub
End Class
