' OKC_Token.cihazbagli is Shared: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Yardimci
    ''' <summary>
    ''' Writes the stand-in device's settings and points it at them through TOKEN_DEVICE: Z 7, last
    ''' receipt 41, sections 1 GIDA 20%, 2 TEKSTIL with a limit of 50.00, and a meal section numbered
    ''' ucuncu. The program starts unlinked.
    ''' </summary>
    Sub cihaz(ByVal model As Integer, Optional ByVal bagli As Boolean = True, Optional ByVal ucuncu As Integer = 3)
        Dim dosya As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(dosya, "{""linked"":" & bagli.ToString.ToLower & ",""deviceIndex"":" & model & ",""serialNo"":""ST1"",""zNo"":7,""receiptNo"":41,""sections"":[" &
            "{""sectionNo"":1,""name"":""GIDA"",""taxPercent"":20,""limit"":0,""type"":0}," &
            "{""sectionNo"":2,""name"":""TEKSTIL"",""taxPercent"":10,""limit"":5000,""type"":0}," &
            "{""sectionNo"":" & ucuncu & ",""name"":""YEMEK"",""taxPercent"":10,""limit"":0,""type"":1}]}")
        Environment.SetEnvironmentVariable("TOKEN_DEVICE", dosya)
        OKC_Token.cihazbagli = False
    End Sub

    ''' <summary>
    ''' A driver linked to that device, its sections read, as the program starts.
    ''' </summary>
    Function bagla(ByVal model As Integer, Optional ByVal ucuncu As Integer = 3) As OKC
        cihaz(model, True, ucuncu)
        bagla = New OKC_Token
        Assert.Equal("0", bagla.yazarkasabagla("", "", "", "", ""))
        bagla.yazarkasabilgial()
    End Function

    ''' <summary>
    ''' A receipt with one line of 2 x 12.50 in section 1, not yet sent.
    ''' </summary>
    Function satis(ByVal model As Integer) As OKC
        satis = bagla(model)
        satis.tip_fis()
        Assert.Equal("0", satis.evrak_satirsatis("EKMEK", "", "2", "1", "12.50", "False", "", "", ""))
    End Function

    ''' <summary>
    ''' The last basket that went to the device, as logla wrote it.
    ''' </summary>
    Function sonsepet() As Basket
        Dim satir As String = IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "okc.log")).Last(Function(s) s.Contains("""basketID"""))
        sonsepet = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Basket)(satir.Substring(satir.IndexOf("{")))
    End Function

    Function etiket() As String
        etiket = My.MyProject.Forms.Frm_Gmp3Test.lbl_sonuc.Text
    End Function
End Module
