' Drives a fiscal POS device through the POSCommunication library. It builds each document as a
' Basket, sends it as JSON, and turns the device's callback answers into the string results
' returned by the OKC overrides. Callers connect with yazarkasabagla, then call yazarkasabilgial,
' which fills deps and okcmodel. They then start a document with one of the tip_ functions, add
' lines with evrak_satirsatis, take payments with odeme and its wrappers, and send with
' evrak_sepetyazdir. The device answers on another thread through _serialInCallback, which writes
' sonuc; the sending methods poll that field, so it is the main state shared between the caller
' and the callback. Many overrides do no device work and just return "YOK".
Imports IntegrationHub
Imports System.Threading
Imports IntegrationHub.POSCommunication
Imports TokenDLL
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Public Class OKC_Token
    Inherits OKC
    ''' <summary>
    ''' Created by yazarkasabagla; every other device call goes through it, so those methods assume
    ''' a connect has already happened.
    ''' </summary>
    Public communication As POSCommunication
    ''' <summary>
    ''' The document being built. A tip_ function replaces it, evrak_satirsatis and odeme add to it,
    ''' and evrak_sepetyazdir or _serialInCallback may set it to Nothing after a send.
    ''' </summary>
    Private sepet As Basket
    ''' <summary>
    ''' musteri and bilgifisibilgi hold the customer and document details attached to the basket by
    ''' tip_fatura, tip_efatura and tip_earsiv; each of those calls creates new ones.
    ''' </summary>
    Private musteri As CustomerInfo
    Private bilgifisibilgi As InfoReceiptInfo
    ''' <summary>
    ''' The receipt last parsed from a device answer. It is written inside _ReceiptInfoFromJson and
    ''' read by getzno and getfisno.
    ''' </summary>
    Dim belgebilgisi As ReceiptInfo
    ''' <summary>
    ''' The answer text for the current send. Nothing means no answer has arrived yet; the wait
    ''' loops in evrak_sepetyazdir and odeme end when _serialInCallback assigns it.
    ''' </summary>
    Dim sonuc As String = ""
    ''' <summary>
    ''' Shared across all instances and set only inside the task that _deviceStateCallback queues.
    ''' Every public device method checks it first and returns the connection-required message when
    ''' it is False.
    ''' </summary>
    Public Shared cihazbagli As Boolean
    ''' <summary>
    ''' Holds the id passed with the last device-state callback.
    ''' </summary>
    Dim okcseri As String
    ''' <summary>
    ''' Holds "X30TR" or "300TR" after yazarkasabilgial runs, and selects the payment, cancel and
    ''' post-send behaviour. If it was never set, the "300TR"-only and "X30TR"-only branches are all
    ''' skipped.
    ''' </summary>
    Dim okcmodel As String


    '________________________________YAZARKASA AÇ KAPA_________________________________
    Public Overrides Function yazarkasabagla(ByVal tip As String, ByVal adres As String, ByVal serino As String, ByVal sepet As String, ByVal zsifre As String) As String

        ' On the first connect, the instance is fetched and both callbacks are registered before
        ' polling, because cihazbagli only turns True through the device-state callback.
        If communication Is Nothing Then
            communication = POSCommunication.getInstance("TOKEN FINTECH")
            communication.setDeviceStateCallback(AddressOf Me._deviceStateCallback)
            communication.setSerialInCallback(New SerialInCallback(AddressOf _serialInCallback))

            ' Polls 16 times, 600 ms apart (about 9.6 s at most), and returns "0" as soon as the
            ' shared flag is True.
            For i As Integer = 0 To 15
                If Not cihazbagli Then
                    Thread.Sleep(600)
                Else
                    Return "0"
                End If
            Next
            ' The connect-failed message is returned only after all 16 polls see the flag still
            ' False.
            yazarkasabagla = "Bağlantı Kurulamadı"
        Else
            ' For an existing connection, reConnect is called first; the instance is then fetched
            ' again and both callbacks are registered again before the same polling loop.
            communication.reConnect()
            communication = POSCommunication.getInstance("TOKEN FINTECH")
            communication.setDeviceStateCallback(AddressOf Me._deviceStateCallback)
            communication.setSerialInCallback(New SerialInCallback(AddressOf Me._serialInCallback))
            For i As Integer = 0 To 15
                If Not cihazbagli Then
                    Thread.Sleep(600)
                Else
                    Return "0"
                End If
            Next
            yazarkasabagla = "Bağlantı Kurulamadı"
        End If

    End Function

    Public Overrides Function yazarkasakapat(ByVal serino As String) As String
        ' When not connected, returns 0 without touching the connection.
        If cihazbagli = False Then
            Return 0
        Else
            Try
                ' communication keeps its reference after deleteCommunication, so a later
                ' yazarkasabagla takes the reConnect branch.
                communication.deleteCommunication()
                Return "Bağlantı Kesildi"
            Catch ex As Exception
                yazarkasakapat = ex.Message
            End Try
        End If
    End Function

    Public Overrides Function yazarkasabilgial() As String
        If Not cihazbagli Then
            yazarkasabilgial = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        ' Index 0 becomes "X30TR" and 1 becomes "300TR". Any other index stays in okcmodel as its
        ' digits, and no model-specific branch in this class matches it.
        okcmodel = communication.getActiveDeviceIndex
        If okcmodel = 0 Then
            okcmodel = "X30TR"
        ElseIf okcmodel = 1 Then
            okcmodel = "300TR"
        End If
        ' The device's fiscal info arrives as JSON; its sections become the department table that
        ' evrak_satirsatis reads by department number minus one.
        Dim info As FiscalInfo = _FiscalInfoFromJson(communication.getFiscalInfo)
        Dim departman As List(Of Section) = info.sections
        Dim liste As String
        liste = okcmodel & "~"
        ' An exception inside the loop is swallowed, and the list built up to that point is
        ' returned.
        Try
            ' One entry per section, in the device's order, so department "1" is deps(0).
            ReDim deps(departman.Count - 1)
            For i1 As Integer = 0 To departman.Count - 1
                deps(i1).kdvid = departman.Item(i1).sectionNo
                ' The tax percent is stored as a fraction, for example 18 becomes 0.18;
                ' evrak_satirsatis multiplies it back by 100.
                deps(i1).kdvorani = departman.Item(i1).taxPercent / 100
                deps(i1).isim = departman.Item(i1).name.ToString
                deps(i1).limit = departman.Item(i1).limit
                ' A section type of 0 gives False; any other type gives True.
                deps(i1).yemek = IIf(departman.Item(i1).type = 0, False, True)
                ' Builds the model, then one "kdvid|kdvorani|isim|limit|yemek~" group per section,
                ' for example "X30TR~1|0.18|name|0|False~".
                liste = liste & deps(i1).kdvid & "|" & deps(i1).kdvorani & "|" & deps(i1).isim & "|" & deps(i1).limit & "|" & deps(i1).yemek & "~"
            Next
        Catch ex As Exception
        End Try
        yazarkasabilgial = liste
    End Function
    '________________________________________________________________________________________

    '________________________________HATA KODU________________________________________________
    Public Overrides Function _hatakodlari(hata As String) As String
        ' Returns "YOK" for any input. Each other override below that only assigns "YOK" behaves
        ' the same way and never contacts the device.
        _hatakodlari = "YOK"
    End Function


    '________________________________________________________________________________________

    '________________________________ CEKMECE________________________________________________
    Public Overrides Function cekmeceac() As String
        cekmeceac = "YOK"
    End Function
    '________________________________________________________________________________________

    '________________________________ RAPORLAR________________________________________________
    Public Overrides Function getzno() As String
        If Not cihazbagli Then
            getzno = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        ' Reads the receipt from the latest callback, so the value reflects the last document the
        ' device answered for, not a fresh query.
        getzno = belgebilgisi.zNo
    End Function
    Public Overrides Function getfisno() As String
        If Not cihazbagli Then
            getfisno = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        getfisno = belgebilgisi.receiptNo
    End Function
    '________________________________________________________________________________________

    '________________________________FİŞ KOPYASI________________________________________________
    Public Overrides Function fiskopyasi(ByVal zno As String, ByVal fisno As String, ByVal ekuno As String) As String
        fiskopyasi = "YOK"
    End Function
    '________________________________________________________________________________________
    '________________________________KASIYER GİRİŞ________________________________________________
    Public Overrides Function kasiyerlogin(ByVal kod As String, ByVal sifre As String) As String
        kasiyerlogin = "YOK"
    End Function
    '________________________________________________________________________________________
    '________________________________KASIYER ÇIKIŞ________________________________________________
    Public Overrides Function kasiyerlogout() As String
        kasiyerlogout = "YOK"
    End Function
    '________________________________________________________________________________________

    '________________________________MESAJ________________________________________________
    Public Overrides Function okcmesaj(ByVal mesaj As String) As String
        okcmesaj = "YOK"

    End Function
    ''' <summary>
    ''' odeme calls this before each payment, so a basket must already exist in sepet.
    ''' </summary>
    Public Overrides Function okcmesaj_persampos() As String
        If Not cihazbagli Then
            okcmesaj_persampos = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If

        ' Puts a fixed note text on the current basket and returns "0".
        sepet.note = "       ~~ MITATEC POS ~~"
        okcmesaj_persampos = "0"
    End Function
    '_________________________________EVRAK TİPİ____________________________________________________
    '__________________________________SATIŞ FİŞİ________________________________________
    Public Overrides Function tip_fis() As String
        If Not cihazbagli Then
            tip_fis = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        ' Starts a basket of document type 0 with a new Guid as its id, discarding any basket that
        ' was still being built.
        sepet = New Basket
        sepet.basketID = Guid.NewGuid().ToString()

        sepet.createInvoice = False


        sepet.documentType = 0
        sepet.isVoid = False
        tip_fis = "0"
    End Function

    '__________________________________FATURALAR________________________________________
    Public Overrides Function tip_irsaliye(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String) As String
        tip_irsaliye = "YOK"
    End Function
    Public Overrides Function tip_fatura(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String, ByVal doviz As String) As String
        If Not cihazbagli Then
            tip_fatura = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        sepet = New Basket
        ' As in tip_fis, a new basket with a new Guid replaces the current one. This one also
        ' carries a customer tax id and document details.
        sepet.basketID = Guid.NewGuid().ToString()

        sepet.createInvoice = False


        'documentType(0: Satisfisi, 9000: Avansmakbuzu, 9001: Odemekanalimakbuzu, 9002: Kasagirismakbuzu, 9003:
        'Giderpusulasi, 9004: Telesatisfis, 9005: Efatura, 9006: Eirsaliye, 9007: Earsivfatura, 9008: Ticketfis)
        sepet.documentType = 9005
        sepet.isVoid = False
        musteri = New CustomerInfo
        bilgifisibilgi = New InfoReceiptInfo

        musteri.taxID = vdtcno
        bilgifisibilgi.documentDate = tarih
        ' Series and sequence are joined with a dash, so "A" and "123" give "A-123".
        bilgifisibilgi.serialNo = seri & "-" & sirano
        sepet.infoReceiptInfo = bilgifisibilgi
        sepet.customerInfo = musteri
        tip_fatura = "0"
    End Function
    Public Overrides Function tip_efatura(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String, ByVal doviz As String) As String
        If Not cihazbagli Then
            tip_efatura = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        sepet = New Basket
        sepet.basketID = Guid.NewGuid().ToString()

        sepet.createInvoice = False


        'documentType(0: Satisfisi, 9000: Avansmakbuzu, 9001: Odemekanalimakbuzu, 9002: Kasagirismakbuzu, 9003:
        'Giderpusulasi, 9004: Telesatisfis, 9005: Efatura, 9006: Eirsaliye, 9007: Earsivfatura, 9008: Ticketfis)
        sepet.documentType = 9005
        ' Unlike tip_fatura, which uses the same document type 9005, this also sets isWayBill to
        ' False explicitly.
        sepet.isWayBill = False
        sepet.isVoid = False
        musteri = New CustomerInfo
        bilgifisibilgi = New InfoReceiptInfo

        musteri.taxID = vdtcno
        bilgifisibilgi.documentDate = tarih
        bilgifisibilgi.serialNo = seri & "-" & sirano
        sepet.infoReceiptInfo = bilgifisibilgi
        sepet.customerInfo = musteri
        tip_efatura = "0"


    End Function
    Public Overrides Function tip_earsiv(ByVal vdtcno As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String, ByVal doviz As String) As String
        If Not cihazbagli Then
            tip_earsiv = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        sepet = New Basket
        sepet.basketID = Guid.NewGuid().ToString()

        sepet.createInvoice = False


        'documentType(0: Satisfisi, 9000: Avansmakbuzu, 9001: Odemekanalimakbuzu, 9002: Kasagirismakbuzu, 9003:
        'Giderpusulasi, 9004: Telesatisfis, 9005: Efatura, 9006: Eirsaliye, 9007: Earsivfatura, 9008: Ticketfis)
        sepet.documentType = 9007
        ' Same setup as tip_efatura, but with document type 9007.
        sepet.isWayBill = False
        sepet.isVoid = False
        musteri = New CustomerInfo
        bilgifisibilgi = New InfoReceiptInfo

        musteri.taxID = vdtcno
        bilgifisibilgi.documentDate = tarih
        bilgifisibilgi.serialNo = seri & "-" & sirano
        sepet.infoReceiptInfo = bilgifisibilgi
        sepet.customerInfo = musteri
        tip_earsiv = "0"


    End Function

    '__________________________________MAKBUZLAR________________________________________
    Public Overrides Function tip_avansmakbuzu(ByVal isim As String, ByVal vdtcno As String, ByVal tutar As String) As String
        If Not cihazbagli Then
            tip_avansmakbuzu = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        sepet = New Basket
        Dim customer As CustomerInfo
        customer = New CustomerInfo
        sepet.basketID = Guid.NewGuid().ToString()

        sepet.createInvoice = False
        'documentType(0: Satisfisi, 9000: Avansmakbuzu, 9001: Odemekanalimakbuzu, 9002: Kasagirismakbuzu, 9003:
        'Giderpusulasi, 9004: Telesatisfis, 9005: Efatura, 9006: Eirsaliye, 9007: Earsivfatura, 9008: Ticketfis)
        sepet.documentType = 9000
        sepet.isVoid = False

        customer.taxID = vdtcno
        customer.name = isim
        sepet.customerInfo = customer
        ' Receipts carry no item lines; the amount goes into taxFreeAmount in hundredths, so "50"
        ' becomes 5000. sepetgonder skips its price and item checks for this type.
        sepet.taxFreeAmount = CDbl(tutar) * 100

        tip_avansmakbuzu = "0"
    End Function
    Public Overrides Function tip_otopark(ByVal plaka As String, ByVal tarih As String) As String
        tip_otopark = "YOK"
    End Function
    Public Overrides Function tip_giderpusulasi() As String
        tip_giderpusulasi = "YOK"
    End Function
    Public Overrides Function tip_kasagiris(ByVal tutar As String) As String
        tip_kasagiris = "YOK"
    End Function
    Public Overrides Function tip_tahsilat(ByVal isim As String, ByVal vdtcno As String, ByVal tutar As String, ByVal seri As String, ByVal sirano As String, ByVal tarih As String) As String
        If Not cihazbagli Then
            tip_tahsilat = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        sepet = New Basket
        Dim customer As CustomerInfo
        customer = New CustomerInfo
        Dim bilgi As InfoReceiptInfo
        bilgi = New InfoReceiptInfo
        bilgi.documentDate = tarih
        ' Unlike the invoice types, series and sequence are joined with no separator here, so "A"
        ' and "123" give "A123", and the result goes to documentNo.
        bilgi.documentNo = seri & sirano
        sepet.basketID = Guid.NewGuid().ToString()

        sepet.createInvoice = False
        'documentType(0: Satisfisi, 9000: Avansmakbuzu, 9001: Odemekanalimakbuzu, 9002: Kasagirismakbuzu, 9003:
        'Giderpusulasi, 9004: Telesatisfis, 9005: Efatura, 9006: Eirsaliye, 9007: Earsivfatura, 9008: Ticketfis)
        sepet.documentType = 9002
        sepet.isVoid = False

        customer.taxID = vdtcno
        customer.name = isim
        sepet.infoReceiptInfo = bilgi
        sepet.customerInfo = customer
        ' The amount is stored in hundredths, as in tip_avansmakbuzu, and is what evrak_aratoplam
        ' adds back in.
        sepet.taxFreeAmount = CDbl(tutar) * 100

        tip_tahsilat = "0"
    End Function
    Public Overrides Function tip_kasacikis(ByVal tutar As String) As String
        tip_kasacikis = "YOK"
    End Function
    Public Overrides Function tip_yemekfisi() As String
        tip_yemekfisi = "YOK"
    End Function
    Public Overrides Function tip_kurumfaturatahsilat(ByVal aboneno As String, ByVal faturano As String, ByVal tarih As String, ByVal tutar As String, ByVal firmaunvan As String, ByVal komisyon As String) As String
        tip_kurumfaturatahsilat = "YOK"
    End Function
    '_______________________________BELGEYE YAZDIR____________________________________________
    Public Overrides Function evrak_aratoplam() As String
        Dim kalan As Double
        If Not cihazbagli Then
            evrak_aratoplam = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        ' With no basket started, the remaining amount is reported as "0".
        If sepet Is Nothing Then
            evrak_aratoplam = "0"
            Exit Function
        End If
        Dim odenen As Double = 0.0
        ' Sums the payments already added to the basket; on a 300TR these stay empty because odeme
        ' sends them straight to the device.
        For f As Integer = 0 To sepet.paymentItems.Count - 1
            odenen = odenen + sepet.paymentItems.Item(f).amount
        Next
        ' All values are in hundredths. A price of 2500 with 1000 paid and no tax-free amount
        ' leaves 1500, returned as 15.
        kalan = sepet.calculatePrice - odenen + sepet.taxFreeAmount
        evrak_aratoplam = kalan / 100
    End Function
    Public Overrides Function evrak_satiriptal(ByVal satir As String) As String
        evrak_satiriptal = "YOK"
    End Function
    Public Overrides Function evrak_belgeiptal() As String

        If Not cihazbagli Then
            evrak_belgeiptal = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        ' An empty basket is created here, so the Nothing check further down in this method always
        ' finds a basket.
        If sepet Is Nothing Then
            sepet = New Basket
        End If

        ' On a 300TR, the cancel is sent as a PaymentItem marked void; a return of 1 means the
        ' device took it.
        If okcmodel = "300TR" Then
            Dim pay As PaymentItem = New PaymentItem
            pay.isVoid = True
            Dim ret As Integer
            ret = communication.sendPayment(_JsonFromPayment(pay))
            If ret = 1 Then
                evrak_belgeiptal = "0"
            Else
                evrak_belgeiptal = "İptal Gönderilemedi"
                'belgeiptal ret gönderilemedi tekrar deneyin.
                Exit Function
            End If
        Else
            If sepet Is Nothing Then
                Return "0"
            End If
            ' On other models, the basket itself is marked void and sent, and sepetgonder's result
            ' is returned.
            sepet.isVoid = True
            evrak_belgeiptal = sepetgonder(sepet)
        End If

    End Function
    Public Overrides Function evrak_belgeodemekontrol() As String
        evrak_belgeodemekontrol = "YOK"
    End Function
    Public Overrides Function evrak_belgekapat() As String
        evrak_belgekapat = "YOK"
    End Function
    '________________________________________________________________________________________

    Public Overrides Function evrak_satirsatis(ByVal isim As String, ByVal barkod As String, ByVal miktar As String, ByVal departman As String, ByVal tutar As String, ByVal tartilabilir As String, ByVal indirimtipi As String, ByVal indirimmiktar As String, ByVal doviz As String) As String
        If Not cihazbagli Then
            evrak_satirsatis = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        ' A line can only be added after a tip_ function has created the basket.
        If sepet Is Nothing Then
            evrak_satirsatis = "Belge Başlatılmamış"
            Exit Function
        End If
        ' The check is done in hundredths: a basket at 989000 plus a line of "15" (1500) reaches
        ' 990500 and is refused.
        If sepet.calculatePrice + (CDbl(tutar) * 100) > 990000 Then
            evrak_satirsatis = "Fiş Limiti Aşıldı"
            Exit Function
        End If
        ' Refuses once the basket already holds 60 lines, so at most 60 lines fit.
        If sepet.items.Count > 59 Then
            evrak_satirsatis = "Satır Sayısı Aşıldı"
            Exit Function
        End If

        ' The department number is 1-based into deps, which yazarkasabilgial must have filled. A
        ' limit of 0 means no limit; otherwise a line price in hundredths above the limit is
        ' refused.
        If deps(CDbl(departman) - 1).limit <> 0 And CDbl(tutar) * 100 > deps(CDbl(departman) - 1).limit Then
            evrak_satirsatis = "Departman Limiti Aşıldı"
            Exit Function
        End If


        With sepet.items
            Dim urun As New Item
            urun.barcode = ""
            urun.name = isim
            urun.pluNo = 0
            ' The price is stored in hundredths, so "12.50" becomes 1250.
            urun.price = CDbl(tutar) * 100
            urun.sectionNo = Val(departman)
            urun.taxPercent = deps(CDbl(departman) - 1).kdvorani * 100
            urun.vatID = deps(CDbl(departman) - 1).kdvid
            ' A weighable line is sold by "Kilogram"; any other line is sold by "Adet".
            urun.unit = IIf(CBool(tartilabilir) = True, "Kilogram", "Adet")
            ' The quantity is stored in thousandths, so "1.5" becomes 1500.
            urun.quantity = CDbl(miktar) * 1000

            .Add(urun)
        End With

        evrak_satirsatis = "0"
    End Function
    Public Overrides Function evrak_sepetyazdir() As String


        If Not cihazbagli Then
            evrak_sepetyazdir = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If

        ' Cleared so that the wait below ends on this basket's own answer.
        sonuc = Nothing
        ' sonuc must already be Nothing at this point, or the wait below would end at once on an
        ' old answer.
        Dim gond = sepetgonder(sepet)


        ' The wait only happens when the basket was accepted. A queued or refused basket returns
        ' sepetgonder's message instead.
        If gond = "0" Then
            ' Waits until the answer arrives, at most 180000 sleeps of 1 ms (about three minutes).
            Dim sira As Integer = 0
            Do
                If sonuc Is Nothing Then
                    Thread.Sleep(1)
                Else
                    Exit Do
                End If
                sira = sira + 1
                If sira > 180000 Then
                    Exit Do
                End If
            Loop
        End If

        ' An X30TR basket is dropped after the send, so the next document needs a new tip_ call.
        ' Other models keep it, so odeme and evrak_belgeiptal can still use it.
        If okcmodel = "X30TR" Then
            sepet = Nothing
        End If

        ' If the wait timed out, sonuc is still Nothing, and that is what gets returned.
        evrak_sepetyazdir = IIf(gond = "0", sonuc, gond)
    End Function


    Public Overrides Function evrak_satirsatiskdv(ByVal isim As String, ByVal barkod As String, ByVal miktar As String, ByVal kdv As String, ByVal tutar As String, ByVal tartilabilir As String, ByVal doviz As String) As String
        evrak_satirsatiskdv = "YOK"
    End Function
    '__________________________________İNDİRİM SATIR________________________________________
    Public Overrides Function indirim_satir_yuzde(ByVal fiyat_oran As String, ByVal satirno As String) As String
        indirim_satir_yuzde = "YOK"
    End Function
    Public Overrides Function indirim_satir_tutar(ByVal fiyat_oran As String, ByVal satirno As String) As String
        indirim_satir_tutar = "YOK"
    End Function

    '__________________________________İNDİRİM EVRAK________________________________________
    Public Overrides Function indirim_tutar(ByVal fiyat_oran As String) As String
        indirim_tutar = "YOK"
    End Function
    Public Overrides Function indirim_yuzde(ByVal fiyat_oran As String) As String
        indirim_yuzde = "YOK"
    End Function
    '________________________________________RAPORLAR_______________________________________________

    Public Overrides Function rapor_x() As String
        rapor_x = "YOK"
    End Function
    Public Overrides Function rapor_z() As String
        rapor_z = "YOK"
    End Function
    Public Overrides Function rapor_gunsonu(ByVal banka As String) As String
        rapor_gunsonu = "YOK"
    End Function
    Public Overrides Function rapor_ekubelgeokumadonemsel(ByVal baslangic As String, ByVal bitis As String, ByVal ekuno As String) As String
        rapor_ekubelgeokumadonemsel = "YOK"
    End Function
    Public Overrides Function rapor_ekubelgeokumazno(ByVal baslangicz As String, ByVal bitisz As String, ByVal baslangicfis As String, ByVal bitisfis As String, ByVal ekuno As String) As String
        rapor_ekubelgeokumazno = "YOK"
    End Function
    Public Overrides Function rapor_ekubelgeokumafisno(ByVal fisno As String, ByVal zno As String, ByVal ekuno As String) As String
        rapor_ekubelgeokumafisno = "YOK"
    End Function
    Public Overrides Function rapor_malibellekraporutarih(ByVal baslangic As String, ByVal bitis As String) As String
        rapor_malibellekraporutarih = "YOK"
    End Function
    Public Overrides Function rapor_malibellekraporuz(ByVal baslangic As String, ByVal bitis As String) As String
        rapor_malibellekraporuz = "YOK"
    End Function
    Public Overrides Function rapor_ekudetay() As String
        rapor_ekudetay = "YOK"
    End Function
    '________________________________________EVRAK ARATOPLAM___________________________________________________
    Public Overrides Function odeme(ByVal odemetipi As String, ByVal taksit As String, ByVal banka_firma_id As String, ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        ' Cleared first, so on a 300TR the wait below only ends on an answer to this payment.
        sonuc = Nothing
        Dim ret As Integer = 0
        If Not cihazbagli Then
            odeme = "Cihaz Bağlantısı Sağlanmalı"
            Exit Function
        End If
        If sepet Is Nothing Then
            odeme = "Belge Başlatılmamış"
            Exit Function
        End If
        ' okcmesaj returns "YOK" here, so the three message arguments have no effect on the
        ' device.
        If Not mesaj1 = "" Then
            okcmesaj(mesaj1)
        End If
        If Not mesaj2 = "" Then
            okcmesaj(mesaj2)
        End If
        If Not mesaj3 = "" Then
            okcmesaj(mesaj3)
        End If
        okcmesaj_persampos()
        Dim pamesaj As String = ""
        ' Maps the numeric type to a printed description. A type not listed leaves the description
        ' empty but is still sent.
        If CDbl(odemetipi) = 1 Then
            pamesaj = "NAKİT"
        ElseIf CDbl(odemetipi) = 3 Then
            pamesaj = "KREDİ"
        ElseIf CDbl(odemetipi) = 18 Then
            pamesaj = "BANKA TRANSFERİ"
        ElseIf CDbl(odemetipi) = 17 Then
            pamesaj = "CARİ HESAP"
        ElseIf CDbl(odemetipi) = 20 Then
            pamesaj = "HEDİYE ÇEKİ"
        ElseIf CDbl(odemetipi) = 9 Then
            pamesaj = "İKRAM"
        ElseIf CDbl(odemetipi) = 10 Then
            pamesaj = "KAPORA"
        ElseIf CDbl(odemetipi) = 13 Then
            pamesaj = "MOBİL"
        ElseIf CDbl(odemetipi) = 8 Then
            pamesaj = "ÖDEMESİZ"
        ElseIf CDbl(odemetipi) = 11 Then
            pamesaj = "PUAN"
        ElseIf CDbl(odemetipi) = 7 Then
            pamesaj = "YEMEK ÇEKİ"
        End If
        Dim pay As PaymentItem
        pay = New PaymentItem
        ' The amount is in hundredths, as everywhere else in this class: "20" becomes 2000.
        pay.amount = CDbl(tutar) * 100
        pay.type = odemetipi
        pay.description = pamesaj

        ' A 300TR takes each payment straight away and answers through _serialInCallback. If no
        ' answer comes within the wait, the function returns Nothing.
        If okcmodel = "300TR" Then

            ret = communication.sendPayment(_JsonFromPayment(pay))
            If ret = 1 Then
                ' Waits as evrak_sepetyazdir does, for this payment's answer.
                Dim sira As Integer = 0

                Do
                    If sonuc Is Nothing Then
                        Thread.Sleep(1)
                    Else
                        Exit Do
                    End If
                    sira = sira + 1
                    If sira > 180000 Then
                        Exit Do
                    End If
                Loop
                odeme = sonuc
            Else
                odeme = "Ödeme Gönderilemedi"
            End If
        Else
            ' On other models, payments build up in the basket and travel with it. They must
            ' therefore be added before evrak_sepetyazdir, which sends the basket and, on an
            ' X30TR, drops it.
            sepet.paymentItems.Add(pay)
            odeme = "0"
        End If

    End Function
    Public Overrides Function odeme_nakit(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        ' Each wrapper below calls odeme with a fixed type code: 1, 3, 11, 7, 13, 17, 9, 8, 10,
        ' 18, 17 and 20 in order. Only odeme_kredi and odeme_yemekceki pass on their bank or
        ' company id.
        odeme_nakit = odeme(1, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_kredi(ByVal tutar As String, ByVal taksit As String, ByVal bankaid As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_kredi = odeme(3, taksit, bankaid, tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_puan(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_puan = odeme(11, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_yemekceki(ByVal tutar As String, ByVal firmaid As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_yemekceki = odeme(7, "0", firmaid, tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_mobil(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_mobil = odeme(13, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_giderpusulasi(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_giderpusulasi = odeme(17, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_ikram(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_ikram = odeme(9, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_odemesiz(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_odemesiz = odeme(8, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_kapora(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_kapora = odeme(10, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_bankatransferi(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_bankatransferi = odeme(18, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_carihesap(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_carihesap = odeme(17, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_hediyeceki(ByVal tutar As String, ByVal doviz As String, ByVal mesaj1 As String, ByVal mesaj2 As String, ByVal mesaj3 As String) As String
        odeme_hediyeceki = odeme(20, "0", "0", tutar, doviz, mesaj1, mesaj2, mesaj3)
    End Function
    Public Overrides Function odeme_iptal(ByVal id As String) As String
        If Not cihazbagli Then
            odeme_iptal = "Cihaz Bağlantısı Sağlanmalı"
        ElseIf okcmodel = "X30TR" Then
            odeme_iptal = "YOK"

        ElseIf okcmodel = "300TR" Then
            ' On a 300TR, a cancel needs a basket to mark void before it reuses evrak_belgeiptal.
            If sepet Is Nothing Then
                Return "Belge Başlatılmamış"
            End If
            sepet.isVoid = True
            ' Payments on a 300TR are already on the device, so the cancel goes out as
            ' evrak_belgeiptal's void payment.
            odeme_iptal = evrak_belgeiptal()
        End If
    End Function
    '==========================================PROGRAM============================================
    Public Overrides Function programlama_fislimityaz(ByVal tutar As String) As String
        programlama_fislimityaz = "YOK"

    End Function

    Public Overrides Function programlama_fislimit() As String

        ' Always reports the same fixed limit; it is not read from the device.
        programlama_fislimit = "100000"
    End Function
    Public Overrides Function programlama_fisbaslik() As String
        programlama_fisbaslik = "YOK"

    End Function
    Public Overrides Function programlama_fisbaslikyaz(ByVal isim1 As String, ByVal isim2 As String, ByVal adres1 As String, ByVal adres2 As String, ByVal adres3 As String, ByVal vdaire As String, ByVal vno As String, ByVal mersis As String, ByVal sicil As String, ByVal web As String) As String
        programlama_fisbaslikyaz = "YOK"

    End Function
    Public Overrides Function programlama_bankalistesi() As String
        programlama_bankalistesi = "YOK"
    End Function
    Public Overrides Function programlama_yemekcekilistesi() As String
        programlama_yemekcekilistesi = "YOK"
    End Function
    Public Overrides Function programlama_kdvlistesi() As String
        programlama_kdvlistesi = "YOK"
    End Function
    Public Overrides Function programlama_departmanlistesi() As String
        ' Rebuilds deps from the device the same way yazarkasabilgial does, but puts a fixed
        ' heading in place of the model and covers the whole fetch with the Try.
        Dim liste As String = "Departmanlar---"
        Dim i1 As Integer = 0

        Try
            Dim info As FiscalInfo = _FiscalInfoFromJson(communication.getFiscalInfo)
            Dim departman As List(Of Section) = info.sections

            ' Sized to the section count plus one, so one entry more than yazarkasabilgial makes;
            ' the last entry keeps its default values.
            ReDim deps(departman.Count)

            For i1 = 0 To departman.Count - 1
                ' Logs the list built so far on each pass, before the current section is added.
                logla(liste)
                deps(i1).kdvid = departman.Item(i1).sectionNo
                ' A zero tax percent is stored as 0 directly; any other value is divided by 100.
                deps(i1).kdvorani = IIf(departman.Item(i1).taxPercent = 0, 0, departman.Item(i1).taxPercent / 100)

                deps(i1).isim = departman.Item(i1).name.ToString
                deps(i1).limit = departman.Item(i1).limit
                deps(i1).yemek = IIf(departman.Item(i1).type = 0, False, True)
                liste = liste & deps(i1).kdvid & "|" & deps(i1).kdvorani & "|" & deps(i1).isim & "|" & deps(i1).limit & "|" & deps(i1).yemek & "~"
            Next
        Catch ex As Exception
            ' A failure anywhere, including the fetch, returns whatever part of the list was
            ' built.
            programlama_departmanlistesi = liste
            Exit Function
        End Try

        programlama_departmanlistesi = liste
    End Function
    Public Overrides Function programlama_departmanyaz(ByVal departmanlar As String) As String
        programlama_departmanyaz = "YOK"
    End Function
    Public Overrides Function programlama_doviz(ByVal profil As String) As String
        programlama_doviz = "YOK"
    End Function
    Public Overrides Function programlama_dovizyaz(ByVal profil As String, ByVal usd As String, ByVal eur As String, ByVal gbp As String) As String
        programlama_dovizyaz = "YOK"
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object: "0" on success, a message string, or
    ''' the integer the library returned. Callers compare the result with "0".
    ''' </summary>
    Private Function sepetgonder(ByVal sepet As Basket)
        If Not cihazbagli Then
            sepetgonder = "POS cihazı bağlayıp tekrar deneyiniz."
            Exit Function
        End If
        If sepet Is Nothing Then
            sepetgonder = "Sepet Boş"
            Exit Function
        End If

        ' Types 9000 and 9002 are amount-only receipts with no lines, so the price and item checks
        ' apply only to the other types.
        If sepet.documentType = 9000 Or sepet.documentType = 9002 Then
        Else
            If Not sepet.calculatePrice > 0 Then
                Return "Sepet tutarı sıfır veya sıfırdan küçük olamaz!"
            End If
            If sepet.items.Count = 0 Then
                Return "Sepet boş gönderilemez!"
            End If
        End If

        'Sepeti alıp Json formatında POSCommunication kütüphanesine yolluyoruz
        'eğer cihaz bağlı ise sepeti yollamayı deniyor ve 1 (Başarılı), sepet cihaz bağlı değilse sıraya eklenir ve 0
        'döndürür sonra otomatik olarak serialInCallback ile bize gönderir. Gönderirken hata olursa itemId değeri gelir.
        Dim ret As Integer = communication.sendBasket(_JsonFromBasket(sepet))
        If ret = 1 Then
            'sepet başarılı bir şekilde gönderildi ise direk kullanıcıya sepet başarıyla gönderildi mesajı verilebilir
            Return "0" 'sepet başarılı'
        ElseIf ret = 0 Then
            'cihaz bağlı değil ise sepet sıraya eklenir bağlantı sağlandığı anda gönderilir
            'kullanıcı bu durumda sepeti göndermeyi bir süre bekletebilir
            Return "POS cihazı bağlantısı bulunamadı, gönderdiğiniz sepet sıraya eklendi bağlantı sağlandığında gönderilecek."
        Else
            'sepet gönderilemez fakat pos tarafından reddedilir ise bize dönen değer bir int tipinde itemId değeridir
            Return ret
        End If
    End Function
    ''' <summary>
    ''' Runs when the device answers. It sets sonuc, which releases the wait in evrak_sepetyazdir or
    ''' odeme, and it may drop the basket. The answer is also shown on the test form's label.
    ''' </summary>
    Public Sub _serialInCallback(type As Integer, <MarshalAs(UnmanagedType.BStr)> value As String)

        ' Cleared on each call, so after a type-9 answer getzno and getfisno have no receipt to
        ' read.
        belgebilgisi = Nothing
        ' The marshalled text is copied before use.
        Dim content As String = String.Copy(value)
        ' A type-9 answer carries no receipt; it sets a fixed failure message.
        If type = 9 Then
            sonuc = "Sepet POS tarafından işlenemedi lütfen POS uygulamasının açık olduğuna emin olup tekrar deneyiniz!"
        ElseIf type = 3 Then
            Try
                ' A type-3 answer is a receipt. A status of 0 counts as success; any other status
                ' returns the receipt's message.
                belgebilgisi = _ReceiptInfoFromJson(content)
                If belgebilgisi.status = 0 Then

                    ' With no basket held, a successful receipt leaves sonuc unchanged, so a
                    ' waiting caller waits until its timeout.
                    If Not sepet Is Nothing Then
                        ' The check uses non-short-circuit And, so both sides are always
                        ' evaluated; the first payment is compared only when both lists are
                        ' present.
                        If sepet.paymentItems.Count > 0 And Not belgebilgisi.paymentItems Is Nothing Then
                            ' If the device settled with a different first payment type than the
                            ' basket asked for, that type is appended. For example, basket type 1
                            ' against receipt type 3 gives "0~3", and the basket is dropped.
                            If Not sepet.paymentItems.Item(0).type = belgebilgisi.paymentItems(0).type Then
                                sonuc = "0~" & belgebilgisi.paymentItems(0).type

                                sepet = Nothing
                            Else
                                sonuc = "0"
                            End If
                        Else
                            ' Without payments to compare, success is "0" and the basket is
                            ' dropped, so the next document needs a new tip_ call.
                            sonuc = "0"
                            sepet = Nothing
                        End If
                    End If
                Else
                    sonuc = belgebilgisi.message

                End If

            Catch
                ' Any failure while parsing or reading the receipt results in "ERROR".
                sonuc = "ERROR"
            End Try
        Else
            ' Any other type is parsed outside a Try, and only a status of -1 returns the
            ' receipt's message; every other status gives "0".
            belgebilgisi = _ReceiptInfoFromJson(content)
            If belgebilgisi.status = -1 Then
                sonuc = belgebilgisi.message

            Else
                sonuc = "0"

            End If
        End If
        ' The callback can arrive on a thread other than the label's, so the update is marshalled
        ' through Invoke when it is needed.
        If Frm_Gmp3Test.lbl_sonuc.InvokeRequired Then
            Frm_Gmp3Test.lbl_sonuc.Invoke(
            New MethodInvoker(Sub()
                                  Frm_Gmp3Test.lbl_sonuc.Text = "Sonuç : " & sonuc
                              End Sub))
        Else
            Frm_Gmp3Test.lbl_sonuc.Text = "Sonuç : " & sonuc
        End If
    End Sub


    Public Function _deviceStateCallback(isConnected As Boolean, <MarshalAs(UnmanagedType.BStr)> id As String)
        ' The state is updated on a queued task. The value returned at the end is the shared flag
        ' as it was when the task was queued, which may not yet reflect isConnected.
        Task.Run(Sub()

                     ' Stores the connected state as text in cihazbaglistr and keeps the device id
                     ' in okcseri.
                     cihazbaglistr = isConnected.ToString
                     okcseri = String.Copy(id)
                     If isConnected = True Then
                         OKC_Token.cihazbagli = True
                     Else
                         OKC_Token.cihazbagli = False
                     End If
                     ' The serial callback is registered again on every state change, connected or
                     ' not.
                     communication.setSerialInCallback(New SerialInCallback(AddressOf Me._serialInCallback))

                 End Sub)
        Return OKC_Token.cihazbagli
    End Function

    ''' <summary>
    ''' Each of the three serializers writes the JSON it produces to logla before returning it.
    ''' </summary>
    Private Function _JsonFromBasket(basket As Basket) As String
        Dim posJson As String
        posJson = JsonConvert.SerializeObject(basket)
        logla(posJson)
        Return posJson
    End Function

    Private Function _JsonFromPayment(payment As PaymentItem) As String
        Dim posJson As String
        posJson = JsonConvert.SerializeObject(payment)
        logla(posJson)
        Return posJson
    End Function

    Private Function _JsonFromReceiptPayments(odemeler As List(Of PaymentItemReceipt)) As String
        Dim posJson As String
        posJson = JsonConvert.SerializeObject(odemeler)
        logla(posJson)
        Return posJson
    End Function

    Private Function _ReceiptInfoFromJson(json As String) As ReceiptInfo
        ' Besides returning the receipt, this also overwrites the belgebilgisi field, so every
        ' parse changes what getzno and getfisno read.
        belgebilgisi = JsonConvert.DeserializeObject(Of ReceiptInfo)(json)
        logla(json)
        Return belgebilgisi
    End Function

    ''' <summary>
    ''' Parses the fiscal info and logs the raw JSON, without touching any field.
    ''' </summary>
    Private Function _FiscalInfoFromJson(json As String) As FiscalInfo
        Dim info As FiscalInfo = JsonConvert.DeserializeObject(Of FiscalInfo)(json)
        logla(json)
        Return info
    End Function

    ''' <summary>
    ''' Takes the string's bytes in the system default encoding and decodes them again as UTF-8.
    ''' </summary>
    Private Function utf8str(ByVal str) As String
        str = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(str))
        Return str
    End Function
End Class
