' Stand-in for Token's IntegrationHub library and the Token device behind it. It plays one device
' whose settings (link, model index, serial number, Z number, last receipt number, sections) come
' from a JSON file: the one that the environment variable TOKEN_DEVICE names, else device.json
' beside this assembly. Answers go to the SerialInCallback before a send returns.
Imports System.IO
Imports Newtonsoft.Json
Imports TokenDLL

Namespace IntegrationHub
    Public Class POSCommunication
        Public Delegate Sub SerialInCallback(type As Integer, value As String)
        Public Delegate Sub DeviceStateCallback(isConnected As Boolean, id As String)

        Friend Class ayarlar
            Public linked As Boolean
            Public deviceIndex As Integer
            Public serialNo As String
            Public zNo As Integer
            Public receiptNo As Integer
            Public sections As New List(Of Section)
        End Class

        Private Shared tek As POSCommunication
        Private ayar As ayarlar
        Private bagli As Boolean
        Private durumcb As DeviceStateCallback
        Private serialcb As SerialInCallback
        ' A basket sent while unlinked, sent once the device is linked again.
        Private bekleyen As String
        ' The document open on the device, with the payments it has taken.
        Private acik As Basket

        Public Shared Function getInstance(name As String) As POSCommunication
            If tek Is Nothing Then tek = New POSCommunication
            tek.oku()
            getInstance = tek
        End Function

        ' Reads the settings, as for a device plugged in anew: no document is open.
        Private Sub oku()
            Dim dosya As String = Environment.GetEnvironmentVariable("TOKEN_DEVICE")
            If String.IsNullOrEmpty(dosya) Then dosya = Path.Combine(Path.GetDirectoryName(GetType(POSCommunication).Assembly.Location), "device.json")
            ayar = JsonConvert.DeserializeObject(Of ayarlar)(File.ReadAllText(dosya))
            bagli = ayar.linked
            acik = Nothing
        End Sub

        Public Sub setDeviceStateCallback(cb As DeviceStateCallback)
            durumcb = cb
            If bagli Then durumcb(True, ayar.serialNo)
        End Sub

        Public Sub setSerialInCallback(cb As SerialInCallback)
            serialcb = cb
        End Sub

        Public Sub reConnect()
            oku()
            durumcb(bagli, ayar.serialNo)
            If bagli And bekleyen IsNot Nothing Then
                Dim json As String = bekleyen
                bekleyen = Nothing
                sendBasket(json)
            End If
        End Sub

        Public Sub deleteCommunication()
            bagli = False
            durumcb(False, ayar.serialNo)
        End Sub

        Public Function getActiveDeviceIndex() As Integer
            getActiveDeviceIndex = ayar.deviceIndex
        End Function

        Public Function getFiscalInfo() As String
            getFiscalInfo = JsonConvert.SerializeObject(New FiscalInfo With {.sections = ayar.sections})
        End Function

        ''' <summary>
        ''' 1 once the device has answered, 0 while unlinked: the basket is then kept.
        ''' </summary>
        Public Function sendBasket(json As String) As Integer
            If Not bagli Then
                bekleyen = json
                Return 0
            End If
            Dim sepet As Basket = JsonConvert.DeserializeObject(Of Basket)(json)
            Dim eksik As Item = sepet.items.Find(Function(i) Not ayar.sections.Exists(Function(s) s.sectionNo = i.sectionNo))
            If eksik IsNot Nothing Then
                serialcb(9, "Bölüm bulunamadı: " & eksik.sectionNo)
            ElseIf sepet.isVoid Then
                acik = Nothing
                cevap(3, New ReceiptInfo)
            Else
                acik = sepet
                kapat(1)
            End If
            sendBasket = 1
        End Function

        Public Function sendPayment(json As String) As Integer
            If Not bagli Then Return 0
            Dim odeme As PaymentItem = JsonConvert.DeserializeObject(Of PaymentItem)(json)
            If acik Is Nothing Then
                cevap(2, New ReceiptInfo With {.status = -1, .message = "Açık belge bulunamadı"})
            ElseIf odeme.isVoid Then
                acik = Nothing
                cevap(3, New ReceiptInfo)
            Else
                acik.paymentItems.Add(odeme)
                kapat(2)
            End If
            sendPayment = 1
        End Function

        ' Closes the open document once its payments cover the lines and the tax-free amount,
        ' else answers with tip and keeps it open.
        Private Sub kapat(tip As Integer)
            If acik.paymentItems.Sum(Function(o) o.amount) < acik.calculatePrice + acik.taxFreeAmount Then
                cevap(tip, New ReceiptInfo)
                Exit Sub
            End If
            ayar.receiptNo += 1
            Dim odemeler As List(Of PaymentItemReceipt) = acik.paymentItems.ConvertAll(Function(o) New PaymentItemReceipt With {.type = o.type, .amount = o.amount})
            acik = Nothing
            cevap(3, New ReceiptInfo With {.zNo = ayar.zNo, .receiptNo = ayar.receiptNo, .paymentItems = odemeler})
        End Sub

        Private Sub cevap(tip As Integer, bilgi As ReceiptInfo)
            serialcb(tip, JsonConvert.SerializeObject(bilgi))
        End Sub
    End Class
End Namespace
