''' <summary>
''' What the drivers share: the sections of the cash register, its link state as text and the log.
''' </summary>
Public Module Genel
    Public Structure departmanbilgi
        Public kdvid As Integer
        Public kdvorani As Double
        Public isim As String
        ' In hundredths, 0 for no limit.
        Public limit As Long
        Public yemek As Boolean
    End Structure
    ''' <summary>
    ''' One entry per section of the device, filled by yazarkasabilgial and programlama_departmanlistesi.
    ''' </summary>
    Public deps() As departmanbilgi
    Public cihazbaglistr As String

    ''' <summary>
    ''' Appends the text with date and time as one line to okc.log in the program's folder.
    ''' </summary>
    Public Sub logla(ByVal metin As String)
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "okc.log"), Now.ToString("dd.MM.yyyy HH:mm:ss") & " " & metin & vbCrLf)
    End Sub
End Module
