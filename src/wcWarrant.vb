Imports System.Math

Imports TorneRel.Libraries.EncryptCharacter
Imports TorneRel.Libraries.BroadcastMsg

Public Class wcWarrant
    ''' <summary>
    ''' Set only in LoadControl's Finally. Until then every style setter just stores its value and
    ''' LoadSymbolList only queues its batch, because the grid has no rows or columns yet.
    ''' </summary>
    Dim Loaded As Boolean
    ''' <summary>
    ''' Graphics bound to PictureBox1's window, used here to measure sample text in
    ''' SetMinColumnWidth. GetDC disposes it and takes a new one on resize, on each web-service
    ''' reply and during setup.
    ''' </summary>
    Public gDC As System.Drawing.Graphics
    ''' <summary>
    ''' True when no web-service request is outstanding. GetWebService, GetDividend and
    ''' LoadWebService clear it before sending, and both ReturnValueCompleted handlers set it back
    ''' in Finally, so the guarded entry points send one request at a time. DataIn drops ticks
    ''' meanwhile.
    ''' </summary>
    Public FlagGetWs As Boolean = True
    ''' <summary>
    ''' Set by SelectedValueChanged after it has already handled a picked item, so the Enter KeyDown
    ''' that may follow does not fetch the same symbol a second time. KeyDown, KeyPress, MouseUp and
    ''' the WebService reply reset it.
    ''' </summary>
    Dim FlagKeyDown As Boolean
    ''' <summary>
    ''' Supplies the date part of LastUpdate in DataIn and must be text that CDate can parse.
    ''' Otherwise the first matching tick throws into DataIn's catch, and the rest of that message
    ''' is not applied.
    ''' </summary>
    Public CurrentDate As String

    ''' <summary>
    ''' Pixel widths measured from TextColumn1 and TextColumn2 in the current font. The first is the
    ''' fixed width of the label column; the second is the smallest width ResizePictureBox allows
    ''' for a warrant column.
    ''' </summary>
    Dim MinWidthColumn1 As Long
    Dim TextColumn1 As String
    Dim MinWidthColumn2 As Long
    Dim TextColumn2 As String
    Dim strAutoCP() As String
    ''' <summary>
    ''' Holds every page (ListOfWarrants), the page on screen (ActivePage) and the warrant being
    ''' edited or fetched (ActiveWarrant). The single-symbol reply handler writes into
    ''' ActiveWarrant, so ActiveWarrant has to keep pointing at the requested column until that
    ''' reply arrives.
    ''' </summary>
    Public oPages As New PagesCollection
    Dim FlagMouseWheel As Boolean
    ''' <summary>
    ''' Distinct warrant and underlying symbols collected from web-service replies. ClearAllGridList
    ''' and ClearListOfSymbol empty it.
    ''' </summary>
    Public ListOfSymbols As List(Of String) = New List(Of String)
    Dim m_GridColor As System.Drawing.Color = Drawing.Color.DimGray
    Dim m_FontName As String = "TAHOMA"
    Dim m_FontSize As Int32 = 10
    Dim m_BgColor As System.Drawing.Color = Drawing.Color.Black
    Dim m_AutoComplete As Boolean = True
    Dim m_TotalPage As Single
    Dim m_SymbolList() As String = Nothing
    Dim m_Dividend() As String = Nothing
    Dim m_RiskFreeRate() As String = Nothing
    Dim m_Trading() As String = Nothing
    Dim m_CurPage As Single
    Dim m_KeyAuth As String = "YOUR_KEY_AUTH"
    Dim m_URL As String
    Dim m_FloorColor As System.Drawing.Color = Drawing.Color.Fuchsia
    Dim m_CeilingColor As System.Drawing.Color = Drawing.Color.Aqua
    Dim m_UpColor As System.Drawing.Color = Drawing.Color.Green
    Dim m_DownColor As System.Drawing.Color = Drawing.Color.Red
    Dim m_NoChgColor As System.Drawing.Color = Drawing.Color.Yellow
    Dim m_DateTimeColor As System.Drawing.Color = Drawing.Color.White
    Dim m_Flash As Boolean = True
    Dim m_NormalColor As System.Drawing.Color = Drawing.Color.White
    Dim m_PrevColor As System.Drawing.Color = Drawing.Color.Gold
    Dim m_VolumeColor As System.Drawing.Color = Drawing.Color.ForestGreen
    Dim m_FlashColor As System.Drawing.Color = Drawing.Color.LightGray
    Dim m_HeaderBgColor As System.Drawing.Color = Drawing.Color.Blue
    Dim m_SubHeaderBgColor As System.Drawing.Color = System.Drawing.Color.DimGray
    Dim _RiskFreeRate As String
    Dim _Trading As String


    Public Event Activated()
    Public Event Drag(ByVal Symbol As String, ByVal Color As System.Drawing.Color)
    Public Event DoubleClickColumn(ByVal Symbol As String, ByVal Row As Integer, ByVal Col As Integer)
    Public Event ItemChanged(ByVal Page As Integer, ByVal Col As Single, ByVal Name As String, ByVal Value As String)
    Public Event SendErrorMsg(ByVal SubName As String, ByVal ErrorMsg As String)
    Public Event StartGetWS(ByVal Symbol As String, ByVal TypeSymbol As String)
    Public Event LoadComplete(ByVal Symbol As String, ByVal TypeSymbol As String)
    Public Event OpenWith(ByVal Symbol As String)
    Public Event MouseOverColumn(ByVal strColumn As String)
    Public Event MouseLeaveColumn(ByVal bTooltipActive As Boolean)

    Dim m_TextBoxBgColor As System.Drawing.Color
    Dim m_TextBoxForeColor As System.Drawing.Color
    Dim m_ComboBoxBgColor As System.Drawing.Color
    Dim m_ComboBoxForeColor As System.Drawing.Color

    Public Property ComboBoxBgColor() As System.Drawing.Color
        Get
            Return m_ComboBoxBgColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Same pattern as the other style properties: a changed value is stored, but it
            ' reaches the controls straight away only once LoadControl has run. Before that,
            ' LoadControl's own call to SetComboBoxColor applies the stored value.
            If m_ComboBoxBgColor <> Value Then
                m_ComboBoxBgColor = Value
                If Loaded Then
                    SetComboBoxColor()
                End If
            End If
        End Set
    End Property

    Public Property ComboBoxForeColor() As System.Drawing.Color
        Get
            Return m_ComboBoxForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_ComboBoxForeColor <> Value Then
                m_ComboBoxForeColor = Value
                If Loaded Then
                    SetComboBoxColor()
                End If
            End If
        End Set
    End Property

    Public Property TextBoxBgColor() As System.Drawing.Color
        Get
            Return m_TextBoxBgColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_TextBoxBgColor <> Value Then
                m_TextBoxBgColor = Value
                If Loaded Then
                    SetTextBoxColor()
                End If
            End If
        End Set
    End Property

    Public Property TextBoxForeColor() As System.Drawing.Color
        Get
            Return m_TextBoxForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_TextBoxForeColor <> Value Then
                m_TextBoxForeColor = Value
                If Loaded Then
                    SetTextBoxColor()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property PictureBox() As PictureBox
        Get
            Return PictureBox1
        End Get
    End Property

    Dim strSymbolList As String = ""
    ''' <summary>
    ''' Set from outside to hand over a dragged symbol. The next gridlist MouseOver passes it to
    ''' GetWsFromDragSymbol, which either drops it over the label column or loads it into the
    ''' hovered column, and empties it afterwards.
    ''' </summary>
    Public Property SymbolList() As String
        Get
            Return strSymbolList
        End Get
        Set(ByVal Value As String)
            strSymbolList = Value
            If Loaded Then
                strSymbolList = Value
            End If
        End Set
    End Property

    Public Property HeaderBgColor() As System.Drawing.Color
        Get
            Return m_HeaderBgColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_HeaderBgColor <> Value Then
                m_HeaderBgColor = Value
                If Loaded Then
                    SetHeaderBgColor()
                End If
            End If
        End Set
    End Property

    Public Property SubHeaderBgColor() As System.Drawing.Color
        Get
            Return m_SubHeaderBgColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_SubHeaderBgColor <> Value Then
                m_SubHeaderBgColor = Value
                If Loaded Then
                    SetSubHeaderBgColor()
                End If
            End If
        End Set
    End Property

    Public Property booBudistDate() As Boolean
        Get
            Return _booBudistDate
        End Get
        Set(ByVal Value As Boolean)
            _booBudistDate = Value
        End Set
    End Property

    Dim m_FontHeaderColor As System.Drawing.Color = System.Drawing.Color.White
    Public Property FontHeaderColor() As System.Drawing.Color
        Get
            Return m_FontHeaderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_FontHeaderColor <> Value Then
                m_FontHeaderColor = Value
                If Loaded Then
                    SetFontHeaderColor()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Filled with the current date and time when the control is constructed, converted to text in
    ''' the current culture.
    ''' </summary>
    Dim _DateNow As String = Now
    Public Property DateNow() As String
        Get
            Return _DateNow
        End Get
        Set(ByVal Value As String)
            _DateNow = Value
        End Set
    End Property

    Dim m_DisplayVolume As Boolean = True
    Public Property DisplayVolume() As Boolean
        Get
            Return m_DisplayVolume
        End Get
        Set(ByVal Value As Boolean)
            If m_DisplayVolume <> Value Then
                m_DisplayVolume = Value
                If Loaded Then

                    For Each oListOfWarrant As ListOfWarrant In oPages.ListOfWarrants
                        For Each oWarrant As Warrant In oListOfWarrant.Warrants

                            ' Only warrants of the active page are redrawn: the IndexOf comparison
                            ' picks out that page while the outer loop still walks every page.
                            If oPages.ListOfWarrants.IndexOf(oPages.ActivePage) = oPages.ListOfWarrants.IndexOf(oListOfWarrant) Then
                                oWarrant.RefreshVolume(Me)
                            End If

                        Next
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property FlashColor() As System.Drawing.Color
        Get
            Return m_FlashColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_FlashColor <> Value Then
                m_FlashColor = Value
            End If
        End Set
    End Property

    Public Property VolumeColor() As System.Drawing.Color
        Get
            Return m_VolumeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_VolumeColor <> Value Then
                m_VolumeColor = Value
                If Loaded Then
                    ' Warrant i of the active page sits in grid column i + 2, because column 1
                    ' carries the labels; every color setter below uses the same offset.
                    For i As Integer = 0 To oPages.ActivePage.Warrants.Count - 1
                        SetVolumeColor(i + 2)
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property Flash() As Boolean
        Get
            Return m_Flash
        End Get
        Set(ByVal Value As Boolean)
            m_Flash = Value
        End Set
    End Property

    Public Property DateTimeColor() As System.Drawing.Color
        Get
            Return m_DateTimeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_DateTimeColor <> Value Then
                m_DateTimeColor = Value
                If Loaded Then
                    For i As Integer = 0 To oPages.ActivePage.Warrants.Count - 1
                        SetDatetimeColor(i + 2)
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property


    Public Property UpColor() As System.Drawing.Color
        Get
            Return m_UpColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Up, down and no-change colors are all chosen per cell by SetFontColor, so each of
            ' these three setters recolors every column of the active page.
            If m_UpColor <> Value Then
                m_UpColor = Value
                If Loaded Then
                    For i As Integer = 0 To oPages.ActivePage.Warrants.Count - 1
                        SetFontColor(i + 2)
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property
    Public Property DownColor() As System.Drawing.Color
        Get
            Return m_DownColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_DownColor <> Value Then
                m_DownColor = Value
                If Loaded Then
                    For i As Integer = 0 To oPages.ActivePage.Warrants.Count - 1
                        SetFontColor(i + 2)
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property


    Public Property NoChgColor() As System.Drawing.Color
        Get
            Return m_NoChgColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_NoChgColor <> Value Then
                m_NoChgColor = Value
                If Loaded Then
                    For i As Integer = 0 To oPages.ActivePage.Warrants.Count - 1
                        SetFontColor(i + 2)
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property PrevColor() As System.Drawing.Color
        Get
            Return m_PrevColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_PrevColor <> Value Then
                m_PrevColor = Value
                If Loaded Then
                    For i As Integer = 0 To oPages.ActivePage.Warrants.Count - 1
                        SetPrevColor(i + 2)
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property NormalColor() As System.Drawing.Color
        Get
            Return m_NormalColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_NormalColor <> Value Then
                m_NormalColor = Value
                If Loaded Then
                    For i As Integer = 0 To oPages.ActivePage.Warrants.Count - 1
                        SetNormalColor(i + 2)
                    Next
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property FloorColor() As System.Drawing.Color
        Get
            Return m_FloorColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Ceiling and floor colors can apply to either price row, so the full SetColorWarrant
            ' pass runs instead of a single row setter.
            If m_FloorColor <> Value Then
                m_FloorColor = Value
                If Loaded Then
                    SetColorWarrant()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property


    Public Property CeilingColor() As System.Drawing.Color
        Get
            Return m_CeilingColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_CeilingColor <> Value Then
                m_CeilingColor = Value
                If Loaded Then
                    SetColorWarrant()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Both service clients share one endpoint. WebService carries single-symbol requests and
    ''' WebServiceStart carries the page batch, so their replies reach different handlers.
    ''' </summary>
    Public Property URL()
        Get
            Return m_URL
        End Get
        Set(ByVal Value)
            m_URL = Value
            WebService.Url = m_URL
            WebServiceStart.Url = m_URL

        End Set
    End Property
    Public WriteOnly Property SetIProxy() As System.Net.WebProxy
        Set(ByVal Value As System.Net.WebProxy)
            ' The same proxy is applied to both clients, so batch and single-symbol requests take
            ' the same route.
            WebService.Proxy = Value
            WebServiceStart.Proxy = Value
        End Set
    End Property
    ''' <summary>
    ''' Timeout, keep-alive, SOAP version and HTTP version are each copied to both clients, so the
    ''' two clients behave alike.
    ''' </summary>
    Public WriteOnly Property SetMyTimeOut As Integer
        Set(ByVal Value As Integer)
            If Not WebService Is Nothing Then
                WebService.Timeout = Value
            End If
            If Not WebServiceStart Is Nothing Then
                WebServiceStart.Timeout = Value
            End If
        End Set
    End Property
    Public WriteOnly Property SetMyKeepAlive As Boolean
        Set(ByVal Value As Boolean)
            If Not WebService Is Nothing Then
                WebService.MyKeepAlive = Value
            End If
            If Not WebServiceStart Is Nothing Then
                WebServiceStart.MyKeepAlive = Value
            End If

        End Set
    End Property

    Public WriteOnly Property SetMySoapVersion As System.Web.Services.Protocols.SoapProtocolVersion
        Set(ByVal Value As System.Web.Services.Protocols.SoapProtocolVersion)
            If Not WebService Is Nothing Then
                WebService.SoapVersion = Value
            End If
            If Not WebServiceStart Is Nothing Then
                WebServiceStart.SoapVersion = Value
            End If
        End Set
    End Property
    Public WriteOnly Property SetMyHttpVersion As Version
        Set(ByVal Value As Version)
            If Not WebService Is Nothing Then
                WebService.MyHttpVersion = Value
            End If
            If Not WebServiceStart Is Nothing Then
                WebServiceStart.MyHttpVersion = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Loads a saved page. The four lists are ';'-separated and parallel, and entry i goes to
    ''' warrant i of page _IdxPage, which also becomes the active page. Each of the other three
    ''' lists needs at least as many entries as SymbolList, and SymbolList may have no more entries
    ''' than the page has warrants; otherwise the index error lands in the catch partway through.
    ''' </summary>
    Sub LoadSymbolList(ByVal _SymbolList As String, ByVal _Trading As String, ByVal _Dividend As String, ByVal _RiskFreeRate As String, ByVal _IdxPage As Integer)
        Try

            ' Nothing happens while a request is outstanding, or when SymbolList holds nothing but
            ' separators.
            If FlagGetWs = True AndAlso (Not Replace(_SymbolList, ";", "") = "") Then
                Dim strList As String = ""

                Dim SymbolList() As String = Split(_SymbolList, ";")
                Dim Trading() As String = Split(_Trading, ";")
                Dim Dividend() As String = Split(_Dividend, ";")
                Dim RiskFreeRate() As String = Split(_RiskFreeRate, ";")

                oPages.ActivePage = oPages.ListOfWarrants(_IdxPage)
                ' Entries not yet reported (their reply failed) were trimmed below; new ones join
                ' them after a '|'.
                If Not strRemoveSymbol = "" Then strRemoveSymbol = strRemoveSymbol & "|"
                ' Example on page 0 with symbols 'A;;B', where only A is in the autocomplete
                ' source. Slot 0 keeps A, slot 1 stays blank, and slot 2 is cleared and recorded.
                ' WarrantSymbol becomes 'A;t;d|;;|;;' (t and d being A's trading days and
                ' dividend), and strRemoveSymbol becomes '0;2'.
                For i As Integer = 0 To SymbolList.Length - 1
                    ' Only symbols found in the autocomplete source are kept. The risk-free rate
                    ' is stored on the warrant but is not part of the batch string.
                    If CheckInAutoComplete(SymbolList(i)) = True Then
                        oPages.ActivePage.Warrants(i).Share = SymbolList(i)
                        oPages.ActivePage.Warrants(i).Trading = Trading(i)
                        oPages.ActivePage.Warrants(i).DividentYield = Dividend(i)
                        oPages.ActivePage.Warrants(i).RiskFreeRate = RiskFreeRate(i)
                        ' Each slot adds 'symbol;trading;dividend|', so the groups in the reply
                        ' line up with warrant indexes; WebServiceStart_ReturnValueCompleted
                        ' depends on this order.
                        strList = strList & SymbolList(i) & ";" & Trading(i) & ";" & Dividend(i) & "|"
                    ElseIf CheckInAutoComplete(SymbolList(i)) = False And Not SymbolList(i) = "" Then
                        oPages.ActivePage.Warrants(i).Share = ""
                        oPages.ActivePage.Warrants(i).Trading = ""
                        oPages.ActivePage.Warrants(i).DividentYield = ""
                        oPages.ActivePage.Warrants(i).RiskFreeRate = ""
                        strList = strList & ";;|"
                        ' A non-empty symbol not found in the autocomplete source is cleared here.
                        ' It is remembered as 'page;slot' in strRemoveSymbol, so that
                        ' WebServiceStart_ReturnValueCompleted can report it to the host as
                        ' emptied.
                        FlagRemove = True
                        strRemoveSymbol = strRemoveSymbol & oPages.ListOfWarrants.IndexOf(oPages.ActivePage) & ";" & i & "|"
                    Else
                        oPages.ActivePage.Warrants(i).Share = ""
                        oPages.ActivePage.Warrants(i).Trading = ""
                        oPages.ActivePage.Warrants(i).DividentYield = ""
                        oPages.ActivePage.Warrants(i).RiskFreeRate = ""
                        ' An empty slot still adds ';;|', which keeps the later slots at their own
                        ' index.
                        strList = strList & ";;|"
                    End If

                Next
                If Not strList = "" Then

                    ' Drops the trailing '|' left by the last slot.
                    strList = Mid(strList, 1, strList.Length - 1)
                End If

                WarrantSymbol = strList
                If Not strRemoveSymbol = "" Then
                    strRemoveSymbol = Mid(strRemoveSymbol, 1, strRemoveSymbol.Length - 1)
                End If

                ' Before LoadControl the batch only waits in WarrantSymbol; LoadControl sends it
                ' once the grid exists.
                If Loaded = True Then
                    LoadWebService()
                End If
            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the queued page batch. FlagGetWs stays False until
    ''' WebServiceStart_ReturnValueCompleted runs. StartGetWS is raised with empty arguments here,
    ''' while single-symbol requests pass the symbol and 'SET'.
    ''' </summary>
    Private Sub LoadWebService()
        Try
            FlagGetWs = False
            RaiseEvent StartGetWS("", "")

            WebServiceStart.ReturnValueAsync(Keyauth, "032", WarrantSymbol)
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    Public Property FontName() As String
        Get
            Return m_FontName
        End Get
        Set(ByVal Value As String)
            If m_FontName <> Value Then
                m_FontName = Value
                If Loaded = True Then
                    ' The order matters: the controls must have the new font before
                    ' SetMinColumnWidth measures with it, and ResizePictureBox needs the new
                    ' minimum widths.
                    SetFontName()
                    SetMinColumnWidth()
                    ResizePictureBox()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property
    Public Property FontSize() As Integer
        Get
            Return m_FontSize
        End Get
        Set(ByVal Value As Integer)
            If m_FontSize <> Value Then
                m_FontSize = Value
                If Loaded = True Then
                    SetFontSize()
                    SetMinColumnWidth()
                    ResizePictureBox()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Switches the symbol box between a suggesting drop-down and a plain edit box. It also decides
    ''' where Enter is handled: in KeyDown when on, in KeyPress when off. SelectedValueChanged acts
    ''' only when it is on.
    ''' </summary>
    Public Property AutoComplete() As Boolean
        Get
            Return m_AutoComplete
        End Get
        Set(ByVal Value As Boolean)
            If m_AutoComplete <> Value Then
                m_AutoComplete = Value

                If Loaded = True Then
                    initialAutoComplete()
                End If
            End If
        End Set
    End Property
    Public Property GridColor()
        Get
            Return m_GridColor
        End Get
        Set(ByVal Value)
            If m_GridColor <> Value Then
                m_GridColor = Value
                If Loaded = True Then
                    SetGridColor()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property
    Public Property BgColor() As System.Drawing.Color
        Get
            Return m_BgColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If m_BgColor <> Value Then
                m_BgColor = Value
                If Loaded = True Then
                    SetBgcolor()
                    PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Passed as the first argument of every ReturnValueAsync call in this class. Set it before
    ''' LoadControl, which may send the first request.
    ''' </summary>
    Public Property Keyauth() As String
        Get
            Return m_KeyAuth
        End Get
        Set(ByVal Value As String)
            m_KeyAuth = Value
        End Set
    End Property
    ''' <summary>
    ''' Disposes the previous Graphics before taking a new one from PictureBox1's handle, so
    ''' repeated calls do not leave old handles open.
    ''' </summary>
    Private Sub GetDC()
        Try
            If gDC IsNot Nothing Then gDC.Dispose()
            gDC = System.Drawing.Graphics.FromHwnd(PictureBox1.Handle)

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Needs gDC from GetDC, plus the sample strings that SetAboutCol fills first. The widths
    ''' depend on both font name and size, so both property setters call this again before resizing.
    ''' </summary>
    Private Sub SetMinColumnWidth()
        Try
            Dim aFont As New Font(m_FontName, m_FontSize)
            Dim size As System.Drawing.SizeF = gDC.MeasureString(TextColumn1, aFont)
            MinWidthColumn1 = Round(size.Width)

            Dim size2 As System.Drawing.SizeF = gDC.MeasureString(TextColumn2, aFont)
            MinWidthColumn2 = Round(size2.Width)
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards an error to the host through SendErrorMsg; SendErrorMsgToMainApp does the same.
    ''' </summary>
    Sub SendErrorToMain(ByVal Location As String, ByVal ErrorMsg As String)
        RaiseEvent SendErrorMsg(Location, ErrorMsg)
    End Sub
    ''' <summary>
    ''' Sets the grid background, and also sets the background cell by cell on the two price rows in
    ''' every warrant column of the active page.
    ''' </summary>
    Sub SetBgcolor()
        Try
            gridlist.BackColor = m_BgColor
            PictureBox1.BackColor = m_BgColor
            For i As Integer = 2 To oPages.ActivePage.Warrants.Count + 1
                gridlist.BackColorMatrix(ColumnIndex.LastPrice, i) = m_BgColor
                gridlist.BackColorMatrix(ColumnIndex.LastStkPrice, i) = m_BgColor

            Next
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    Sub SetFontSize()
        Try
            ComboBox_AutoComplete.Font = New Font(m_FontName, m_FontSize)
            gridlist.FontSize = m_FontSize
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    Sub SetFontName()
        Try
            ComboBox_AutoComplete.Font = New Font(m_FontName, m_FontSize)
            gridlist.FontName = m_FontName
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Turns cell borders on whenever a grid color is applied.
    ''' </summary>
    Sub SetGridColor()
        Try
            gridlist.Border = True
            gridlist.BorderColor = m_GridColor
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    Public Property Combobox() As System.Windows.Forms.ComboBox
        Get
            Return ComboBox_AutoComplete
        End Get
        Set(ByVal Value As System.Windows.Forms.ComboBox)
            ComboBox_AutoComplete = Value
        End Set
    End Property
    ''' <summary>
    ''' CheckInAutoComplete checks symbols against AutoCompleteCustomSource whichever mode is chosen
    ''' here, so that source must be filled (for example through the Combobox property) even when
    ''' suggestions are off.
    ''' </summary>
    Private Sub initialAutoComplete()
        Try

            If m_AutoComplete = True Then
                ComboBox_AutoComplete.DropDownStyle = ComboBoxStyle.DropDown
                ComboBox_AutoComplete.AutoCompleteMode = AutoCompleteMode.Suggest
            Else
                ComboBox_AutoComplete.DropDownStyle = ComboBoxStyle.Simple
                ComboBox_AutoComplete.AutoCompleteMode = AutoCompleteMode.None
            End If

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Must run before LoadControl, which sizes the grid from ActivePage. Builds Page pages of Col
    ''' warrants each, and warrant j gets grid column j + 1; for example, Col 3 gives columns 2, 3
    ''' and 4 beside the label column. Calling it again appends pages instead of replacing them.
    ''' </summary>
    Public Sub InnitialPages(ByVal Page As Integer, ByVal Col As Integer)
        Try
            'purpose to  create max page and max column
            For i As Integer = 1 To Page
                Dim oListOfWarrant As New ListOfWarrant
                For j As Integer = 1 To Col
                    Dim oWarrant As New Warrant
                    oWarrant.Column = j + 1
                    oListOfWarrant.Warrants.Add(oWarrant)
                Next
                oPages.ListOfWarrants.Add(oListOfWarrant)
            Next
            oPages.ActivePage = oPages.ListOfWarrants(0)
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the active page's warrant count, so all pages stay the same size; SetEnterHeader and
    ''' ClearListOfSymbol rely on this when they count page 0. The active page does not change.
    ''' </summary>
    Public Sub AddPage()
        Dim oListOfWarrant As New ListOfWarrant
        Try
            For j As Integer = 1 To oPages.ActivePage.Warrants.Count
                Dim oWarrant As New Warrant
                oWarrant.Column = j + 1
                oListOfWarrant.Warrants.Add(oWarrant)
            Next
            oPages.ListOfWarrants.Add(oListOfWarrant)
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Removing a page shifts the index of every later page, and with it the page numbers that
    ''' ItemChanged and strRemoveSymbol carry. ActivePage is not changed here.
    ''' </summary>
    Public Sub RemovePage(ByVal Index As Integer)
        Try
            oPages.ListOfWarrants.RemoveAt(Index)
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Colors the rows holding contract terms and model results, which SetFontColor does not color
    ''' by direction.
    ''' </summary>
    Sub SetNormalColor(ByVal Col As Integer)
        Try

            gridlist.ForeColorMatrix(ColumnIndex.ConversionRatio, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.ExcercisePrice, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.DividentYield, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.RiskFreeRate, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.Trading, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.Volatility, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.BlackScholes, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.AllInPremium, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.PremiumOnBS, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.GearingRatio, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.Delta, Col) = m_NormalColor
            gridlist.ForeColorMatrix(ColumnIndex.DeltaElasticity, Col) = m_NormalColor

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try

    End Sub
    ''' <summary>
    ''' The three date and period rows share DateTimeColor.
    ''' </summary>
    Sub SetDatetimeColor(ByVal Col As Integer)
        Try

            gridlist.ForeColorMatrix(ColumnIndex.LastUpdate, Col) = m_DateTimeColor
            gridlist.ForeColorMatrix(ColumnIndex.ExpirationDate, Col) = m_DateTimeColor
            gridlist.ForeColorMatrix(ColumnIndex.Period, Col) = m_DateTimeColor
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    Sub SetPrevColor(ByVal Col As Integer)
        Try
            gridlist.ForeColorMatrix(ColumnIndex.ClosePrice, Col) = m_PrevColor
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Turnover and NoWarrant share VolumeColor; DisplayVolume's redraw goes through
    ''' Warrant.RefreshVolume instead.
    ''' </summary>
    Public Sub SetVolumeColor(ByVal Col As Integer)
        Try
            gridlist.ForeColorMatrix(ColumnIndex.Turnover, Col) = m_VolumeColor
            gridlist.ForeColorMatrix(ColumnIndex.NoWarrant, Col) = m_VolumeColor

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Col is a grid column, so the warrant is Warrants(Col - 2). A column showing '' or the
    ''' 'Enter' prompt is skipped. The last price is tested in this order: zero, ceiling, floor, a
    ''' zero previous close, and only then the sign of Chg. For example, with Ceiling 5 a last price
    ''' of '5.00' takes CeilingColor even when Chg is positive.
    ''' </summary>
    Public Sub SetFontColor(ByVal Col As Integer)
        Dim strLastPrice As String = "0.00"
        Dim strStkPrice As String = "0.00"
        Try

            If gridlist.TextMatrix(ColumnIndex.Share, Col) = "" Or gridlist.TextMatrix(ColumnIndex.Share, Col) = "Enter" Then 'clear no need to check
                Exit Sub
            End If
            'lastprice = Stkprice
            strLastPrice = gridlist.TextMatrix(ColumnIndex.LastPrice, Col)
            If strLastPrice = "" Then
                strLastPrice = "0.00"
            End If
            ' Zero is tested first, so a warrant with no trade yet keeps NoChgColor whatever its
            ' ceiling or floor.
            If CDbl(strLastPrice) = 0 Then
                gridlist.ForeColorMatrix(ColumnIndex.LastPrice, Col) = m_NoChgColor
            ElseIf CDbl(strLastPrice) = CDbl(oPages.ActivePage.Warrants(Col - 2).Ceiling) Then
                gridlist.ForeColorMatrix(ColumnIndex.LastPrice, Col) = m_CeilingColor
            ElseIf CDbl(strLastPrice) = CDbl(oPages.ActivePage.Warrants(Col - 2).Floor) Then
                gridlist.ForeColorMatrix(ColumnIndex.LastPrice, Col) = m_FloorColor
            ElseIf IsNumeric(oPages.ActivePage.Warrants(Col - 2).Prev) AndAlso CDbl(oPages.ActivePage.Warrants(Col - 2).Prev) = 0 Then
                gridlist.ForeColorMatrix(ColumnIndex.LastPrice, Col) = m_NoChgColor
            Else
                gridlist.ForeColorMatrix(ColumnIndex.LastPrice, Col) = GetCompareColor(0, oPages.ActivePage.Warrants(Col - 2).Chg)
            End If

            'PerCentchg = Net change
            gridlist.ForeColorMatrix(ColumnIndex.PerCentChange, Col) = GetCompareColor(0, oPages.ActivePage.Warrants(Col - 2).PerCentChange)

            ' The symbol cell copies the last-price color; MouseDown passes this color to the host
            ' with the Drag event.
            gridlist.ForeColorMatrix(ColumnIndex.Share, Col) = gridlist.ForeColorMatrix(ColumnIndex.LastPrice, Col)


            'stockprice = underlaying
            strStkPrice = gridlist.TextMatrix(ColumnIndex.LastStkPrice, Col)
            If strStkPrice = "" Then
                strStkPrice = "0.00"
            End If
            ' The underlying price uses its own ceiling and floor and the sign of StkChg. CDbl on
            ' a non-numeric limit throws here, and the rows colored after it in this column keep
            ' their old colors.
            If CDbl(strStkPrice) = CDbl(oPages.ActivePage.Warrants(Col - 2).StkCeiling) Then
                gridlist.ForeColorMatrix(ColumnIndex.LastStkPrice, Col) = m_CeilingColor
            ElseIf CDbl(strStkPrice) = CDbl(oPages.ActivePage.Warrants(Col - 2).StkFloor) Then
                gridlist.ForeColorMatrix(ColumnIndex.LastStkPrice, Col) = m_FloorColor
            Else
                gridlist.ForeColorMatrix(ColumnIndex.LastStkPrice, Col) = GetCompareColor(0, oPages.ActivePage.Warrants(Col - 2).StkChg)
            End If

            ' These three rows are colored by sign alone through GetCompareColor.
            gridlist.ForeColorMatrix(ColumnIndex.DiscountPremium, Col) = GetCompareColor(0, FormatNumber(oPages.ActivePage.Warrants(Col - 2).DiscountPremium, 2, True))
            gridlist.ForeColorMatrix(ColumnIndex.InOutMoney, Col) = GetCompareColor(0, Format(CDbl(oPages.ActivePage.Warrants(Col - 2).InOutMoney), "0.00"))
            gridlist.ForeColorMatrix(ColumnIndex.PerDiscountPremium, Col) = GetCompareColor(0, FormatNumber(oPages.ActivePage.Warrants(Col - 2).PerDiscountPremium, 2, True))

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every caller in this class passes 0 as CompareValue, so the color follows the sign of
    ''' InputValue once both are formatted with '#.00'. Non-numeric input counts as 0. A Chg of '-'
    ''' and a value of 0.004, which formats like 0, both give NoChgColor, and any failure also falls
    ''' back to NoChgColor.
    ''' </summary>
    Function GetCompareColor(ByVal CompareValue As String, ByVal InputValue As String) As System.Drawing.Color
        Try
            If Not IsNumeric(CompareValue) Then CompareValue = 0
            If Not IsNumeric(InputValue) Then InputValue = 0
            If CDbl(InputValue).ToString("#.00") > CDbl(CompareValue).ToString("#.00") Then
                Return m_UpColor
            ElseIf CDbl(InputValue).ToString("#.00") < CDbl(CompareValue).ToString("#.00") Then
                Return m_DownColor
            Else
                Return m_NoChgColor
            End If

        Catch ex As Exception
            Return m_NoChgColor  'no change
        End Try
    End Function
    ''' <summary>
    ''' Runs every row-color setter over all warrant columns of the active page. Errors are
    ''' swallowed here, but each setter reports its own.
    ''' </summary>
    Sub SetColorWarrant()
        Try
            For i As Integer = 2 To oPages.ActivePage.Warrants.Count + 1
                SetFontColor(i)
                SetNormalColor(i)
                SetDatetimeColor(i)
                SetPrevColor(i)
                SetVolumeColor(i)
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Blanks the text of every populated column on the active page but keeps the Warrant objects
    ''' and their values; ClearListOfSymbol also replaces the warrants. SetEnterHeader then puts the
    ''' 'Enter' prompt in each emptied symbol cell.
    ''' </summary>
    Public Sub ClearAllGridList()
        Try

            ListOfSymbols.Clear()

            For i As Single = 2 To oPages.ActivePage.Warrants.Count + 1

                oPages.ActiveWarrant = oPages.ActivePage.Warrants(i - 2)

                If Not gridlist.TextMatrix(ColumnIndex.Share, i) = "" And Not gridlist.TextMatrix(ColumnIndex.Share, i) = "Enter" Then

                    For j As Single = ColumnIndex.Share To ColumnIndex.InOutMoney
                        gridlist.TextMatrix(j, i) = ""
                    Next
                    FlagMouseWheel = False
                End If

            Next
            SetEnterHeader()

            PictureBox1.Refresh()
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    Private Sub SetEnterHeader()
        Try
            ' Counts columns from page 0; this works because InnitialPages and AddPage give every
            ' page the same warrant count.
            For i As Integer = 2 To oPages.ListOfWarrants(0).Warrants.Count + 1

                If gridlist.TextMatrix(ColumnIndex.Share, i) = "" Then
                    gridlist.TextMatrix(ColumnIndex.Share, i) = "Enter"
                    gridlist.ForeColorMatrix(ColumnIndex.Share, i) = m_NoChgColor
                End If
            Next
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing unless the column shows a symbol. Otherwise it makes that column's warrant
    ''' active, blanks its text rows and its four user inputs, and restores the 'Enter' prompt. It
    ''' then tells the host through ItemChanged, with slot Col - 2 and empty values, so the saved
    ''' entry is removed too.
    ''' </summary>
    Private Sub ClearGridlist(ByVal Col As Integer)
        Try
            If Not gridlist.TextMatrix(ColumnIndex.Share, Col) = "" And Not gridlist.TextMatrix(ColumnIndex.Share, Col) = "Enter" Then

                oPages.ActiveWarrant = oPages.ActivePage.Warrants(Col - 2)
                For i As Single = ColumnIndex.Share To ColumnIndex.InOutMoney
                    gridlist.TextMatrix(i, Col) = ""

                Next
                FlagMouseWheel = False
                oPages.ActiveWarrant.Share = ""
                oPages.ActiveWarrant.DividentYield = ""
                oPages.ActiveWarrant.RiskFreeRate = ""
                oPages.ActiveWarrant.Trading = ""
                SetEnterHeader()
                ' 'SymbolList', 'Dividend', 'Riskfreerate' and 'Tradingday' are the keys the host
                ' receives for a slot; every group of ItemChanged events in this class sends them
                ' in this order.
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), Col - 2, "SymbolList", oPages.ActiveWarrant.Share)
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), Col - 2, "Dividend", oPages.ActiveWarrant.DividentYield)
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), Col - 2, "Riskfreerate", oPages.ActiveWarrant.RiskFreeRate)
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), Col - 2, "Tradingday", oPages.ActiveWarrant.Trading)

            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches ActivePage without closing editors or redrawing; SetPageIndex is the variant that
    ''' also refreshes the grid.
    ''' </summary>
    Public Sub SetNewPageIndex(ByVal pIndex As Integer)
        Try
            oPages.ActivePage = oPages.ListOfWarrants(pIndex)
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closes any open editor and resets the symbol colors, then redraws each warrant of the new
    ''' page into its column. A warrant that got ticks while hidden (doUpdateDataIn) is
    ''' recalculated, a warrant without new ticks is redrawn from stored values, and an empty slot
    ''' clears whatever the previous page left in that column.
    ''' </summary>
    Public Sub SetPageIndex(ByVal Page As Integer)
        Try
            If Loaded = True Then
                If ComboBox_AutoComplete.Visible = True Then ComboBox_AutoComplete.Visible = False
                If TextBox_Dividend.Visible = True Then TextBox_Dividend.Visible = False
                If TextBox_RiskFreeRate.Visible = True Then TextBox_RiskFreeRate.Visible = False
            End If

            For i As Integer = 2 To oPages.ActivePage.Warrants.Count + 1
                gridlist.ForeColorMatrix(ColumnIndex.Share, i) = m_NormalColor
            Next
            oPages.ActivePage = oPages.ListOfWarrants(Page)

            For Each Warrant As Warrant In oPages.ActivePage.Warrants
                oPages.ActiveWarrant = Warrant
                If Not Warrant.Share = "" Then
                    If Warrant.doUpdateDataIn = True Then
                        Warrant.Calculate_Bt(Me)
                        Warrant.doUpdateDataIn = False
                    Else
                        Warrant.ShowData(Me)
                        ' SetColorWarrant recolors every column, so it runs once for each
                        ' non-empty warrant.
                        SetColorWarrant()
                    End If
                Else
                    ClearGridlist(Warrant.Column)
                End If
            Next
            PictureBox1.Refresh()

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs once; later calls do nothing. Requires InnitialPages to have set ActivePage, because
    ''' the number of grid columns (warrants + 1) is fixed here. Loaded is set in Finally even if
    ''' setup fails, and only after that can ResizePictureBox apply the real widths. The earlier
    ''' call inside SetAboutCol sizes nothing, because Loaded is still False at that point.
    ''' </summary>
    Public Sub LoadControl()
        If Loaded = False Then
            Try
                GetDC()
            Catch ex As Exception
            End Try

            Dim intRow As Byte = 0
            Dim intColumn As Byte = 0
            Try

                Dim intLastColumn As Integer = 0
                intLastColumn = oPages.ActivePage.Warrants.Count + 1
                ' The starting widths split the box equally among all columns, labels included;
                ' for example, width 900 with 5 warrants gives 6 columns of 150. ResizePictureBox
                ' replaces these widths at the end.
                gridlist.AddColumn("Share", Round((100 / intLastColumn) * PictureBox1.Width / 100))

                gridlist.InitialEditColumn("Share", Round((100 / intLastColumn) * PictureBox1.Width / 100), -1)
                For intColumn = 2 To intLastColumn
                    gridlist.AddColumn("Last" & intColumn, Round((100 / intLastColumn) * PictureBox1.Width / 100))
                    gridlist.InitialEditColumn("Last" & intColumn, Round((100 / intLastColumn) * PictureBox1.Width / 100), -1)
                Next

                gridlist.PictureBox = PictureBox1
                gridlist.ColumnHeaderVisible = False
                gridlist.StepFirstRow = 1
                gridlist.CanResizeColumn = False
                gridlist.CanSortByColumn = False
                gridlist.CanSelectionRow = False
                gridlist.AutoScrollBar = True
                gridlist.CanSwapColumn = False

                ' The grid has a fixed 25 rows, one per metric, numbered by ColumnIndex from Share
                ' (1, the symbol) to InOutMoney (25): LastPrice 4, LastStkPrice 6 (the underlying
                ' price), and DividentYield to Trading (11 to 13) the user inputs. Adding or moving
                ' a row means a change to ColumnIndex and to the labels below.
                For intRow = ColumnIndex.Share To ColumnIndex.InOutMoney

                    gridlist.AddItem("")

                    ' To control font style for the Name field
                    gridlist.TextAlignMatrix(intRow, 1) = TorneRel.Libraries.StockGridView.StockGridList.TextAlign.LeftCenter
                    gridlist.FontBoldMatrix(intRow, 1) = True
                    gridlist.ForeColorMatrix(intRow, 1) = Drawing.Color.Yellow
                    For intColumn = 2 To intLastColumn
                        gridlist.TextAlignMatrix(intRow, intColumn) = TorneRel.Libraries.StockGridView.StockGridList.TextAlign.MiddleCenter
                    Next
                    ' The symbol row and the three input rows get a gray background marking the
                    ' cells that PictureBox1_MouseUp opens an editor for; SetSubHeaderBgColor
                    ' later recolors exactly these rows.
                    If intRow = ColumnIndex.Share Then
                        gridlist.TextMatrix(intRow, 1) = "Symbol"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.BackColorMatrix(intRow, intColumn) = System.Drawing.ColorTranslator.FromHtml("#808080")
                            gridlist.FontBoldMatrix(intRow, intColumn) = True
                            ' An empty symbol cell shows the 'Enter' prompt. Code throughout this
                            ' class treats '' and 'Enter' alike as no symbol.
                            gridlist.TextMatrix(intRow, intColumn) = "Enter"
                        Next
                    ElseIf intRow = ColumnIndex.LastUpdate Then
                        gridlist.TextMatrix(intRow, 1) = "Last Updated"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.ClosePrice Then
                        gridlist.TextMatrix(intRow, 1) = "Prev"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next

                    ElseIf intRow = ColumnIndex.LastPrice Then
                        gridlist.TextMatrix(intRow, 1) = "Last"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next

                    ElseIf intRow = ColumnIndex.PerCentChange Then
                        gridlist.TextMatrix(intRow, 1) = "%Chg"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.LastStkPrice Then
                        gridlist.TextMatrix(intRow, 1) = "Last Stk Price"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.ExpirationDate Then
                        gridlist.TextMatrix(intRow, 1) = "Expiration Date"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.ConversionRatio Then
                        gridlist.TextMatrix(intRow, 1) = "Conversion Ratio (1:x)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.ExcercisePrice Then
                        gridlist.TextMatrix(intRow, 1) = "Excercise Price"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.Period Then
                        gridlist.TextMatrix(intRow, 1) = "Period (Years)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next

                    ElseIf intRow = ColumnIndex.DividentYield Then
                        gridlist.TextMatrix(intRow, 1) = "*Dividend Yield (%)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.BackColorMatrix(intRow, intColumn) = System.Drawing.ColorTranslator.FromHtml("#808080")
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.RiskFreeRate Then
                        gridlist.TextMatrix(intRow, 1) = "*Risk Free Rate (%)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.BackColorMatrix(intRow, intColumn) = System.Drawing.ColorTranslator.FromHtml("#808080")
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.Trading Then
                        gridlist.TextMatrix(intRow, 1) = "*Trading (Days)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.BackColorMatrix(intRow, intColumn) = System.Drawing.ColorTranslator.FromHtml("#808080")
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.Volatility Then
                        gridlist.TextMatrix(intRow, 1) = "Volatility"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.BlackScholes Then
                        gridlist.TextMatrix(intRow, 1) = "BlackScholes (BS)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.AllInPremium Then
                        gridlist.TextMatrix(intRow, 1) = "All in Premium (%)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.PremiumOnBS Then
                        gridlist.TextMatrix(intRow, 1) = "Premium on BS (%)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.GearingRatio Then
                        gridlist.TextMatrix(intRow, 1) = "Gearing Ratio"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.Delta Then
                        gridlist.TextMatrix(intRow, 1) = "Delta"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.DeltaElasticity Then
                        gridlist.TextMatrix(intRow, 1) = "Delta Elasticity"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.Turnover Then
                        gridlist.TextMatrix(intRow, 1) = "Turnover (Units)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.NoWarrant Then
                        gridlist.TextMatrix(intRow, 1) = "No.Warrant (Units)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.DiscountPremium Then
                        gridlist.TextMatrix(intRow, 1) = "Discount(D)/Premium(P)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next
                    ElseIf intRow = ColumnIndex.PerDiscountPremium Then
                        gridlist.TextMatrix(intRow, 1) = "   % Discount(D)/Premium(P)"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White

                        Next
                    ElseIf intRow = ColumnIndex.InOutMoney Then
                        gridlist.TextMatrix(intRow, 1) = "In/Out Money"
                        For intColumn = 2 To intLastColumn
                            gridlist.TextMatrix(intRow, intColumn) = ""
                            gridlist.ForeColorMatrix(intRow, intColumn) = Drawing.Color.White
                        Next

                    End If

                Next

                ' Trading-day choices. DropDownList limits the editor to these values, and 253 is
                ' also the default GetWebService sets when a warrant has none.
                ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
                ComboBox1.Items.Add("30")
                ComboBox1.Items.Add("60")
                ComboBox1.Items.Add("90")
                ComboBox1.Items.Add("180")
                ComboBox1.Items.Add("253")

                SetAboutCol()
                initialAutoComplete()

                ' Symbol cells start in NoChgColor, the same color SetEnterHeader gives the
                ' prompt.
                For i As Integer = 2 To oPages.ActivePage.Warrants.Count + 1
                    gridlist.ForeColorMatrix(ColumnIndex.Share, i) = m_NoChgColor
                Next

                ' Applies every style value that the property setters stored while Loaded was
                ' False.
                SetGridColor()
                SetBgcolor()
                SetFontSize()
                SetFontName()
                SetEnterHeader()
                SetHeaderBgColor()
                SetFontHeaderColor()
                SetSubHeaderBgColor()
                SetMinColumnWidth()
                SetTextBoxColor()
                SetComboBoxColor()

                ' Sends a batch queued by an earlier LoadSymbolList. Only ';' is stripped, so with
                ' two or more slots the '|' separators keep this test true even when every slot is
                ' empty. That request is still needed, because its reply handler is where removed
                ' symbols are reported. A single empty slot, ';;', sends nothing here.
                If WarrantSymbol.Replace(";", "") <> "" Then
                    LoadWebService()
                End If

            Catch ex As Exception
                Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
            Finally
                Loaded = True
            End Try
            ResizePictureBox()
        End If
    End Sub

    Private Sub wcWarrant_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub SetAboutCol()
        Try

            ' Sample strings first, then measuring. ResizePictureBox does nothing yet because
            ' Loaded is False, and GetDC leaves a fresh Graphics for later measuring.
            SetArrTextColumn()
            SetMinColumnWidth()
            ResizePictureBox()
            GetDC()

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Changes a cell only when the color differs, then starts Timer1. Its Tick repaints once and
    ''' stops, so a run of changes costs one repaint.
    ''' </summary>
    Sub RefreshBgColor(ByVal Row As Byte, ByVal Col As Byte, ByVal Color As System.Drawing.Color)
        If Not gridlist.BackColorMatrix(Row, Col) = Color Then
            gridlist.BackColorMatrix(Row, Col) = Color
            Timer1.Start()
        End If
    End Sub
    Sub RefreshFontColor(ByVal Row As Byte, ByVal Col As Byte, ByVal Color As System.Drawing.Color)

        If Not gridlist.ForeColorMatrix(Row, Col) = Color Then
            gridlist.ForeColorMatrix(Row, Col) = Color
            Timer1.Start()
        End If
    End Sub
    Private Sub SetTextBoxColor()
        TextBox_Dividend.BackColor = TextBoxBgColor
        TextBox_Dividend.ForeColor = TextBoxForeColor
        TextBox_RiskFreeRate.BackColor = TextBoxBgColor
        TextBox_RiskFreeRate.ForeColor = TextBoxForeColor
    End Sub

    Private Sub SetComboBoxColor()
        ComboBox1.BackColor = ComboBoxBgColor
        ComboBox1.ForeColor = ComboBoxForeColor
        ComboBox_AutoComplete.BackColor = ComboBoxBgColor
        ComboBox_AutoComplete.ForeColor = ComboBoxForeColor
    End Sub
    Private Sub SetHeaderBgColor()
        ' Column 1 in every row, i.e. the label column.
        For i As Integer = 1 To gridlist.Rows
            RefreshBgColor(i, 1, m_HeaderBgColor)
        Next
    End Sub

    Private Sub SetFontHeaderColor()
        For i As Integer = 1 To gridlist.Rows
            RefreshFontColor(i, 1, m_FontHeaderColor)
        Next
    End Sub

    Private Sub SetSubHeaderBgColor()
        For i As Integer = 1 To gridlist.Rows

            ' Only the symbol row and the three input rows are tinted, across the warrant columns.
            If Not i = ColumnIndex.Share And Not i = ColumnIndex.DividentYield And Not i = ColumnIndex.RiskFreeRate And Not i = ColumnIndex.Trading Then Continue For
            For j As Integer = 2 To oPages.ActivePage.Warrants.Count + 1
                RefreshBgColor(i, j, m_SubHeaderBgColor)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Clears the active page entirely. It blanks the populated columns, then swaps every warrant
    ''' for a new Warrant bound to the same grid column and reports each slot to the host through
    ''' ItemChanged with the new object's values. The first warrant is active afterwards.
    ''' </summary>
    Public Sub ClearListOfSymbol()
        Try
            ListOfSymbols.Clear()
            For nCol As Single = 2 To oPages.ActivePage.Warrants.Count + 1
                oPages.ActiveWarrant = oPages.ActivePage.Warrants(nCol - 2)
                If Not gridlist.TextMatrix(ColumnIndex.Share, nCol) = "" AndAlso Not gridlist.TextMatrix(ColumnIndex.Share, nCol) = "Enter" Then
                    For nRow As Single = ColumnIndex.Share To ColumnIndex.InOutMoney
                        gridlist.TextMatrix(nRow, nCol) = ""
                    Next
                    FlagMouseWheel = False
                End If
            Next


            Call SetEnterHeader()
            ' Counts from page 0, relying on every page having the same warrant count.
            For i As Integer = 2 To oPages.ListOfWarrants(0).Warrants.Count + 1

                Dim oWarrant As Warrant = New Warrant
                oWarrant.Column = i


                oPages.ActivePage.Warrants(i - 2) = oWarrant

                oPages.ActiveWarrant = oWarrant
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "SymbolList", oPages.ActiveWarrant.Share)
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "Dividend", oPages.ActiveWarrant.DividentYield)
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "Riskfreerate", oPages.ActiveWarrant.RiskFreeRate)
                RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "Tradingday", oPages.ActiveWarrant.Trading)


            Next

            oPages.ActiveWarrant = oPages.ActivePage.Warrants(0)
            PictureBox1.Refresh()
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    Private Sub SetArrTextColumn()
        Try
            ' Sample strings whose measured widths set the label column width and the minimum
            ' warrant column width; changing them widens or narrows those limits.
            TextColumn1 = "Last Stk Price XXXXXXXXXXXX"
            TextColumn2 = "2008-00-00XXXXX"
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Applies one broadcast message. Only LE and IS messages are used, and nothing happens before
    ''' pages exist or while a request is outstanding. Each warrant on every page is checked. An
    ''' exact symbol match updates the warrant's own price, change, limits and volume; a message for
    ''' a symbol without '-' may update the underlying instead.
    ''' </summary>
    Public Sub DataIn(ByVal text As String)
        Dim flgPass As Boolean = False
        Try

            If oPages.ListOfWarrants.Count = 0 Or FlagGetWs = False Then Exit Sub
            oMsg.DataInMsg(text)
            If oMsg.MsgType = "LE" OrElse oMsg.MsgType = "IS" Then
                flgPass = True
            End If

            If flgPass = False Then Exit Sub  'If not equal to LE or IS. leave this sub
            For Each oListOfWarrant As ListOfWarrant In oPages.ListOfWarrants
                For Each oWarrant As Warrant In oListOfWarrant.Warrants
                    If Not oWarrant.Share = "" AndAlso oWarrant.Share = oMsg.GetValue(Message.SET_LE.Symbol) Then
                        ' Builds 'yyyy-MM-dd time' from CurrentDate and the message time, the same
                        ' layout CheckDateTimeFormat gives reply timestamps.
                        oWarrant.LastUpdate = CDate(CurrentDate).ToString("yyyy-MM-dd") & " " & oMsg.GetValue(Message.SET_LE.Time)
                        ' '0.##' drops trailing zeros, so a price of 1.50 is stored as '1.5';
                        ' LastPrice gets the same text.
                        oWarrant.StrW = CDbl(oMsg.GetValue(Message.SET_LE.Price)).ToString("0.##")


                        oWarrant.Chg = oMsg.GetValue(Message.SET_LE.Change)
                        oWarrant.PerCentChange = FormatNumber(oMsg.GetValue(Message.SET_LE.Change_Rate), 2, True)
                        oWarrant.LastPrice = oWarrant.StrW
                        oWarrant.Prev = oMsg.GetValue(Message.SET_LE.Prev_Close)
                        ' Ceiling and floor are read by position, counted from the end of the
                        ' message. A zero is replaced with 99999 or -0.01, so a missing limit
                        ' cannot match a price in SetFontColor's comparisons.
                        oWarrant.Ceiling = oMsg.GetValue(oMsg.GetFieldCount - 3)
                        If CDbl(oWarrant.Ceiling) = 0 Then oWarrant.Ceiling = 99999

                        oWarrant.Floor = oMsg.GetValue(oMsg.GetFieldCount - 2)
                        If CDbl(oWarrant.Floor) = 0 Then oWarrant.Floor = -0.01

                        Try
                            ' Volume and board lot are updated only when the volume is non-zero.
                            ' The inner Try keeps a bad volume field from skipping the
                            ' recalculation below.
                            If CDbl(oMsg.GetValue(Message.SET_LE.LastVolume)) <> 0 Then
                                oWarrant.Turnover = oMsg.GetValue(Message.SET_LE.LastVolume)
                                oWarrant.BoardLot = CInt(oMsg.GetValue(oMsg.GetFieldCount - 5))
                            End If
                        Catch ex As Exception
                        End Try

                        ' Only the active page is recalculated now, with a repaint scheduled
                        ' through Timer1. Warrants on hidden pages are flagged, and SetPageIndex
                        ' catches them up when their page is shown.
                        If oPages.ListOfWarrants.IndexOf(oPages.ActivePage) = oPages.ListOfWarrants.IndexOf(oListOfWarrant) Then
                            oWarrant.FlagPassDataIn = True
                            oWarrant.Calculate_Bt(Me)
                            oWarrant.doUpdateDataIn = False
                            Timer1.Start()
                        Else
                            oWarrant.doUpdateDataIn = True
                        End If

                    ElseIf Not oWarrant.Share = "" AndAlso InStr(Trim(oMsg.GetValue(Message.SET_LE.Symbol)), "-") = 0 Then
                        Dim strWr() As String
                        strWr = oWarrant.Share.Split("-")
                        Select Case oMsg.MsgType
                            Case "LE"
                                If oWarrant.under_symbol = Trim(oMsg.GetValue(Message.SET_LE.Symbol)) OrElse Trim(strWr(0)) = Trim(oMsg.GetValue(Message.SET_LE.Symbol)) Then
                                    oWarrant.StrS = (CDbl(oMsg.GetValue(Message.SET_LE.Price)).ToString("0.##"))
                                    oWarrant.PrevStkPrice = CDbl(oMsg.GetValue(Message.SET_LE.Prev_Close)).ToString("0.##")
                                    oWarrant.StkChg = CDbl(oMsg.GetValue(Message.SET_LE.Change)).ToString("0.##")
                                    oWarrant.StkCeiling = oMsg.GetValue(oMsg.GetFieldCount - 3)
                                    If CDbl(oWarrant.StkCeiling) = 0 Then oWarrant.StkCeiling = 99999
                                    oWarrant.StkFloor = oMsg.GetValue(oMsg.GetFieldCount - 2)
                                    oWarrant.StkChg = CDbl(oMsg.GetValue(Message.SET_LE.Change)).ToString("0.##")
                                    If CDbl(oWarrant.StkFloor) = 0 Then oWarrant.StkFloor = -0.01
                                    If oPages.ListOfWarrants.IndexOf(oPages.ActivePage) = oPages.ListOfWarrants.IndexOf(oListOfWarrant) Then

                                        oWarrant.FlagPassDataIn = True
                                        oWarrant.Calculate_Bt(Me)

                                        Timer1.Start()
                                    Else
                                        oWarrant.doUpdateDataIn = True
                                    End If

                                End If

                            Case "IS"
                                ' Index messages update underlyings named SET50 or SET100, each
                                ' only for the sub-type code this branch pairs with it. StkCeiling
                                ' and StkFloor keep their stored values, apart from the zero
                                ' substitution.
                                If oMsg.GetValue(Message.SET_IS.Stock_Name_Abbreviations) = "A" Then
                                    If oWarrant.under_symbol = "SET50" AndAlso oMsg.GetValue(Message.SET_IS.Sub_Type_Field_Code) = "95" Then

                                        oWarrant.StrS = (CDec(oMsg.GetValue(Message.SET_IS.Index_Value)).ToString("#,##0.00"))
                                        oWarrant.StkChg = oMsg.GetValue(Message.SET_IS.Change)

                                        If CDbl(oWarrant.StkCeiling) = 0 Then oWarrant.StkCeiling = 99999
                                        If CDbl(oWarrant.StkFloor) = 0 Then oWarrant.StkFloor = -0.01
                                        If oPages.ListOfWarrants.IndexOf(oPages.ActivePage) = oPages.ListOfWarrants.IndexOf(oListOfWarrant) Then

                                            oWarrant.FlagPassDataIn = True
                                            oWarrant.Calculate_Bt(Me)

                                            Timer1.Start()
                                        Else
                                            oWarrant.doUpdateDataIn = True
                                        End If

                                    ElseIf oWarrant.under_symbol = "SET100" AndAlso oMsg.GetValue(Message.SET_IS.Sub_Type_Field_Code) = "90" Then

                                        oWarrant.StrS = (CDec(oMsg.GetValue(Message.SET_IS.Index_Value)).ToString("#,##0.00"))
                                        oWarrant.StkChg = oMsg.GetValue(Message.SET_IS.Change)

                                        If CDbl(oWarrant.StkCeiling) = 0 Then oWarrant.StkCeiling = 99999
                                        If CDbl(oWarrant.StkFloor) = 0 Then oWarrant.StkFloor = -0.01
                                        If oPages.ListOfWarrants.IndexOf(oPages.ActivePage) = oPages.ListOfWarrants.IndexOf(oListOfWarrant) Then

                                            oWarrant.FlagPassDataIn = True
                                            oWarrant.Calculate_Bt(Me)

                                            Timer1.Start()
                                        Else
                                            oWarrant.doUpdateDataIn = True
                                        End If
                                    End If
                                End If

                        End Select
                    End If

                Next
            Next
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    Public Sub OnEsc()

        Try
            ComboBox_AutoComplete.Visible = False
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves to the next warrant column, wrapping from the last to the first, and opens the symbol
    ''' box over that column's symbol cell. With no active warrant it starts from the last, so the
    ''' first press lands on the first column. Example with 4 warrants: from column 5 the next is
    ''' column 2; from column 3 it is column 4.
    ''' </summary>
    Public Sub OnSpaceBar()
        Try
            ComboBox_AutoComplete.Visible = False
            If FlagGetWs = False Then Exit Sub
            If oPages.ActiveWarrant Is Nothing Then
                oPages.ActiveWarrant = oPages.ActivePage.Warrants(oPages.ActivePage.Warrants.Count - 1)
            End If
            If oPages.ActiveWarrant.Column >= oPages.ActivePage.Warrants.Count + 1 Then
                oPages.ActiveWarrant = oPages.ActivePage.Warrants(0)
            Else
                Dim index As Integer = oPages.ActivePage.Warrants.IndexOf(oPages.ActiveWarrant)
                oPages.ActiveWarrant = oPages.ActivePage.Warrants(index + 1)
            End If
            Dim aFont As New Font(m_FontName, m_FontSize)
            ComboBox_AutoComplete.Font = aFont
            ComboBox_AutoComplete.Text = oPages.ActiveWarrant.Share
            ComboBox_AutoComplete.Left = gridlist.GetCellLeft(1, oPages.ActiveWarrant.Column)
            ComboBox_AutoComplete.Top = gridlist.GetCellTop(1, oPages.ActiveWarrant.Column)
            ComboBox_AutoComplete.Width = gridlist.ColumnWidth(oPages.ActiveWarrant.Column)
            ComboBox_AutoComplete.Visible = True
            ComboBox_AutoComplete.Focus()

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reports a double click only on a warrant column that holds a symbol, and only while no
    ''' request is outstanding. The label column, empty columns and the 'Enter' prompt are ignored.
    ''' </summary>
    Private Sub PictureBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDoubleClick

        Dim Row As Integer = 0
        Dim Col As Integer = 0
        Dim Columncellstring As String = ""
        Try

            If gridlist.OnMouseDown(e.X, e.Y) Then

                Row = gridlist.RowSel
                Col = gridlist.ColSel
                Columncellstring = gridlist.TextMatrix(ColumnIndex.Share, Col)
                If Not Columncellstring = "" Then
                    If Columncellstring = "Enter" Then Exit Sub
                    If Col > 1 Then
                        If FlagGetWs = True Then
                            RaiseEvent DoubleClickColumn(Columncellstring, Row, Col)
                        End If
                    End If

                Else
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Activated is raised on every press, before any checks. OpenWith gets the column's symbol
    ''' cell text, which may be '' or 'Enter', for a warrant column, and '' for anywhere else. Drag
    ''' starts only from a symbol cell that holds a symbol, and carries that cell's current color.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown

        Try
            RaiseEvent Activated()
            If gridlist Is Nothing Then Exit Sub
            If FlagGetWs = False Then Exit Sub
            Dim Row As Integer = 0
            Dim Col As Integer = 0
            If gridlist.OnMouseDown(e.X, e.Y) Then

                Row = gridlist.RowSel
                Col = gridlist.ColSel
                If Col > 1 Then
                    RaiseEvent OpenWith(gridlist.TextMatrix(ColumnIndex.Share, Col))
                Else
                    RaiseEvent OpenWith("")
                End If
                If Col >= 2 AndAlso Row = ColumnIndex.Share Then   ' Drag Symbol
                    If Not gridlist Is Nothing AndAlso Not gridlist.TextMatrix(Row, Col) = "" AndAlso Not gridlist.TextMatrix(Row, Col) = "Enter" Then
                        RaiseEvent Drag(gridlist.TextMatrix(Row, Col), gridlist.ForeColorMatrix(Row, Col))

                    End If
                End If
            Else
                RaiseEvent OpenWith("")
            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the in-place editor for the clicked cell: the symbol box for the symbol row, text
    ''' boxes for dividend yield and risk-free rate, and ComboBox1 for trading days. The last three
    ''' open only when the column already holds a symbol. The clicked warrant becomes ActiveWarrant,
    ''' which the editor handlers then update; any other click leaves all editors hidden.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp

        Try

            If FlagGetWs = False Then Exit Sub
            ComboBox_AutoComplete.Visible = False
            ComboBox1.Visible = False
            TextBox_Dividend.Visible = False
            TextBox_RiskFreeRate.Visible = False
            Dim Left As Long
            Dim Top As Long

            If gridlist.OnMouseDown(e.X, e.Y) And FlagGetWs = True Then
                ' The symbol box already holds this font (SetFontSize, SetFontName, OnSpaceBar).
                Dim aFont As Font = ComboBox_AutoComplete.Font
                Dim Row As Integer = gridlist.RowSel
                If gridlist.ColSel = 1 Then Exit Sub
                oPages.ActiveWarrant = oPages.ActivePage.Warrants(gridlist.ColSel - 2)
                oPages.ActiveWarrant.Column = gridlist.ColSel
                ' Walks the grid columns. Only the iteration matching the clicked column can open
                ' an editor and exit; the other iterations re-hide the editors.
                For j As Integer = 2 To oPages.ActivePage.Warrants.Count + 3

                    If gridlist.ColSel = j And (Row = ColumnIndex.Share Or Row = ColumnIndex.DividentYield Or Row = ColumnIndex.RiskFreeRate Or Row = ColumnIndex.Trading) Then
                        Left = gridlist.GetCellLeft(Row, oPages.ActiveWarrant.Column)
                        Top = gridlist.GetCellTop(Row, oPages.ActiveWarrant.Column)

                        If Row = ColumnIndex.Share Then
                            Dim strText As String = oPages.ActiveWarrant.Share
                            If strText = "" Then
                                ComboBox_AutoComplete.Text = ""
                            Else
                                ComboBox_AutoComplete.Text = strText
                                ComboBox_AutoComplete.SelectionLength = Len(ComboBox_AutoComplete.Text)
                            End If
                            ComboBox_AutoComplete.Left = Left
                            ComboBox_AutoComplete.Top = Top
                            ComboBox_AutoComplete.Width = gridlist.ColumnWidth(oPages.ActiveWarrant.Column)
                            ComboBox_AutoComplete.Font = aFont
                            ComboBox_AutoComplete.Visible = True
                            ComboBox_AutoComplete.Focus()

                            ' Cleared so that the Enter confirming this edit is handled in
                            ' KeyDown.
                            FlagKeyDown = False
                            Exit Sub

                        ElseIf Row = ColumnIndex.DividentYield Then

                            If Not gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = "" AndAlso Not gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = "Enter" Then
                                Dim strText As String = gridlist.TextMatrix(Row, oPages.ActiveWarrant.Column)
                                If strText = "" Then
                                    TextBox_Dividend.Text = ""
                                Else
                                    TextBox_Dividend.Text = strText
                                    TextBox_Dividend.SelectionLength = Len(TextBox_Dividend.Text)
                                End If

                                TextBox_Dividend.Left = Left
                                TextBox_Dividend.Top = Top
                                TextBox_Dividend.Width = gridlist.ColumnWidth(oPages.ActiveWarrant.Column)
                                TextBox_Dividend.Font = aFont
                                TextBox_Dividend.Visible = True
                                TextBox_Dividend.Focus()

                                Exit Sub
                            End If

                        ElseIf Row = ColumnIndex.RiskFreeRate Then

                            If Not gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = "" AndAlso Not gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = "Enter" Then
                                Dim strText As String = gridlist.TextMatrix(Row, oPages.ActiveWarrant.Column)
                                If strText = "" Then
                                    TextBox_RiskFreeRate.Text = ""
                                Else
                                    TextBox_RiskFreeRate.Text = strText
                                    TextBox_RiskFreeRate.SelectionLength = Len(TextBox_RiskFreeRate.Text)
                                End If

                                TextBox_RiskFreeRate.Left = Left
                                TextBox_RiskFreeRate.Top = Top
                                TextBox_RiskFreeRate.Width = gridlist.ColumnWidth(oPages.ActiveWarrant.Column)
                                TextBox_RiskFreeRate.Font = aFont
                                TextBox_RiskFreeRate.Visible = True
                                TextBox_RiskFreeRate.Focus()

                                Exit Sub
                            End If
                        ElseIf Row = ColumnIndex.Trading Then

                            If Not gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = "" AndAlso Not gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = "Enter" Then
                                ComboBox1.SelectionLength = 1
                                ComboBox1.Text = gridlist.TextMatrix(Row, oPages.ActiveWarrant.Column)
                                ComboBox1.Left = Left
                                ComboBox1.Top = Top
                                ComboBox1.Width = gridlist.ColumnWidth(oPages.ActiveWarrant.Column)
                                ComboBox1.Font = aFont
                                ComboBox1.Visible = True
                                ComboBox1.Focus()

                            End If
                        End If
                        Exit Sub

                    Else
                        ComboBox_AutoComplete.Visible = False
                        ComboBox_AutoComplete.Visible = False
                        TextBox_Dividend.Visible = False
                        TextBox_RiskFreeRate.Visible = False

                    End If

                Next


            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try


    End Sub

    ''' <summary>
    ''' Divides the width left after the label column equally among the warrant columns, never below
    ''' MinWidthColumn2. Example: width 860, MinWidthColumn1 200 and 4 warrants give Round(25 * 660
    ''' / 100) = 165 per column.
    ''' </summary>
    Private Sub ResizePictureBox()
        Try
            Dim intColumn As Integer = 0

            Dim NewColumnWidth As Long = 0
            ' GetDC runs first so the Graphics matches the current handle.
            GetDC()
            If Loaded = True Then

                Dim TotalWarrant As Integer = oPages.ActivePage.Warrants.Count
                gridlist.ColumnWidth(1) = MinWidthColumn1

                ' With zero warrants the else branch avoids a division by zero and the loop below
                ' does not run; with one warrant, either branch gives that column all of the
                ' remaining width.
                If TotalWarrant > 1 Then 'guard all in one page
                    NewColumnWidth = Round((100 / TotalWarrant) * (PictureBox1.Width - MinWidthColumn1) / 100)
                Else
                    NewColumnWidth = Round((100 * (PictureBox1.Width - MinWidthColumn1)) / 100)
                End If

                For intColumn = 2 To TotalWarrant + 1
                    ' Set new column width

                    If NewColumnWidth < MinWidthColumn2 Then
                        NewColumnWidth = MinWidthColumn2
                    End If

                    gridlist.ColumnWidth(intColumn) = NewColumnWidth

                Next intColumn
            End If

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try

    End Sub

    Private Sub PictureBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Resize

        If Loaded Then
            ' The symbol box is hidden because its position was computed for the old column
            ' layout.
            ComboBox_AutoComplete.Visible = False
            ResizePictureBox()

            GetDC()
            PictureBox1.Refresh()
        End If
    End Sub


    Private Sub ComboBox_AutoComplete_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_AutoComplete.DropDown
        ' Opening the list clears FlagMouseWheel, so a pick from the list counts as a selection.
        FlagMouseWheel = False
    End Sub

    ''' <summary>
    ''' Handles Enter when autocomplete is on. Empty text clears the column; an unknown symbol, or
    ''' the symbol already loaded, only steps back through CheckStepAgain; any other symbol is
    ''' fetched. A True FlagKeyDown means SelectedValueChanged already handled this choice, so this
    ''' Enter is skipped.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox_AutoComplete.KeyDown
        If Not ComboBox_AutoComplete.Visible Then Exit Sub
        If e.KeyCode = Windows.Forms.Keys.Enter AndAlso m_AutoComplete = True AndAlso Not FlagKeyDown Then

            FlagKeyDown = False
            ' The text is upper-cased before the lookup, so it matches only upper-case entries in
            ' the autocomplete source.
            Dim strEn As String = ComboBox_AutoComplete.Text.ToUpper()

            If strEn = "" Then
                ClearGridlist(oPages.ActiveWarrant.Column)
                CheckStepAgain()
                PictureBox1.Refresh()
            ElseIf CheckInAutoComplete(strEn) = False Then
                CheckStepAgain()
            ElseIf Not strEn = "" AndAlso CheckInAutoComplete(strEn) = True _
                AndAlso oPages.ActiveWarrant.Share.ToUpper = strEn.ToUpper Then
                CheckStepAgain()
            Else
                Call GetWebService(strEn)
            End If


            ComboBox_AutoComplete.Text = ""
            ComboBox_AutoComplete.Visible = False

        End If
        FlagKeyDown = False
    End Sub

    ''' <summary>
    ''' The same Enter flow as KeyDown, used when autocomplete is off; errors are swallowed.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBox_AutoComplete.KeyPress
        Try
            If Not ComboBox_AutoComplete.Visible Then Exit Sub
            If Asc(e.KeyChar) = Keys.Enter And Not m_AutoComplete = True Then

                FlagKeyDown = False

                Dim strEn As String = ComboBox_AutoComplete.Text.ToUpper()

                If strEn = "" Then
                    ClearGridlist(oPages.ActiveWarrant.Column)
                    CheckStepAgain()
                    PictureBox1.Refresh()
                ElseIf CheckInAutoComplete(strEn) = False Then
                    CheckStepAgain()
                ElseIf Not strEn = "" AndAlso CheckInAutoComplete(strEn) = True _
                    AndAlso oPages.ActiveWarrant.Share.ToUpper = strEn.ToUpper Then
                    CheckStepAgain()
                Else

                    Call GetWebService(strEn)
                End If


                ComboBox_AutoComplete.Text = ""
                ComboBox_AutoComplete.Visible = False


            End If
            FlagKeyDown = False
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Wheel turns over a closed box can change the selected item and fire SelectedValueChanged,
    ''' and setting FlagMouseWheel makes that handler ignore them. With the list open the flag is
    ''' cleared, so a selection made there still counts.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ComboBox_AutoComplete.MouseWheel
        Try
            If ComboBox_AutoComplete.DroppedDown AndAlso ComboBox_AutoComplete.Visible Then
                FlagMouseWheel = False
            Else
                FlagMouseWheel = True
            End If

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a value picked from the list when autocomplete is on and the change did not come
    ''' from the wheel. It is ignored when the text already equals the column's symbol cell. It sets
    ''' FlagKeyDown first so the following Enter in KeyDown is skipped; an empty pick goes to
    ''' CheckStepAgain, not ClearGridlist.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_AutoComplete.SelectedValueChanged
        Try

            If Not ComboBox_AutoComplete.Visible Then Exit Sub
            If Not gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = ComboBox_AutoComplete.Text AndAlso m_AutoComplete = True AndAlso FlagMouseWheel = False AndAlso ComboBox_AutoComplete.Visible Then

                FlagKeyDown = True
                Dim strEn As String = ComboBox_AutoComplete.Text.ToUpper
                If CheckInAutoComplete(strEn) = False Then
                    CheckStepAgain()
                ElseIf Not strEn = "" AndAlso CheckInAutoComplete(strEn) = True _
                    AndAlso oPages.ActiveWarrant.Share.ToUpper = strEn.ToUpper Then
                    CheckStepAgain()
                Else
                    Call GetWebService(strEn)
                End If

                ComboBox_AutoComplete.Text = ""
                ComboBox_AutoComplete.Visible = False
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Steps ActiveWarrant back one slot, wrapping from the first to the last, which exactly undoes
    ''' OnSpaceBar's advance; after a rejected entry the next space bar reopens the same column.
    ''' Example with 4 warrants: index 2 goes back to index 1, and index 0 goes to index 3. With a
    ''' single warrant it stays put.
    ''' </summary>
    Private Sub CheckStepAgain()
        Try
            Dim index As Integer = oPages.ActivePage.Warrants.IndexOf(oPages.ActiveWarrant)
            If index = 0 Then
                If oPages.ActiveWarrant.Column <= oPages.ActivePage.Warrants.Count Then
                    oPages.ActiveWarrant = oPages.ActivePage.Warrants(oPages.ActivePage.Warrants.Count - 1)
                    Exit Sub
                End If
            Else
                oPages.ActiveWarrant = oPages.ActivePage.Warrants(index - 1)
            End If

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' True only for a non-empty string found as a whole entry in AutoCompleteCustomSource,
    ''' compared case-sensitively. On an error the function ends without Return and so yields False.
    ''' </summary>
    Private Function CheckInAutoComplete(ByVal text As String) As Boolean
        Try
            If Not text = "" Then
                If ComboBox_AutoComplete.AutoCompleteCustomSource.Contains(text) = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads one symbol into the active column; nothing is sent while another request is
    ''' outstanding. The column is cleared and the symbol shown at once, and empty trading days and
    ''' risk-free rate default to 253 and 2.5 before 'symbol;trading;' goes out. The reply handler
    ''' writes into whatever ActiveWarrant is when the reply arrives.
    ''' </summary>
    Private Sub GetWebService(ByVal Symbol As String, Optional ByVal _TradingDay As String = "", Optional ByVal _RiskFreeRate As String = "")
        Try
            If FlagGetWs = False Then Exit Sub
            FlagGetWs = False

            ClearGridlist(oPages.ActiveWarrant.Column)
            gridlist.TextMatrix(ColumnIndex.Share, oPages.ActiveWarrant.Column) = Symbol

            If Loaded = True Then
                PictureBox1.Refresh()
            End If

            If oPages.ActiveWarrant.Trading = "" Then oPages.ActiveWarrant.Trading = "253"
            If oPages.ActiveWarrant.RiskFreeRate = "" Then oPages.ActiveWarrant.RiskFreeRate = "2.5"
            oPages.ActiveWarrant.Share = Symbol

            RaiseEvent StartGetWS(Symbol, "SET")
            WebService.ReturnValueAsync(Keyauth, "032", oPages.ActiveWarrant.Share & ";" & oPages.ActiveWarrant.Trading & ";")

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Parses a single-symbol reply into ActiveWarrant, reading the ';'-separated fields by
    ''' position. Field 0 is the encoded symbol, 1 the expiry, 2 the exercise price, 3
    ''' ConversionRatio, 4 NoWarrant, 5 the last price, 6 Turnover, 7 LastUpdate, 8 the underlying
    ''' price, 9 Volatility, 10 Nu and 11 the previous close. Field 12 is the dividend, 13 and 14
    ''' the ceiling and floor, 15 BoardLot, 16 PrevStkPrice, and 17 to 21 the underlying's details.
    ''' </summary>
    Private Sub WebService_ReturnValueCompleted(ByVal sender As Object, ByVal e As TorneRel.Libraries.WebService.wsRef.ReturnValueCompletedEventArgs) Handles WebService.ReturnValueCompleted
        Dim strResult As String = ""
        Dim strArr() As String = Nothing
        Try
            GetDC()
            strResult = e.Result

            ' An empty result skips parsing, but Finally still reports the slot and ends the
            ' request.
            If strResult <> "" Then
                strArr = Split(strResult, ";")
                With oPages.ActiveWarrant
                    .Share = oEncryptDecrypt.Decode(strArr(0))
                    If Not strArr(1) = "" Then
                        ' Field 1 arrives as 'a/b/c'. ItemOne keeps it reversed as 'c/b/a', and
                        ' ExpirationDate gets 'c-bb-aa' from CheckDateTimeFormat.
                        Dim strDate() As String = strArr(1).Split("/")  'Chg dateformat
                        .ItemOne = strDate(2) & "/" & strDate(1) & "/" & strDate(0)
                        .ExpirationDate = CheckDateTimeFormat(strArr(1))
                    End If
                    ' CDbl runs before the empty check on the next line, so an empty field 2
                    ' throws and the remaining fields are not read; Finally still runs.
                    .StrK = CDbl(strArr(2))
                    If Not strArr(2) = "" Then .StrX = CSng(strArr(2))
                    .ConversionRatio = strArr(3)
                    .ExcercisePrice = .StrX
                    .NoWarrant = strArr(4)
                    .StrW = FormatNumber(strArr(5), 2, True)
                    .LastPrice = FormatNumber(strArr(5), 2, True)
                    .Turnover = strArr(6)

                    .LastUpdate = CheckDateTimeFormat(strArr(7))

                    If Not strArr(8) = "" Then .StrS = CDbl(strArr(8))

                    ' '-' means no volatility and is stored as 0; an empty field leaves Volatility
                    ' unchanged.
                    If strArr(9) = "-" Then
                        .Volatility = 0
                    ElseIf Not strArr(9) = "" Then
                        .Volatility = Math.Round(CDbl(strArr(9)), 4)
                    End If

                    .Nu = (strArr(10))

                    .Prev = strArr(11)
                    ' Change and percent change are derived here: a last price of 1.10 with a
                    ' previous close of 1.00 gives Chg of about 0.1 and PerCentChange of about 10.
                    ' Without a positive previous close, both become '-'.
                    If IsNumeric(.Prev) AndAlso CDbl(.Prev) > 0 Then
                        .Chg = CDbl(.LastPrice) - CDbl(.Prev)
                    Else
                        .Chg = "-"
                    End If
                    If Not IsNumeric(.Chg) Then
                        .PerCentChange = "-"
                    ElseIf IsNumeric(.Chg) AndAlso (CDbl(.Prev) > 0) Then
                        .PerCentChange = (CDbl(.Chg) * 100 / CDbl(.Prev))
                    Else
                        .PerCentChange = 0
                    End If
                    ' Fields 0 to 16 must all be present. A shorter reply throws at the first
                    ' missing index, and the fields after it are skipped.
                    .DividentYield = If(UBound(strArr) >= 12, strArr(12), "-1")
                    .Ceiling = strArr(13)
                    If CDbl(.Ceiling) = 0 Then .Ceiling = 99999
                    .Floor = strArr(14)
                    If CDbl(.Floor) = 0 Then .Floor = -0.01
                    .BoardLot = strArr(15)
                    .PrevStkPrice = strArr(16)

                    ' The underlying fields are optional; the inner Try keeps a reply without them
                    ' from failing the whole parse. Each symbol joins ListOfSymbols only once.
                    Try
                        .under_symbol = oEncryptDecrypt.Decode(strArr(17))
                        .StkCeiling = strArr(18)
                        .StkFloor = strArr(19)
                        .StkChg = strArr(20)
                        .OptionsType = strArr(21)
                        If Not ListOfSymbols.Contains(.Share) Then ListOfSymbols.Add(.Share)
                        If Not ListOfSymbols.Contains(.under_symbol) Then ListOfSymbols.Add(.under_symbol)
                    Catch ex As Exception
                    End Try
                End With


                oPages.ActiveWarrant.Calculate_Bt(Me)
            End If
            PictureBox1.Refresh()
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        Finally
            ' Runs on success, on an empty reply and on failure alike: requests are allowed again,
            ' and the host always gets the four ItemChanged values for the slot and then
            ' LoadComplete.
            FlagGetWs = True
            FlagKeyDown = False
            RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "SymbolList", oPages.ActiveWarrant.Share)
            RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "Dividend", oPages.ActiveWarrant.DividentYield)
            RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "Riskfreerate", oPages.ActiveWarrant.RiskFreeRate)
            RaiseEvent ItemChanged(oPages.ListOfWarrants.IndexOf(oPages.ActivePage), oPages.ActiveWarrant.Column - 2, "Tradingday", oPages.ActiveWarrant.Trading)
            RaiseEvent LoadComplete(oPages.ActiveWarrant.Share, "SET")
        End Try
    End Sub
    ''' <summary>
    ''' Turns 'd/m/y' or 'd/m/y time' into 'y-mm-dd' or 'y-mm-dd time', padding a one-digit day or
    ''' month; for example '5/3/Y 10:15' becomes 'Y-03-05 10:15'. Day and month are compared with 10
    ''' as numbers, so a non-numeric part throws, and any error returns ''.
    ''' </summary>
    Private Function CheckDateTimeFormat(ByVal strTime As String) As String
        Dim strDateTime As String = ""

        Try
            Dim arr0() As String = Nothing
            Dim arr As String() = Nothing
            Dim dd, mm, yy As String
            If InStr(strTime, " ") > 0 Then
                arr0 = strTime.Split(" ")
                arr = arr0(0).Split("/")
            Else
                arr = strTime.Split("/")

            End If
            yy = arr(2)
            mm = arr(1)
            dd = arr(0)
            If mm < 10 Then
                If mm.Length < 2 Then mm = "0" & mm
            End If

            If dd < 10 Then
                If dd.Length < 2 Then dd = "0" & dd
            End If
            If InStr(strTime, " ") > 0 Then
                strDateTime = yy & "-" & mm & "-" & dd & " " & arr0(1)
            Else
                strDateTime = yy & "-" & mm & "-" & dd
            End If

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
        Return strDateTime
    End Function
    Public Sub SendErrorMsgToMainApp(ByVal strMethodName As String, ByVal strErrorMsg As String)
        RaiseEvent SendErrorMsg(strMethodName, strErrorMsg)
    End Sub
    ''' <summary>
    ''' Enter commits the value only when the text is numeric; otherwise the box stays open. A
    ''' changed value is recalculated at once.
    ''' </summary>
    Private Sub TextBox_Dividend_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Dividend.KeyPress
        Try
            If IsNumeric(TextBox_Dividend.Text) = True AndAlso Asc(e.KeyChar) = Keys.Enter Then
                If oPages.ActiveWarrant.DividentYield <> TextBox_Dividend.Text Then
                    oPages.ActiveWarrant.DividentYield = TextBox_Dividend.Text
                    oPages.ActiveWarrant.Calculate_Bt(Me)
                End If
                TextBox_Dividend.Visible = False
                PictureBox1.Refresh()
            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the dividend box: only numeric text is committed on Enter, and only a changed
    ''' value triggers Calculate_Bt.
    ''' </summary>
    Private Sub TextBox_RiskFreeRate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_RiskFreeRate.KeyPress

        Try
            If IsNumeric(TextBox_RiskFreeRate.Text) = True AndAlso Asc(e.KeyChar) = Keys.Enter Then
                If oPages.ActiveWarrant.RiskFreeRate <> TextBox_RiskFreeRate.Text Then
                    oPages.ActiveWarrant.RiskFreeRate = TextBox_RiskFreeRate.Text
                    oPages.ActiveWarrant.Calculate_Bt(Me)
                End If

                PictureBox1.Refresh()
                TextBox_RiskFreeRate.Visible = False
            End If
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub



    ''' <summary>
    ''' A new trading-day value is stored on the warrant and then fetched again through GetDividend,
    ''' whose reply refreshes the column and reports the slot. The value stays on the warrant even
    ''' if GetDividend finds a request outstanding and sends nothing.
    ''' </summary>
    Private Sub ComboBox1_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.DropDownClosed
        Try
            If Not oPages.ActiveWarrant.Trading = ComboBox1.Text Then
                oPages.ActiveWarrant.Trading = ComboBox1.Text
                GetDividend(oPages.ActiveWarrant.Share, oPages.ActiveWarrant.Trading, oPages.ActiveWarrant.DividentYield)
            End If
            PictureBox1.Refresh()
            ComboBox1.Visible = False
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same guard and reply path as GetWebService, but the request also carries the current
    ''' dividend: 'symbol;trading;dividend'.
    ''' </summary>
    Private Sub GetDividend(ByVal Symbol As String, ByVal TradingDay As String, ByVal Dividend As String)
        Try
            If FlagGetWs = False Then Exit Sub
            FlagGetWs = False
            RaiseEvent StartGetWS(Symbol, "SET")
            WebService.ReturnValueAsync(Keyauth, "032", Symbol & ";" & TradingDay & ";" & Dividend & "")

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Parses the batch reply sent by LoadWebService. Group j of the '|'-separated result belongs
    ''' to warrant j of the page active when the reply arrives, matching the slot order
    ''' LoadSymbolList used, and empty groups are skipped. Fields follow the single-symbol layout,
    ''' except that StrW keeps the raw text and ceilings and floors are stored as received.
    ''' </summary>
    Private Sub WebServiceStart_ReturnValueCompleted(sender As Object, e As TorneRel.Libraries.WebService.wsRef.ReturnValueCompletedEventArgs) Handles WebServiceStart.ReturnValueCompleted
        Dim strResult As String = ""
        Dim strArr() As String = Nothing

        Dim strGroups() As String = Nothing
        GetDC()
        Try
            strResult = e.Result
            strGroups = strResult.Split("|")
            For j As Integer = 0 To strGroups.Length - 1
                If Not strGroups(j) = "" Then

                    strArr = Split(strGroups(j), ";")
                    oPages.ActiveWarrant = oPages.ActivePage.Warrants(j)
                    With oPages.ActiveWarrant
                        .Share = oEncryptDecrypt.Decode(strArr(0))
                        If Not strArr(1) = "" Then
                            Dim strDate() As String = strArr(1).Split("/")  'Chg dateformat
                            .ItemOne = strDate(2) & "/" & strDate(1) & "/" & strDate(0)
                            .ExpirationDate = CheckDateTimeFormat(strArr(1))
                        End If
                        .StrK = CDbl(strArr(2))
                        If Not strArr(2) = "" Then .StrX = CSng(strArr(2))
                        .ConversionRatio = strArr(3)
                        .ExcercisePrice = .StrX
                        .NoWarrant = strArr(4)

                        .StrW = strArr(5)
                        .LastPrice = FormatNumber(strArr(5), 2, True)
                        .Turnover = strArr(6)
                        .LastUpdate = CheckDateTimeFormat(strArr(7))

                        If Not strArr(8) = "" Then .StrS = CDbl(strArr(8))
                        If strArr(9) = "-" Then
                            .Volatility = 0
                        ElseIf Not strArr(9) = "" Then
                            .Volatility = Math.Round(CDbl(strArr(9)), 4)
                        End If
                        .Nu = (strArr(10))

                        .Prev = strArr(11)
                        If IsNumeric(.Prev) AndAlso CDbl(.Prev) > 0 Then
                            .Chg = CDbl(.LastPrice) - CDbl(.Prev)
                        Else
                            .Chg = "-"
                        End If
                        If Not IsNumeric(.Chg) Then
                            .PerCentChange = "-"
                        ElseIf IsNumeric(.Chg) AndAlso (CDbl(.Prev) > 0) Then
                            .PerCentChange = (CDbl(.Chg) * 100) / CDbl(.Prev)
                        Else
                            .PerCentChange = 0
                        End If
                        .DividentYield = If(UBound(strArr) >= 12, strArr(12), "-1")
                        .Ceiling = strArr(13)
                        .Floor = strArr(14)
                        .BoardLot = strArr(15)
                        .PrevStkPrice = strArr(16)

                        Try
                            .under_symbol = oEncryptDecrypt.Decode(strArr(17))
                            .StkCeiling = strArr(18)
                            .StkFloor = strArr(19)
                            .StkChg = strArr(20)
                            .OptionsType = strArr(21)
                            If Not ListOfSymbols.Contains(.Share) Then ListOfSymbols.Add(.Share)
                            If Not ListOfSymbols.Contains(.under_symbol) Then ListOfSymbols.Add(.under_symbol)
                        Catch ex As Exception
                        End Try


                    End With

                    oPages.ActiveWarrant.Calculate_Bt(Me)
                End If

            Next


            ' Restores the 'Enter' prompt in symbol cells that stayed empty after the batch.
            SetEnterHeader()
            PictureBox1.Refresh()

            ' Each 'page;slot' entry recorded by LoadSymbolList is reported to the host with empty
            ' values, so the host drops the rejected symbol. The page number is the one recorded
            ' at load time and need not be the active page.
            If FlagRemove Then
                If Not strRemoveSymbol = "" Then
                    Dim strSlots() As String = Nothing
                    Dim strSlot() As String = Nothing

                    strSlots = Split(strRemoveSymbol, "|")
                    For index As Single = 0 To strSlots.Length - 1
                        strSlot = Split(strSlots(index), ";")
                        RaiseEvent ItemChanged(CInt(strSlot(0)), CSng(strSlot(1)), "SymbolList", "")
                        RaiseEvent ItemChanged(CInt(strSlot(0)), CSng(strSlot(1)), "Dividend", "")
                        RaiseEvent ItemChanged(CInt(strSlot(0)), CSng(strSlot(1)), "Riskfreerate", "")
                        RaiseEvent ItemChanged(CInt(strSlot(0)), CSng(strSlot(1)), "Tradingday", "")

                    Next

                End If
                FlagRemove = False
                strRemoveSymbol = ""
            End If

        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        Finally
            ' Always re-enables requests and tells the host, with empty arguments, that the batch
            ' has finished.
            FlagGetWs = True
            RaiseEvent LoadComplete("", "")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default cursor that gridlist_MouseOver set to a hand over a populated
    ''' last-price cell.
    ''' </summary>
    Private Sub gridlist_MouseLeave(Row As Long, Col As Long) Handles gridlist.MouseLeave
        Try

            If FlagGetWs = False Then Exit Sub

            RaiseEvent MouseLeaveColumn(False)
            If Row = ColumnIndex.LastPrice AndAlso Col > 1 Then

                If Not gridlist.TextMatrix(Row, Col) = "" AndAlso Not gridlist.TextMatrix(Row, Col) = "Enter" Then
                    PictureBox1.Cursor = Cursors.Default
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
    '**Drag Symbol from other control**
    Private Sub GetWsFromDragSymbol(ByVal Row As Integer, ByVal Col As Integer)


        ' Applies a symbol handed in through SymbolList at the hovered cell. Over the label column
        ' the symbol is dropped. Over a warrant column that column becomes active, and the symbol
        ' is fetched if the autocomplete source knows it; otherwise CheckStepAgain steps back.
        ' Unlike the key handlers, this path does not upper-case the text.
        Try

            If FlagGetWs = True Then
                If Not Col = 1 AndAlso Not strSymbolList = "" Then
                    oPages.ActiveWarrant = oPages.ActivePage.Warrants(Col - 2)
                    oPages.ActiveWarrant.Column = Col
                End If
                If Col = 1 Then
                    strSymbolList = ""
                    Exit Sub
                ElseIf Not strSymbolList = "" Then
                    If CheckInAutoComplete(strSymbolList) = False Then
                        CheckStepAgain()
                    Else
                        Call GetWebService(strSymbolList)
                    End If

                End If
            End If
            strSymbolList = ""
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' A pending dragged symbol is applied at the first cell the pointer crosses. Non-numeric cell
    ''' text is passed to the host through MouseOverColumn, and a populated last-price cell shows a
    ''' hand cursor.
    ''' </summary>
    Private Sub gridlist_MouseOver(Row As Long, Col As Long, x As Single, y As Single) Handles gridlist.MouseOver
        Try
            If FlagGetWs = False Then Exit Sub
            If Not strSymbolList = "" Then

                Call GetWsFromDragSymbol(Row, Col)
            End If
            If Not gridlist.TextMatrix(Row, Col) = "" AndAlso Not IsNumeric(gridlist.TextMatrix(Row, Col)) Then
                RaiseEvent MouseOverColumn(gridlist.TextMatrix(Row, Col))
            End If
            If Row = ColumnIndex.LastPrice AndAlso Col > 1 Then
                If Not gridlist.TextMatrix(Row, Col) = "" AndAlso Not gridlist.TextMatrix(Row, Col) = "Enter" Then
                    PictureBox1.Cursor = Cursors.Hand
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Enabled follows visibility, so the hidden box takes no keyboard input.
    ''' </summary>
    Private Sub ComboBox_AutoComplete_VisibleChanged(sender As Object, e As System.EventArgs) Handles ComboBox_AutoComplete.VisibleChanged
        If ComboBox_AutoComplete.Visible = False Then
            ComboBox_AutoComplete.Enabled = False
        Else
            ComboBox_AutoComplete.Enabled = True
        End If

    End Sub

    Private Sub wcWarrant_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Try
            ' Forwards wheel scrolling to the grid.
            If Not gridlist Is Nothing Then gridlist.OnMouseWheel(sender, e)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' One-shot repaint timer started by DataIn, RefreshBgColor and RefreshFontColor; stopping it
    ''' here means a burst of starts ends in a single refresh.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Try
            PictureBox1.Refresh()
            Timer1.Stop()
        Catch ex As Exception
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns this instance to wcMainAppRef once the designer controls exist.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        wcMainAppRef = Me
    End Sub

    ''' <summary>
    ''' Two clients on one endpoint (see URL), so single-symbol replies and batch replies reach
    ''' different handlers.
    ''' </summary>
    Public WithEvents WebService As New TorneRel.Libraries.WebService.wsRef.Service
    Public WithEvents WebServiceStart As New TorneRel.Libraries.WebService.wsRef.Service
    Public WithEvents gridlist As New TorneRel.Libraries.StockGridView.StockGridList
    ''' <summary>
    ''' 'page;slot' entries joined by '|', collected by LoadSymbolList and emptied once
    ''' WebServiceStart_ReturnValueCompleted has reported them.
    ''' </summary>
    Dim strRemoveSymbol As String = Nothing
    Dim FlagRemove As Boolean = False
    ''' <summary>
    ''' Batch request text built by LoadSymbolList: 'symbol;trading;dividend' per slot, with '|'
    ''' between slots.
    ''' </summary>
    Dim WarrantSymbol As String = ""
    ''' <summary>
    ''' Parser reused by every DataIn call; it holds the current message while the warrant loops
    ''' run.
    ''' </summary>
    Dim oMsg As New TorneRel.Libraries.BroadcastMsg.Message
    ''' <summary>
    ''' Decodes the symbol fields in web-service replies.
    ''' </summary>
    Dim oEncryptDecrypt As New TorneRel.Libraries.EncryptCharacter.EncryptCharacter
End Class
