' Downloads an XML table of exchange rates, picks the block for the configured base currency, and
' converts each listed rate into units per one base unit. The results go into the shared
' parameters, and the web config is written. Any failure along the way is swallowed, and the
' stored rates are then left as they were.
Imports System.Net

Namespace ZentaLia
Class MoneyRates
  Friend Sub CheckMoneyRates()
    Try
      Dim _MyWebClient As New Core_Base.MyWebClient()
      Try
        ' Sets the protocols for the whole process before the download; if this throws, the
        ' download still goes ahead with the current settings.
        ServicePointManager.SecurityProtocol =
          SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
      Catch ex As Exception
      End Try

      Dim Ans As String = ""
      Try
        Ans = _MyWebClient.DownloadMyString("https://www.liqpay.ua/exchanges/exchanges.cgi", 10000)
      Finally
        ' Disposing in Finally frees the client even when the download fails; that exception then
        ' reaches the outer Catch, so nothing is stored.
        _MyWebClient.Dispose()
      End Try
      _MyWebClient = Nothing

      Dim XMLMessage As New Xml.XmlDocument
      XMLMessage.LoadXml(Ans)

      Dim RateEUR As Single = 1
      Dim RateUAH As Single = 1
      Dim RateUSD As Single = 1
      Dim RateRUR As Single = 1
      Dim RateBase As Single = 1

      Dim znaCurrencyName = Core_Base.MyParams.CurrencyName.ToUpper().Trim()
      Dim _XMLNodes As Xml.XmlNodeList
      ' Unknown or empty currency names fall through to the RUR block. If the chosen block is
      ' missing, Item(0) is Nothing, the loop throws, and no rate is saved.
      If znaCurrencyName = "РУБ." Or znaCurrencyName = "РУБ" Or znaCurrencyName = "RUB" Or znaCurrencyName = "RUR" _
        Or znaCurrencyName = ChrW(8381) Then
        _XMLNodes = XMLMessage.SelectNodes("/rates/RUR")
      ElseIf znaCurrencyName = "ГРН." Or znaCurrencyName = "ГРН" Or znaCurrencyName = "UAH" Then
        _XMLNodes = XMLMessage.SelectNodes("/rates/UAH")
      ElseIf znaCurrencyName = "$" Or znaCurrencyName = "USD" Then
        _XMLNodes = XMLMessage.SelectNodes("/rates/USD")
      ElseIf znaCurrencyName = "€" Or znaCurrencyName = "EUR" Then
        _XMLNodes = XMLMessage.SelectNodes("/rates/EUR")
      Else
        _XMLNodes = XMLMessage.SelectNodes("/rates/RUR")
      End If

      ' Each child holds the base's value in another currency, stored inverted: a child EUR of
      ' "0.025" gives 1 / 0.025 = 40. Currencies absent from the block stay at 1.
      For Each _XMLInnerNodeGroup In _XMLNodes.Item(0).ChildNodes
        Select Case _XMLInnerNodeGroup.localname
          Case "EUR"
            ' The separator is swapped first because CDbl parses with the current culture.
            RateEUR = RateBase / CDbl(_XMLInnerNodeGroup.innertext.ToString.Replace(Core_Base.BadDecimalSeparator, _
              Core_Base.GoodDecimalSeparator))
          Case "UAH"
            RateUAH = RateBase / CDbl(_XMLInnerNodeGroup.innertext.ToString.Replace(Core_Base.BadDecimalSeparator, _
              Core_Base.GoodDecimalSeparator))
          Case "USD"
            RateUSD = RateBase / CDbl(_XMLInnerNodeGroup.innertext.ToString.Replace(Core_Base.BadDecimalSeparator, _
              Core_Base.GoodDecimalSeparator))
          Case "RUR"
            RateRUR = RateBase / CDbl(_XMLInnerNodeGroup.innertext.ToString.Replace(Core_Base.BadDecimalSeparator, _
              Core_Base.GoodDecimalSeparator))
        End Select
      Next

      ' Saving happens only after every child has parsed, so a bad value leaves all four stored
      ' rates untouched.
      Core_Base.MyParams.Money_EUR = RateEUR
      Core_Base.MyParams.Money_RUR = RateRUR
      Core_Base.MyParams.Money_UAH = RateUAH
      Core_Base.MyParams.Money_USD = RateUSD

      Core_Base.WriteWEBConfig()
    Catch ex As Exception
    End Try
  End Sub
End Class
End Namespace
