' Stand-in for Token's IntegrationHub library: the data that goes to and from the device as JSON.
' Amounts are in hundredths, quantities in thousandths.
Namespace TokenDLL
    Public Class Basket
        Public basketID As String
        Public createInvoice As Boolean
        Public documentType As Integer
        Public isVoid As Boolean
        Public isWayBill As Boolean
        Public note As String
        Public taxFreeAmount As Long
        Public customerInfo As CustomerInfo
        Public infoReceiptInfo As InfoReceiptInfo
        Public items As New List(Of Item)
        Public paymentItems As New List(Of PaymentItem)

        ''' <summary>
        ''' The lines' total in hundredths: a 12.50 line of quantity 1 adds 1250.
        ''' </summary>
        Public Function calculatePrice() As Long
            calculatePrice = items.Sum(Function(i) CLng(i.price * CDbl(i.quantity) / 1000))
        End Function
    End Class

    Public Class Item
        Public barcode As String
        Public name As String
        Public pluNo As Integer
        Public price As Long
        Public sectionNo As Integer
        Public taxPercent As Integer
        Public vatID As Integer
        Public unit As String
        Public quantity As Long
    End Class

    Public Class PaymentItem
        Public amount As Long
        Public type As Integer
        Public description As String
        Public isVoid As Boolean
    End Class

    Public Class CustomerInfo
        Public taxID As String
        Public name As String
    End Class

    Public Class InfoReceiptInfo
        Public documentDate As String
        Public serialNo As String
        Public documentNo As String
    End Class

    Public Class ReceiptInfo
        Public status As Integer
        Public message As String
        Public zNo As Integer
        Public receiptNo As Integer
        Public paymentItems As List(Of PaymentItemReceipt)
    End Class

    Public Class PaymentItemReceipt
        Public type As Integer
        Public amount As Long
    End Class

    Public Class FiscalInfo
        Public sections As List(Of Section)
    End Class

    Public Class Section
        Public sectionNo As Integer
        Public name As String
        Public taxPercent As Integer
        Public limit As Long
        Public type As Integer
    End Class
End Namespace
