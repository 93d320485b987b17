' Downloads the Central Bank of Russia's daily exchange-rate XML and reads the rouble price of one
' unit each of USD, EUR and UAH. It then rebases these rates on the configured currency, stores
' them in MyParams and writes the web config. Any failure is caught by the outer Catch, so the
' stored rates keep their previous values.
Namespace ZentaLia
Class MoneyRates
    Friend Sub CheckMoneyRates()
        Try
            ' The rates are refreshed only when card or Payeer payments are enabled.
            If Not Core_Base.MyParams.EnablePayCreditCards And Not Core_Base.MyParams.EnablePayWithPayeer Then Exit Sub      'Если не требуется - выходим
            Dim wc As New Core_Base.MyWebClient
            'Загружаем курсы валют с Центробанка
            Dim xmlstring As String = ""
            Try

                ' This sets the allowed TLS versions for the whole process before the HTTPS
                ' request. If setting them fails, the error is ignored and the download is still
                ' attempted.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls
            Catch ex As Exception

            End Try
            xmlstring = ""
            ' The feed is decoded as code page 1251 (Cyrillic).
            wc.Encoding = System.Text.Encoding.GetEncoding(1251)
            Try
                xmlstring = wc.DownloadMyString("https://www.cbr.ru/scripts/XML_daily.asp", 10000)
            Finally
                ' The client is disposed in Finally so it is released even when the download
                ' throws. That exception then reaches the outer Catch.
                wc.Dispose()
            End Try
            wc = Nothing
            Dim doc As New Xml.XmlDocument 'содержимое файла-ответа в переменную xml
            ' Empty or malformed XML throws here, which leaves every stored rate unchanged.
            doc.LoadXml(xmlstring)
            Dim RUR_, EUR_, UAH_, USD_ As Single
            ' Each rate defaults to 1, so a currency missing from the feed never causes a division
            ' by zero. RUR_ always stays 1 because roubles are the base.
            USD_ = 1
            EUR_ = 1
            UAH_ = 1
            RUR_ = 1
            For Each xmlR As Xml.XmlElement In doc.SelectNodes("/ValCurs/Valute")
                Dim CharCode As String = ""
                Dim Value As Single = 0, Nominal As Single = 1
                For Each xmlR2 As Xml.XmlElement In xmlR.ChildNodes
                    If xmlR2.Name = "CharCode" Then
                        CharCode = xmlR2.FirstChild.Value
                    ElseIf xmlR2.Name = "Value" Then
                        ' The separator is swapped so that CSng can parse the value under the
                        ' current culture.
                        Value = CSng(xmlR2.FirstChild.Value.ToString.Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                    ElseIf xmlR2.Name = "Nominal" Then
                        Nominal = CSng(xmlR2.FirstChild.Value.ToString.Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                    End If
                Next
                Select Case CharCode
                    Case "USD"
                        ' The feed prices Nominal units together. For example, Nominal 10 and
                        ' Value 25 give 2.5 roubles per unit.
                        USD_ = Value / Nominal
                    Case "EUR"
                        EUR_ = Value / Nominal
                    Case "UAH"
                        UAH_ = Value / Nominal
                End Select
            Next
            Dim A As Single = 1, B As Single = 1, C As Single = 1, D As Single = 1  'EUR / UAH / USD / RUR
            ' Each result is the price of one unit in the configured currency. For example, with
            ' UAH configured, USD_=90 and UAH_=2.5 give C=36 and D=0.4.
            Select Case Core_Base.MyParams.CurrencyName.ToUpper.Trim
                Case "РУБ.", "РУБ", "RUB", "RUR", "₽"
                    D = 1
                    C = USD_
                    B = UAH_
                    A = EUR_
                Case "ГРН.", "ГРН", "UAH"
                    D = (RUR_ / UAH_)
                    C = USD_ / UAH_
                    B = 1
                    A = EUR_ / UAH_
                Case "$", "USD", "D."
                    D = (RUR_ / USD_)
                    C = 1
                    B = UAH_ / USD_
                    A = EUR_ / USD_
                Case "€", "EUR"
                    D = (RUR_ / EUR_)
                    C = USD_ / EUR_
                    B = UAH_ / EUR_
                    A = 1
                ' An unrecognised currency name is treated as roubles.
                Case Else
                    D = 1
                    C = USD_
                    B = UAH_
                    A = EUR_
            End Select
            Dim Tmp1 As String = ""    'Источник
            Core_Base.MyParams.Money_EUR = A
            Core_Base.MyParams.Money_RUR = D
            Core_Base.MyParams.Money_UAH = B
            Core_Base.MyParams.Money_USD = C
            Core_Base.WriteWEBConfig(True)
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
