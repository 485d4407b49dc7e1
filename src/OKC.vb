''' <summary>
''' What the point-of-sale program holds: one driver per cash register brand inherits it, and every
''' function answers with a string.
''' </summary>
Public MustInherit Class OKC
    ''' <summary>
    ''' The Token driver answers "0" once linked and "Bağlantı Kurulamadı" when the device is not
    ''' linked. A later call on the same object, after the device is linked, connects, as the tests
    ''' expect.
    ''' </summary>
    Public MustOverride Function yazarkasabagla(ByVal tip As String, ByVal adres As String, ByVal serino As String, ByVal sepet As String, ByVal zsifre As String) As String
    ''' <summary>
    ''' The tests expect "Bağlantı Kesildi" when a link is cut, and "0" when the driver is already
    ''' unlinked.
    ''' </summary>
    Public MustOverride Function yazarkasakapat(ByVal serino As String) As String
    ''' <summary>
    ''' As the tests expect, the answer starts with the model name, then gives each section as
    ''' number|rate|name|limit|meal followed by ~. Model index 1 gives "300TR", 20 percent gives 0.2
    ''' and a 50.00 limit gives 5000 in hundredths. deps is filled from the same data, and the
    ''' example tells 300TR from X30TR by this prefix.
    ''' </summary>
    Public MustOverride Function yazarkasabilgial() As String
    Public MustOverride Function _hatakodlari(hata As String) As String
    Public MustOverride Function cekmeceac() As String
    ''' <summary>
    ''' On a device at Z 7 whose last receipt was 41, the tests expect "7" here and "42" from
    ''' getfisno once a receipt has closed.
    ''' </summary>
    Public MustOverride Function getzno() As String
    Public MustOverride Function getfisno() As String
    Public MustOverride Function fiskopyasi(ByVal zno As String, ByVal fisno As String, ByVal ekuno As String) As String
    Public MustOverride Function kasiyerlogin(ByVal kod As String, ByVal sifre As String) As String
    Public MustOverride Function kasiyerlogout() As String
    Public MustOverride Function okcmesaj(ByVal mesaj As String) As String
    ''' <summary>
    ''' In the tests this puts a note that is not blank on the basket, and the note reaches the
    ''' device with evrak_sepetyazdir.
    ''' </summary>
    Public MustOverride Function okcmesaj_persampos() As String
    ''' <summary>
    ''' A tip_ call opens the document, and without one evrak_satirsatis answers "Belge
    ''' Başlatılmamış". While unlinked, the tests expect "Cihaz Bağlantısı Sağlanmalı" from this,
    ''' tip_efatura, yazarkasabilgial, getzno, okcmesaj_persampos and the evrak_ and odeme_nakit
    ''' calls.
    ''' </summary>
    Public MustOverride Function tip_fis() As String
    Public MustOverride Function tip_irsaliye(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String) As String
    ''' <summary>
    ''' The tests expect documentType 9005, vdtcno as the customer's tax number and seri and sirano
    ''' joined with a dash ("A-123") as the serial. tip_efatura also gives 9005.
    ''' </summary>
    Public MustOverride Function tip_fatura(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String, ByVal doviz As String) As String
    Public MustOverride Function tip_efatura(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String, ByVal doviz As String) As String
    Public MustOverride Function tip_earsiv(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String, ByVal doviz As String) As String
    ''' <summary>
    ''' After this call, evrak_aratoplam answers the receipt's own tutar, "150.5", in the tests.
    ''' </summary>
    Public MustOverride Function tip_avansmakbuzu(ByVal isim As String, ByVal vdtcno As String, ByVal tutar As String) As String
    Public MustOverride Function tip_otopark(ByVal plaka As String, ByVal tarih As String) As String
    Public MustOverride Function tip_giderpusulasi() As String
    Public MustOverride Function tip_kasagiris(ByVal tutar As String) As String
    ''' <summary>
    ''' The tests expect documentType 9002, tutar sent as the tax-free amount in hundredths (150.5
    ''' gives 15050), and seri and sirano joined with no dash ("B7") as documentNo.
    ''' </summary>
    Public MustOverride Function tip_tahsilat(ByVal isim As String, ByVal vdtcno As String, ByVal tutar As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String) As String
    Public MustOverride Function tip_kasacikis(ByVal tutar As String) As String
    Public MustOverride Function tip_yemekfisi() As String
    Public MustOverride Function tip_kurumfaturatahsilat(ByVal aboneno As String, ByVal faturano As String, ByVal tarih As String, ByVal tutar As String, ByVal firmaunvan As String, ByVal komisyon As String) As String
    ''' <summary>
    ''' Gives what is left to pay, in the caller's units: a 2 x 12.50 basket with 10 paid in cash
    ''' answers "15", and the same basket paid 25 by card answers "0".
    ''' </summary>
    Public MustOverride Function evrak_aratoplam() As String
    Public MustOverride Function evrak_satiriptal(ByVal satir As String) As String
    ''' <summary>
    ''' On an X30TR the tests expect a basket marked void to be sent. On a 300TR whose basket is
    ''' already sent, the void ends the document, so a later payment answers "Belge Başlatılmamış".
    ''' </summary>
    Public MustOverride Function evrak_belgeiptal() As String
    Public MustOverride Function evrak_belgeodemekontrol() As String
    Public MustOverride Function evrak_belgekapat() As String
    ''' <summary>
    ''' Numbers come as text with a dot, and departman is a section number whose tax rate the line
    ''' takes. "True" for tartilabilir makes the unit Kilogram. The tests expect a refusal for the
    ''' 61st line, for a line over a section's limit (50.01 against 50.00, while 50 passes), and for
    ''' a 9900.01 line against the receipt limit.
    ''' </summary>
    Public MustOverride Function evrak_satirsatis(ByVal isim As String, ByVal barkod As String, ByVal miktar As String, ByVal departman As String, ByVal tutar As String, ByVal tartilabilir As String, ByVal indirimtipi As String, ByVal indirimmiktar As String, ByVal doviz As String) As String
    ''' <summary>
    ''' Sends the basket, with its payments on an X30TR. The tests expect "Sepet Boş" with no
    ''' document, a zero-total refusal with no lines, and a message starting "Sepet POS tarafından
    ''' işlenemedi" when the device rejects a section.
    ''' </summary>
    Public MustOverride Function evrak_sepetyazdir() As String
    Public MustOverride Function evrak_satirsatiskdv(ByVal isim As String, ByVal barkod As String, ByVal miktar As String, ByVal kdv As String, ByVal tutar As String, ByVal tartilabilir As String, ByVal doviz As String) As String
    Public MustOverride Function indirim_satir_yuzde(ByVal fiyat_oran As String, ByVal satirno As String) As String
    Public MustOverride Function indirim_satir_tutar(ByVal fiyat_oran As String, ByVal satirno As String) As String
    Public MustOverride Function indirim_tutar(ByVal fiyat_oran As String) As String
    Public MustOverride Function indirim_yuzde(ByVal fiyat_oran As String) As String
    Public MustOverride Function rapor_x() As String
    Public MustOverride Function rapor_z() As String
    Public MustOverride Function rapor_gunsonu(ByVal banka As String) As String
    Public MustOverride Function rapor_ekubelgeokumadonemsel(ByVal baslangic As String, ByVal bitis As String, ByVal ekuno As String) As String
    Public MustOverride Function rapor_ekubelgeokumazno(ByVal baslangicz As String, ByVal bitisz As String, ByVal baslangicfis As String, ByVal bitisfis As String, ByVal ekuno As String) As String
    Public MustOverride Function rapor_ekubelgeokumafisno(ByVal fisno As String, ByVal zno As String, ByVal ekuno As String) As String
    Public MustOverride Function rapor_malibellekraporutarih(ByVal baslangic As String, ByVal bitis As String) As String
    Public MustOverride Function rapor_malibellekraporuz(ByVal baslangic As String, ByVal bitis As String) As String
    Public MustOverride Function rapor_ekudetay() As String
    Public MustOverride Function odeme(ByVal odemetipi As String, ByVal taksit As String, ByVal banka_firma_id As String, ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    ''' <summary>
    ''' On an X30TR the payment joins the basket. On a 300TR it goes to the device at once, and the
    ''' device's message, such as "Açık belge bulunamadı", comes back as the answer.
    ''' </summary>
    Public MustOverride Function odeme_nakit(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    ''' <summary>
    ''' In the tests, a 25.00 card payment with taksit "1" and bankaid "5" covers the whole 2 x
    ''' 12.50 basket on an X30TR.
    ''' </summary>
    Public MustOverride Function odeme_kredi(ByVal tutar As String, ByVal taksit As String, ByVal bankaid As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_puan(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_yemekceki(ByVal tutar As String, ByVal firmaid As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_mobil(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_giderpusulasi(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_ikram(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_odemesiz(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_kapora(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_bankatransferi(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_carihesap(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    Public MustOverride Function odeme_hediyeceki(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
    ''' <summary>
    ''' The tests expect "YOK" on an X30TR. On a 300TR a void payment goes to the device and the
    ''' answer is "0".
    ''' </summary>
    Public MustOverride Function odeme_iptal(ByVal id As String) As String
    Public MustOverride Function programlama_fislimityaz(ByVal tutar As String) As String
    ''' <summary>
    ''' The tests expect "100000" even from a driver that was never connected.
    ''' </summary>
    Public MustOverride Function programlama_fislimit() As String
    Public MustOverride Function programlama_fisbaslik() As String
    Public MustOverride Function programlama_fisbaslikyaz(ByVal isim1 As String, ByVal isim2 As String, ByVal adres1 As String, ByVal adres2 As String, ByVal adres3 As String, ByVal vdaire As String, ByVal vno As String, ByVal mersis As String, ByVal sicil As String, ByVal web As String) As String
    Public MustOverride Function programlama_bankalistesi() As String
    Public MustOverride Function programlama_yemekcekilistesi() As String
    Public MustOverride Function programlama_kdvlistesi() As String
    ''' <summary>
    ''' Gives the same section list as yazarkasabilgial after "Departmanlar---" and refills deps
    ''' even when it was set to Nothing.
    ''' </summary>
    Public MustOverride Function programlama_departmanlistesi() As String
    Public MustOverride Function programlama_departmanyaz(ByVal departmanlar As String) As String
    Public MustOverride Function programlama_doviz(ByVal profil As String) As String
    Public MustOverride Function programlama_dovizyaz(ByVal profil As String, ByVal usd As String, ByVal eur As String, ByVal gbp As String) As String
End Class
