' Stand-in for the market-data SOAP service that the control's wsRef.Service client calls. It
' listens on the loopback prefix given as its first argument (e.g. http://127.0.0.1:8731/), answers
' ReturnValue(keyauth, code, param) in SOAP 1.1 or 1.2, as asked, and prints one line per request
' (SOAP version, keyauth, code, param).
' Code "032" is computed on each request from the CSV files in data/ (or the folder given as the
' second argument).
Module Program
    Private Const SoapNs As String = "http://tempuri.org/"
    Private ReadOnly oEncrypt As New TorneRel.Libraries.EncryptCharacter.EncryptCharacter
    Private dicWarrants As Dictionary(Of String, String())
    Private dicUnderlyings As Dictionary(Of String, String())

    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: WarrantService.exe http://127.0.0.1:PORT/ [data folder]")
            Return 2
        End If
        Dim strData As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        dicWarrants = ReadCsv(Path.Combine(strData, "warrants.csv"))
        dicUnderlyings = ReadCsv(Path.Combine(strData, "underlyings.csv"))

        Dim oListener As New HttpListener
        oListener.Prefixes.Add(args(0))
        oListener.Start()
        Console.WriteLine("Listening on " & args(0))
        Do
            Dim oContext As HttpListenerContext = oListener.GetContext()
            Try
                Answer(oContext)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            Finally
                oContext.Response.Close()
            End Try
        Loop
    End Function

    ' One line a record, keyed by its first field; lines starting with '#' are comments.
    Private Function ReadCsv(ByVal strFile As String) As Dictionary(Of String, String())
        Dim dic As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        For Each strLine As String In File.ReadAllLines(strFile)
            If strLine.Trim() = "" OrElse strLine.StartsWith("#") Then Continue For
            Dim arr() As String = strLine.Split(","c)
            dic(arr(0).Trim()) = arr
        Next
        Return dic
    End Function

    Private Sub Answer(ByVal oContext As HttpListenerContext)
        Dim bSoap12 As Boolean = If(oContext.Request.ContentType, "").StartsWith("application/soap+xml")
        Dim strEnvNs As String = If(bSoap12, "http://www.w3.org/2003/05/soap-envelope", "http://schemas.xmlsoap.org/soap/envelope/")
        Dim oDoc As New XmlDocument
        Using oReader As New StreamReader(oContext.Request.InputStream, Encoding.UTF8)
            oDoc.LoadXml(oReader.ReadToEnd())
        End Using
        Dim oNs As New XmlNamespaceManager(oDoc.NameTable)
        oNs.AddNamespace("t", SoapNs)
        Dim strKey As String = ReadParam(oDoc, oNs, "keyauth")
        Dim strCode As String = ReadParam(oDoc, oNs, "code")
        Dim strParam As String = ReadParam(oDoc, oNs, "param")
        Console.WriteLine("soap=" & If(bSoap12, "1.2", "1.1") & vbTab & "keyauth=" & strKey & vbTab & "code=" & strCode & vbTab & "param=" & strParam)

        Dim strBody As String
        If strCode = "032" Then
            strBody = "<ReturnValueResponse xmlns=""" & SoapNs & """><ReturnValueResult>" & _
                      Security.SecurityElement.Escape(Reply032(strParam)) & "</ReturnValueResult></ReturnValueResponse>"
        ElseIf bSoap12 Then
            oContext.Response.StatusCode = 500
            strBody = "<soap:Fault><soap:Code><soap:Value>soap:Sender</soap:Value></soap:Code><soap:Reason><soap:Text xml:lang=""en"">Unknown code " & _
                      Security.SecurityElement.Escape(strCode) & "</soap:Text></soap:Reason></soap:Fault>"
        Else
            oContext.Response.StatusCode = 500
            strBody = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>Unknown code " & _
                      Security.SecurityElement.Escape(strCode) & "</faultstring></soap:Fault>"
        End If
        Dim arrBytes() As Byte = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & strEnvNs & """><soap:Body>" & strBody & "</soap:Body></soap:Envelope>")
        oContext.Response.ContentType = If(bSoap12, "application/soap+xml; charset=utf-8", "text/xml; charset=utf-8")
        oContext.Response.ContentLength64 = arrBytes.Length
        oContext.Response.OutputStream.Write(arrBytes, 0, arrBytes.Length)
    End Sub

    Private Function ReadParam(ByVal oDoc As XmlDocument, ByVal oNs As XmlNamespaceManager, ByVal strName As String) As String
        Dim oNode As XmlNode = oDoc.SelectSingleNode("//t:ReturnValue/t:" & strName, oNs)
        Return If(oNode Is Nothing, "", oNode.InnerText)
    End Function

    ' param: '|'-separated groups "Share;Trading;Dividend". One reply group per request group, in
    ' order; an empty or unknown Share gives an empty group.
    Private Function Reply032(ByVal strParam As String) As String
        Dim lstGroups As New List(Of String)
        For Each strGroup As String In strParam.Split("|"c)
            Dim arr() As String = (strGroup & ";;").Split(";"c)
            lstGroups.Add(WarrantFields(arr(0).Trim(), arr(1).Trim(), arr(2).Trim()))
        Next
        Return String.Join("|", lstGroups)
    End Function

    ' The 22 fields in the order that the control's reply handlers read them.
    Private Function WarrantFields(ByVal strShare As String, ByVal strTrading As String, ByVal strDividend As String) As String
        Dim W() As String = Nothing
        Dim U() As String = Nothing
        If strShare = "" OrElse Not dicWarrants.TryGetValue(strShare, W) OrElse Not dicUnderlyings.TryGetValue(W(1), U) Then Return ""
        Dim nTrading As Integer
        If Not Integer.TryParse(strTrading, nTrading) OrElse nTrading < 2 Then nTrading = 253

        Dim lstCloses As New List(Of Double)
        For i As Integer = 5 To U.Length - 1
            lstCloses.Add(Double.Parse(U(i), CultureInfo.InvariantCulture))
        Next
        Dim dLast As Double = lstCloses(lstCloses.Count - 1)
        Dim dPrev As Double = lstCloses(lstCloses.Count - 2)
        Dim strUnderDividend As String = If(strDividend <> "", strDividend, U(2))

        Return String.Join(";", New String() {
            oEncrypt.Encode(W(0)), W(3), W(4), W(5), W(6), W(7), W(9), W(10),
            Num(dLast), Volatility(lstCloses, nTrading).ToString("0.0000", CultureInfo.InvariantCulture),
            U(1), W(8), strUnderDividend, W(11), W(12), W(13), Num(dPrev),
            oEncrypt.Encode(U(0)), U(3), U(4), Num(dLast - dPrev), W(2)})
    End Function

    ' Sample standard deviation of the daily log returns over the last nTrading days, x sqrt(253), in
    ' percent.
    Private Function Volatility(ByVal lstCloses As List(Of Double), ByVal nTrading As Integer) As Double
        Dim nReturns As Integer = Math.Min(nTrading, lstCloses.Count - 1)
        Dim lstReturns As New List(Of Double)
        For i As Integer = lstCloses.Count - nReturns To lstCloses.Count - 1
            lstReturns.Add(Math.Log(lstCloses(i) / lstCloses(i - 1)))
        Next
        Dim dMean As Double = lstReturns.Average()
        Dim dSum As Double = 0
        For Each dReturn As Double In lstReturns
            dSum += (dReturn - dMean) ^ 2
        Next
        Return Math.Sqrt(dSum / (nReturns - 1)) * Math.Sqrt(253) * 100
    End Function

    Private Function Num(ByVal dValue As Double) As String
        Return Math.Round(dValue, 4).ToString(CultureInfo.InvariantCulture)
    End Function
End Module
