' Holds one warrant's quote data and model inputs, mostly as text. It derives valuation figures
' through a libWarrant instance and writes them into one column of a wcWarrant grid. Calculate_Bt
' is the main path: it normalises the wcWarrant's DateNow, computes the period and model outputs
' into this object's properties, then writes every cell, may start flash timers, and applies the
' grid colours. ShowData only rewrites the cells from the current property values, and both call
' RefreshVolume for the turnover cell. Many getters return text reformatted as "#,##0.00", and
' later code parses that text back with CDbl, relying on the en-US culture the constructor sets on
' the creating thread.
Imports System.Globalization
Public Class Warrant


    Private _Share As String = ""
    Private _LastUpdate As String
    Private _Prev As String = "0.00"
    Private _Chg As String = "0.00"
    Private _LastPrice As String = "0.00"
    Private _PerCentChange As String = "0.00"
    Private _LastStkPrice As String = "0.00"
    ''' <summary>
    ''' These Object fields hold whatever the String setters receive and start as Nothing. VB string
    ''' comparison treats Nothing as equal to "", so checks such as ConversionRatio &lt;&gt; "" in
    ''' Calculate_Bt see an unset value as empty.
    ''' </summary>
    Private _ExpirationDate As Object
    Private _ConversionRatio As Object
    Private _ExcercisePrice As String = "0.00"
    Private _Period As Single
    Private _DividentYield As String
    Private _RiskFreeRate As String
    Private _Trading As String
    Private _Volatility As Single
    Private _BlackScholes As Object
    Private _AllInPremium As Object
    Private _PremiumOnBS As Object
    Private _GearingRatio As Object
    Private _Delta As Object
    Private _DeltaElasticity As Object
    Private _Turnover As Object
    Private _NoWarrant As Object
    Private _DiscountPremium As Double
    Private _InOutMoney As String
    ''' <summary>
    ''' The grid column this warrant occupies; every TextMatrix write pairs a ColumnIndex value with
    ''' it.
    ''' </summary>
    Private _Column As Integer
    Private _Ceiling As String = "99,999"
    Private _Floor As String = "-0.001"
    Private _StkCeiling As String = "99,999"
    Private _StkFloor As String = "-0.001"
    Private _StkChg As String = "0.00"
    Private _BoardLot As Integer = 1
    ''' <summary>
    ''' The field is a Double, initialised from the string "0.00" and exposed through a String
    ''' property, so conversion happens implicitly in both directions.
    ''' </summary>
    Private _PrevStkPrice As Double = "0.00"
    Private _OptionsType As String = "N"
    Private _StrX As Single
    Private _StrW As String
    Private _StrS As Single
    Private _Ssq As Single
    Private _Nu As Double
    Private _StrQ As Single
    Private _StrK As Double
    ''' <summary>
    ''' Calculate_Bt reads this as a date and uses it as the end date for Period; when it is empty,
    ''' Calculate_Bt stops before any calculation or grid write.
    ''' </summary>
    Private _ItemOne As String
    ''' <summary>
    ''' When a caller sets this, the next Calculate_Bt compares the old LastPrice and LastStkPrice
    ''' cells with the new values and may start a flash; Calculate_Bt clears it after the LastPrice
    ''' and PerCentChange writes.
    ''' </summary>
    Public FlagPassDataIn As Boolean
    ''' <summary>
    ''' Calculate_Bt clears this only as its last step, so an early exit on an empty ItemOne or a
    ''' caught exception leaves it set.
    ''' </summary>
    Public doUpdateDataIn As Boolean
    Private _PerDiscountPremium As Double
    Public under_symbol As String = ""

    ''' <summary>
    ''' One instance per Warrant, reused by every pricing call in Calculate_Bt, including the
    ''' argument-less GetDelta.
    ''' </summary>
    Private libWarrant As New TorneRel.Libraries.Warrant.libWarrant

    Public Property OptionsType() As String
        Get
            Return _OptionsType
        End Get
        Set(ByVal Value As String)
            _OptionsType = Value
        End Set
    End Property

    Public Property PerDiscountPremium() As Double
        Get
            Return _PerDiscountPremium
        End Get
        Set(ByVal Value As Double)
            _PerDiscountPremium = Value
        End Set
    End Property


#Region "Property"
    Public Property PrevStkPrice() As String
        Get
            Return _PrevStkPrice
        End Get
        Set(ByVal Value As String)
            _PrevStkPrice = Value
        End Set
    End Property
    Public Property ItemOne() As String
        Get
            Return _ItemOne
        End Get
        Set(ByVal Value As String)
            _ItemOne = Value
        End Set
    End Property

    Public Property BoardLot() As Integer
        Get
            Return _BoardLot
        End Get
        Set(ByVal Value As Integer)
            _BoardLot = Value
        End Set
    End Property
    Public Property Share() As String
        Get
            Return _Share
        End Get
        Set(ByVal Value As String)
            _Share = Value
        End Set
    End Property
    ''' <summary>
    ''' Numeric text comes back grouped to two decimals, for example "1234.5" as "1,234.50"; other
    ''' text is returned unchanged.
    ''' </summary>
    Public Property Chg() As String
        Get
            If IsNumeric(_Chg) = True Then
                Return Format(CDbl(_Chg), "#,##0.00")
            End If
            Return _Chg
        End Get
        Set(ByVal Value As String)
            _Chg = Value
        End Set
    End Property
    Public Property LastUpdate() As String
        Get
            Return _LastUpdate
        End Get
        Set(ByVal Value As String)
            _LastUpdate = Value
        End Set
    End Property
    Public Property Prev() As String
        Get
            If IsNumeric(_Prev) = True Then
                Return Format(CDbl(_Prev), "#,##0.00")
            End If
            Return _Prev
        End Get
        Set(ByVal Value As String)
            _Prev = Value
        End Set
    End Property
    Public Property LastPrice() As String
        Get
            If IsNumeric(_LastPrice) = True Then
                Return Format(CDbl(_LastPrice), "#,##0.00")
            End If
            Return _LastPrice
        End Get
        Set(ByVal Value As String)
            _LastPrice = Value
        End Set
    End Property
    Public Property PerCentChange() As String
        Get
            If IsNumeric(_PerCentChange) = True Then
                Return Format(CDbl(_PerCentChange), "#,##0.00")
            End If
            Return _PerCentChange
        End Get
        Set(ByVal Value As String)
            _PerCentChange = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter formats the stored text to two decimals and converts it back to Double, so reads
    ''' are rounded, for example 12.345 is read as 12.35 under round-half-even. The setter stores
    ''' the Double as text.
    ''' </summary>
    Public Property LastStkPrice() As Double
        Get
            If IsNumeric(_LastStkPrice) = True Then
                Return Format(CDbl(_LastStkPrice), "#,##0.00")
            End If
            Return _LastStkPrice
        End Get
        Set(ByVal Value As Double)
            _LastStkPrice = Value
        End Set
    End Property
    Public Property ExpirationDate() As String
        Get
            Return _ExpirationDate
        End Get
        Set(ByVal Value As String)
            _ExpirationDate = Value
        End Set
    End Property
    Public Property ConversionRatio() As String
        Get
            Return _ConversionRatio
        End Get
        Set(ByVal Value As String)
            _ConversionRatio = Value
        End Set
    End Property
    ''' <summary>
    ''' Decimals are padded only up to two places, never trimmed. "10" becomes "10.00" and "2.5"
    ''' becomes "2.50", while "0.125" or "1234.50" come back exactly as stored, with no thousands
    ''' grouping.
    ''' </summary>
    Public Property ExcercisePrice() As String
        Get
            If IsNumeric(_ExcercisePrice) Then
                If _ExcercisePrice.Contains(".") Then
                    If _ExcercisePrice.Split(".")(1).Length = 1 Then
                        Return Format(CDbl(_ExcercisePrice), "#,##0.00")
                    Else
                        Return _ExcercisePrice
                    End If
                Else
                    Return Format(CDbl(_ExcercisePrice), "#,##0.00")
                End If
            End If
            Return _ExcercisePrice
        End Get
        Set(ByVal Value As String)
            _ExcercisePrice = Value
        End Set
    End Property
    Public Property Period() As Single
        Get
            Return _Period
        End Get
        Set(ByVal Value As Single)
            _Period = Value
        End Set
    End Property
    Public Property DividentYield() As String
        Get
            Return _DividentYield
        End Get
        Set(ByVal Value As String)
            _DividentYield = Value
        End Set
    End Property
    Public Property RiskFreeRate() As String
        Get
            Return _RiskFreeRate
        End Get
        Set(ByVal Value As String)
            _RiskFreeRate = Value
        End Set
    End Property
    Public Property Trading() As String
        Get
            Return _Trading
        End Get
        Set(ByVal Value As String)
            _Trading = Value
        End Set
    End Property
    ''' <summary>
    ''' A Single is always numeric, so the getter always formats to two decimals and converts back.
    ''' A stored 27.416 is read as 27.42.
    ''' </summary>
    Public Property Volatility() As Single
        Get
            If IsNumeric(_Volatility) = True Then
                Return Format(CDbl(_Volatility), "#,##0.00")
            End If
            Return _Volatility
        End Get
        Set(ByVal Value As Single)
            _Volatility = Value
        End Set
    End Property
    Public Property BlackScholes() As String
        Get
            Return _BlackScholes
        End Get
        Set(ByVal Value As String)
            _BlackScholes = Value
        End Set
    End Property
    Public Property AllInPremium() As String
        Get
            Return _AllInPremium
        End Get
        Set(ByVal Value As String)
            _AllInPremium = Value
        End Set
    End Property
    Public Property PremiumOnBS() As String
        Get
            Return _PremiumOnBS
        End Get
        Set(ByVal Value As String)
            _PremiumOnBS = Value
        End Set
    End Property
    Public Property GearingRatio() As String
        Get
            Return _GearingRatio
        End Get
        Set(ByVal Value As String)
            _GearingRatio = Value
        End Set
    End Property
    Public Property Delta() As String
        Get
            Return _Delta
        End Get
        Set(ByVal Value As String)
            _Delta = Value
        End Set
    End Property
    Public Property DeltaElasticity() As String
        Get
            Return _DeltaElasticity
        End Get
        Set(ByVal Value As String)
            _DeltaElasticity = Value
        End Set
    End Property
    Public Property Turnover() As String
        Get
            Return _Turnover
        End Get
        Set(ByVal Value As String)
            _Turnover = Value
        End Set
    End Property
    Public Property NoWarrant() As String
        Get
            Return _NoWarrant
        End Get
        Set(ByVal Value As String)
            _NoWarrant = Value
        End Set
    End Property
    Public Property DiscountPremium() As Double
        Get
            Return _DiscountPremium
        End Get
        Set(ByVal Value As Double)
            _DiscountPremium = Value
        End Set
    End Property
    Public Property InOutMoney() As String
        Get
            Return _InOutMoney
        End Get
        Set(ByVal Value As String)
            _InOutMoney = Value
        End Set
    End Property
    Public Property Column() As Integer
        Get
            Return _Column
        End Get
        Set(ByVal Value As Integer)
            _Column = Value
        End Set
    End Property
    Public Property Ceiling() As String
        Get
            If IsNumeric(_Ceiling) = True Then
                Return Format(CDbl(_Ceiling), "#,##0.00")
            End If
            Return _Ceiling
        End Get
        Set(ByVal Value As String)
            _Ceiling = Value
        End Set
    End Property
    Public Property Floor() As String
        Get
            If IsNumeric(_Floor) = True Then
                Return Format(CDbl(_Floor), "#,##0.00")
            End If
            Return _Floor
        End Get
        Set(ByVal Value As String)
            _Floor = Value
        End Set
    End Property
    Public Property StkCeiling() As String
        Get
            If IsNumeric(_StkCeiling) = True Then
                Return Format(CDbl(_StkCeiling), "#,##0.00")
            End If
            Return _StkCeiling
        End Get
        Set(ByVal Value As String)
            _StkCeiling = Value
        End Set
    End Property
    Public Property StkFloor() As String
        Get
            If IsNumeric(_StkFloor) = True Then
                Return Format(CDbl(_StkFloor), "#,##0.00")
            End If
            Return _StkFloor
        End Get
        Set(ByVal Value As String)
            _StkFloor = Value
        End Set
    End Property
    Public Property StkChg() As String
        Get
            If IsNumeric(_StkChg) = True Then
                Return Format(CDbl(_StkChg), "#,##0.00")
            End If
            Return _StkChg
        End Get
        Set(ByVal Value As String)
            _StkChg = Value
        End Set
    End Property
#End Region

#Region "CalculateVariable"
    Public Property StrX() As Single
        Get
            Return _StrX
        End Get
        Set(ByVal Value As Single)
            _StrX = Value
        End Set
    End Property
    ''' <summary>
    ''' Although this is text, Calculate_Bt compares it with 0 numerically and passes it to the
    ''' premium and gearing calls.
    ''' </summary>
    Public Property StrW() As String
        Get
            Return _StrW
        End Get
        Set(ByVal Value As String)
            _StrW = Value
        End Set
    End Property
    Public Property StrS() As Single
        Get
            Return _StrS
        End Get
        Set(ByVal Value As Single)
            _StrS = Value
        End Set
    End Property
    ''' <summary>
    ''' Calculate_Bt overwrites this from Volatility on every run, so a value set by a caller does
    ''' not survive a recalculation.
    ''' </summary>
    Public Property Ssq() As Single
        Get
            Return _Ssq
        End Get
        Set(ByVal Value As Single)
            _Ssq = Value
        End Set
    End Property
    Public Property Nu() As Double
        Get
            Return _Nu
        End Get
        Set(ByVal Value As Double)
            _Nu = Value
        End Set
    End Property
    Public Property StrK() As Double
        Get
            Return _StrK
        End Get
        Set(ByVal Value As Double)
            _StrK = Value
        End Set
    End Property
#End Region

#Region "ShowData"
    ''' <summary>
    ''' Writes the current property values into War's grid without computing anything. Unlike
    ''' Calculate_Bt, it does not pass values through ChkVal, so a non-numeric value makes CDbl
    ''' throw. The exception is reported, and the cells after it keep their old text.
    ''' </summary>
    Public Sub ShowData(ByVal War As wcWarrant)
        Try
            With War
                .gridlist.TextMatrix(ColumnIndex.Share, Column) = Share

                If IsDate(LastUpdate) = True Then
                    .gridlist.TextMatrix(ColumnIndex.LastUpdate, Column) = CDate(LastUpdate).ToString("dd/MM/yy HH:mm:ss")
                Else
                    .gridlist.TextMatrix(ColumnIndex.LastUpdate, Column) = LastUpdate
                End If
                .gridlist.TextMatrix(ColumnIndex.ClosePrice, Column) = Format(CDbl(Prev), "#,##0.00")
                .gridlist.TextMatrix(ColumnIndex.LastPrice, Column) = FormatNumber(LastPrice, 2, , , )

                ' A zero previous close makes the percentage meaningless, so "N/A" is shown
                ' instead of the stored value.
                If CDbl(Prev) = 0 Then
                    .gridlist.TextMatrix(ColumnIndex.PerCentChange, Column) = "N/A"
                Else
                    If IsNumeric(PerCentChange) Then
                        .gridlist.TextMatrix(ColumnIndex.PerCentChange, Column) = Format(CDbl(PerCentChange), "#,##0.00")
                    Else
                        .gridlist.TextMatrix(ColumnIndex.PerCentChange, Column) = PerCentChange
                    End If
                End If
                .gridlist.FormatStringMatrix(ColumnIndex.LastStkPrice, Column) = "#,##0.00"
                .gridlist.TextMatrix(ColumnIndex.LastStkPrice, Column) = Format(CDbl(LastStkPrice), "#,##0.00")

                If IsDate(ExpirationDate) Then
                    .gridlist.TextMatrix(ColumnIndex.ExpirationDate, Column) = CDate(ExpirationDate).ToString("dd/MM/yy")
                Else
                    .gridlist.TextMatrix(ColumnIndex.ExpirationDate, Column) = ExpirationDate
                End If
                .gridlist.TextMatrix(ColumnIndex.ConversionRatio, Column) = FormatNumber(ConversionRatio, 4, , , )
                .gridlist.TextMatrix(ColumnIndex.ExcercisePrice, Column) = ExcercisePrice
                .gridlist.TextMatrix(ColumnIndex.Period, Column) = CDbl(Period).ToString("0.00")
                .gridlist.TextMatrix(ColumnIndex.DividentYield, Column) = FormatNumber(DividentYield, 2, , , )
                .gridlist.TextMatrix(ColumnIndex.RiskFreeRate, Column) = FormatNumber(RiskFreeRate, 2, , , )
                .gridlist.TextMatrix(ColumnIndex.Trading, Column) = Trading
                .gridlist.TextMatrix(ColumnIndex.Volatility, Column) = Format(CDbl(Volatility), "#,##0.00") & "%"
                .gridlist.TextMatrix(ColumnIndex.BlackScholes, Column) = BlackScholes
                .gridlist.TextMatrix(ColumnIndex.AllInPremium, Column) = Format(CDbl(AllInPremium), "#,##0.00")
                .gridlist.TextMatrix(ColumnIndex.PremiumOnBS, Column) = Format(CDbl(PremiumOnBS), "#,##0.00")
                .gridlist.TextMatrix(ColumnIndex.GearingRatio, Column) = FormatNumber(GearingRatio, 2, , , )
                .gridlist.TextMatrix(ColumnIndex.Delta, Column) = Format(CDbl(Delta), "#,##0.0000")
                .gridlist.TextMatrix(ColumnIndex.DeltaElasticity, Column) = Format(CDbl(DeltaElasticity), "#,##0.0000")
                ' Turnover is written by RefreshVolume, which changes the cell only when Turnover
                ' is non-empty.
                RefreshVolume(War)
                .gridlist.TextMatrix(ColumnIndex.NoWarrant, Column) = CDbl(NoWarrant).ToString("#,##0")
                ' The sign selects the label and the magnitude is shown. For example, 3.5 shows
                ' "(D) 3.50", while -0.5 and 0 both show as "(P)".
                If DiscountPremium > 0.0 Then
                    .gridlist.TextMatrix(ColumnIndex.DiscountPremium, Column) = "(D) " & FormatNumber(Math.Abs(DiscountPremium), 2, , , )
                Else
                    .gridlist.TextMatrix(ColumnIndex.DiscountPremium, Column) = "(P) " & FormatNumber(Math.Abs(DiscountPremium), 2, , , )
                End If
                .gridlist.TextMatrix(ColumnIndex.PerDiscountPremium, Column) = FormatNumber(Math.Abs(PerDiscountPremium), 2, , , )
                .gridlist.TextMatrix(ColumnIndex.InOutMoney, Column) = InOutMoney


            End With
        Catch ex As Exception
            ' Exceptions are caught and reported along with the declaring type and the method
            ' signature, so callers never see them.
            DetectErrorMsg(Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString + ", " + Reflection.MethodInfo.GetCurrentMethod.ToString(), ex)
        End Try
    End Sub
#End Region

#Region "Calculate_Bt"
    ''' <summary>
    ''' The flow is: normalise wcWar.DateNow, derive Ssq, Period and the model outputs into this
    ''' object's properties, then write all cells and colours. Inputs the caller must set include
    ''' StrS (stock price), StrK, StrW, Volatility (percent), RiskFreeRate, DividentYield,
    ''' ConversionRatio, ExcercisePrice, ItemOne and Column.
    ''' </summary>
    Public Sub Calculate_Bt(ByRef wcWar As wcWarrant)
        Try
            Dim Bt As Double
            If Prev <> "" Then
                FormatNumber(Prev, 2, , , )
            End If
            If LastPrice <> "" Then
                FormatNumber(LastPrice, 4, , , )
            End If

            ' Volatility is a percentage, so it is scaled to a fraction and squared; a volatility
            ' of 30 gives 0.3² = 0.09.
            Ssq = CSng((Volatility / 100) ^ 2)
            'ssq  = จะได้ค่ารูปแบบ ex. 0.0751501
            LastStkPrice = Format(StrS, "0.00")
            ' When _booBudistDate is False, years of 2540 and above are taken as Buddhist Era and
            ' reduced by 543, so 2553-04-01 becomes "2010-4-1". Lower years are kept. In both
            ' cases the time is dropped and month and day are not zero-padded.
            If _booBudistDate = False Then
                If CDate(wcWar.DateNow).Year < 2540 Then
                    wcWar.DateNow = CDate(wcWar.DateNow).Year & "-" & CDate(wcWar.DateNow).Month & "-" & CDate(wcWar.DateNow).Day
                Else
                    wcWar.DateNow = CDate(wcWar.DateNow).Year - 543 & "-" & CDate(wcWar.DateNow).Month & "-" & CDate(wcWar.DateNow).Day
                End If
            Else
                Dim dtParseDate As New DateTime
                Dim strDateNow = wcWar.DateNow
                Dim sGetformatTime As String = ""

                ' The exact parse format follows the separators present: both "-" and ":" mean
                ' date and time, only "-" means date only, and anything else is parsed as a time,
                ' which takes the current date.
                If InStr(strDateNow, "-", CompareMethod.Text) > 0 AndAlso _
                    InStr(strDateNow, ":", CompareMethod.Text) > 0 Then
                    sGetformatTime = "yyyy-MM-dd HH:mm:ss"
                ElseIf InStr(strDateNow, "-", CompareMethod.Text) > 0 AndAlso _
                       InStr(strDateNow, ":", CompareMethod.Text) = 0 Then
                    sGetformatTime = "yyyy-MM-dd"
                Else
                    sGetformatTime = "HH:mm:ss"
                End If
                ' When the parse fails, DateNow is left as it was and is used unchanged for the
                ' period calculation.
                If DateTime.TryParseExact(strDateNow, sGetformatTime, _
                    CultureInfo.InvariantCulture, DateTimeStyles.None, dtParseDate) Then
                    wcWar.DateNow = dtParseDate.ToString("yyyy-MM-dd HH:mm:ss", oGlobalCulture)
                End If
            End If

            If ItemOne = "" Then : Exit Sub : End If
            ' If the library call throws, the period falls back to whole days divided by 365,
            ' rounded to two places. For example, 73 days gives 0.2.
            Try
                Period = libWarrant.GetPeriodYears(wcWar.DateNow, CDate(ItemOne).ToString("yyyy-MM-dd"))
            Catch ex As Exception
                Period = Math.Round(DateDiff(DateInterval.Day, _
                                            CDate(wcWar.DateNow), _
                                            CDate(CDate(ItemOne).ToString("yyyy-MM-dd"))) / 365, 2)
            End Try

            Dim nWarType As Byte   'Warrant is W:1 C:2
            ' "-W" is tested first, so a name containing both markers is priced as type 1. Names
            ' with neither marker also default to type 1.
            If InStr(Share, "-W") > 0 Then
                nWarType = 1
            ElseIf InStr(Share, "-C") > 0 Then
                nWarType = 2
            Else
                nWarType = 1
            End If
            'Original BlackScholes
            Try
                ' Type 1 also passes NoWarrant, Nu and ConversionRatio, while type 2 passes a "C"
                ' flag. Any exception from either call leaves Bt at 0, which later zeroes the
                ' dependent figures.
                Select Case nWarType
                    Case 1
                        Bt = libWarrant.GetBlackSholes(StrS, StrK, RiskFreeRate, DividentYield, Ssq, Period, NoWarrant, Nu, ConversionRatio)
                    Case 2
                        Bt = libWarrant.GetBlackSholesC(StrS, StrK, RiskFreeRate, DividentYield, Ssq, Period, "C")
                End Select
            Catch ex As Exception
                Bt = 0
            End Try
            'หาค่า All IN Premium

            'Modified Calculate For Get BlackScholes function from W
            BlackScholes = FormatNumber(Bt, 4, , , )
            'change 01/04/2010 by request 	กบส.2 (2010) for Add function for command BLA
            AllInPremium = libWarrant.GetAllInPremium(StrW, ConversionRatio, StrK, StrS)


            ' The BS premium, gearing, delta and elasticity are computed only for a non-zero model
            ' value. When StrW is 0, GearingRatio keeps whatever it held before, and that value
            ' feeds DeltaElasticity.
            If Bt <> 0 Then
                'Premium On BlackScholes
                PremiumOnBS = libWarrant.GetPremiumOnBS(StrW, Bt)
                'Gearing Ratio
                If StrW <> 0 Then
                    'change 01/04/2010 by request 	กบส.2 (2010) stock trading match with warrant trading case
                    GearingRatio = libWarrant.GerGearingRatio(StrS, StrW, ConversionRatio)
                End If
                'Delta
                Delta = libWarrant.GetDelta()
                DeltaElasticity = libWarrant.GerDeltaElasticity(GearingRatio)
            Else
                'Premium On BlackScholes
                PremiumOnBS = 0
                'Gearing Ratio
                GearingRatio = 0
                'Delta
                Delta = 0
                DeltaElasticity = 0
            End If
            ' These rounding steps run only for non-empty values. A GearingRatio that was never
            ' assigned is Nothing, which equals "", so it is skipped.
            If GearingRatio <> "" Then
                GearingRatio = CDbl(GearingRatio).ToString("0.00")
            End If
            If Delta <> "" Then
                Delta = CDbl(Delta).ToString("0.0000")
            End If
            If DeltaElasticity <> "" Then
                DeltaElasticity = CDbl(DeltaElasticity).ToString("0.0000")
            End If
            ' A zero turnover becomes empty, so RefreshVolume skips row 21 and the cell keeps its
            ' earlier text. Val reads an empty Turnover as zero too.
            If Val(Turnover) = 0 Then
                Turnover = ""
            End If

            Dim Warrant_LastPrice As Double = 0
            ' This is the warrant price per share: LastPrice divided by ConversionRatio. It stays
            ' 0 when either value is zero, to avoid dividing by zero.
            If CDbl(LastPrice) <> 0.0 AndAlso CDbl(ConversionRatio) <> 0.0 Then
                Warrant_LastPrice = CDbl(LastPrice) / CDbl(ConversionRatio)
            End If

            '(Last Price Warrant / CR + Exc. Price - Last Price Share)*CR
            If OptionsType = "P" Then
                ' For a worked example of the non-"P" branch, take a stock price of 10, LastPrice
                ' 1.5, ratio 1 and exercise price 9: (10 − (1.5 + 9)) × 1 = −0.50, which is
                ' displayed as "(P) 0.50". FormatNumber's text is converted back into the Double,
                ' rounding it to two places.
                DiscountPremium = FormatNumber(((Warrant_LastPrice + CDbl(ExcercisePrice) - LastStkPrice) * CDbl(ConversionRatio)), 2, , , )
            Else
                DiscountPremium = FormatNumber(((LastStkPrice - (Warrant_LastPrice + CDbl(ExcercisePrice))) * CDbl(ConversionRatio)), 2, , , )
            End If
            'Percent Discount premium
            If DiscountPremium <> 0 AndAlso IsNumeric(LastPrice) AndAlso CDbl(LastPrice) <> 0 Then
                PerDiscountPremium = FormatNumber((DiscountPremium / CDbl(LastPrice)) * 100, 2, , , )
            Else
                PerDiscountPremium = 0
            End If
            'In/Out Money
            If ExcercisePrice <> "" AndAlso ConversionRatio <> "" Then
                InOutMoney = libWarrant.GetInOutMoney(LastStkPrice, CDbl(ExcercisePrice), CDbl(ConversionRatio), OptionsType)
            End If
            If InOutMoney <> "" Then
                InOutMoney = FormatNumber(InOutMoney, 2, , , )
            End If

            wcWar.gridlist.TextMatrix(ColumnIndex.Share, Column) = Share

            If IsDate(LastUpdate) = True Then
                wcWar.gridlist.TextMatrix(ColumnIndex.LastUpdate, Column) = CDate(LastUpdate).ToString("dd/MM/yy HH:mm:ss")

            Else
                wcWar.gridlist.TextMatrix(ColumnIndex.LastUpdate, Column) = LastUpdate
            End If

            wcWar.gridlist.TextMatrix(ColumnIndex.ClosePrice, Column) = Format(CDbl(Prev), "#,##0.00")
            ' The flash checks compare the cell text before it is overwritten below, so they must
            ' stay ahead of the LastPrice and LastStkPrice writes.
            If FlagPassDataIn = True Then

                If wcWar.gridlist.TextMatrix(ColumnIndex.LastPrice, Column) <> LastPrice Then
                    If wcWar.Flash Then
                        ' A System.Timers.Timer raises Elapsed on a thread-pool thread and repeats
                        ' by default. The handler is attached after the timer is enabled, and this
                        ' method keeps no reference to either object.
                        Dim timer As New Timers.Timer()
                        Dim cFlash As New clsFlashActive(wcWar, Me, ColumnIndex.LastPrice, Column)
                        timer.Enabled = True
                        timer.Interval = 500
                        AddHandler timer.Elapsed, AddressOf cFlash.FlashActive
                    End If
                End If

                ' The old stock-price cell text is parsed with CDbl; if that text is not numeric,
                ' the exception skips every remaining write in this method.
                If CDbl(wcWar.gridlist.TextMatrix(ColumnIndex.LastStkPrice, Column)) <> LastStkPrice Then
                    If wcWar.Flash Then
                        Dim timer2 As New Timers.Timer()
                        Dim cFlashstk As New clsFlashActive(wcWar, Me, ColumnIndex.LastStkPrice, Column)
                        timer2.Enabled = True
                        timer2.Interval = 500
                        AddHandler timer2.Elapsed, AddressOf cFlashstk.FlashActive
                    End If
                End If
            End If


            wcWar.gridlist.TextUnderlineMatrix(ColumnIndex.LastPrice, Column) = True
            wcWar.gridlist.TextMatrix(ColumnIndex.LastPrice, Column) = ChkVal(LastPrice)

            If CDbl(Prev) = 0 Then
                wcWar.gridlist.TextMatrix(ColumnIndex.PerCentChange, Column) = "N/A"
            Else
                If IsNumeric(PerCentChange) Then
                    wcWar.gridlist.TextMatrix(ColumnIndex.PerCentChange, Column) = Format(CDbl(PerCentChange), "#,##0.00")
                Else
                    wcWar.gridlist.TextMatrix(ColumnIndex.PerCentChange, Column) = PerCentChange
                End If
            End If
            FlagPassDataIn = False

            wcWar.gridlist.FormatStringMatrix(ColumnIndex.LastStkPrice, Column) = "#,##0.00"
            ' ChkVal turns an empty or non-numeric value into "0.00" before CDbl, so this cell
            ' cannot throw; the same holds for Period, the yield and rate, GearingRatio and
            ' NoWarrant below.
            wcWar.gridlist.TextMatrix(ColumnIndex.LastStkPrice, Column) = CDbl(ChkVal(LastStkPrice)).ToString("#,##0.00")
            If IsDate(ExpirationDate) Then
                wcWar.gridlist.TextMatrix(ColumnIndex.ExpirationDate, Column) = CDate(ExpirationDate).ToString("dd/MM/yy")
            Else
                wcWar.gridlist.TextMatrix(ColumnIndex.ExpirationDate, Column) = ExpirationDate
            End If

            wcWar.gridlist.TextMatrix(ColumnIndex.ConversionRatio, Column) = FormatNumber(ConversionRatio, 4, , , )
            wcWar.gridlist.TextMatrix(ColumnIndex.ExcercisePrice, Column) = ExcercisePrice
            wcWar.gridlist.TextMatrix(ColumnIndex.Period, Column) = CDbl(ChkVal(Period)).ToString("0.00")
            wcWar.gridlist.TextMatrix(ColumnIndex.DividentYield, Column) = Format(CDbl(ChkVal(DividentYield)), "0.00")
            wcWar.gridlist.TextMatrix(ColumnIndex.RiskFreeRate, Column) = Format(CDbl(ChkVal(RiskFreeRate)), "0.00")
            wcWar.gridlist.TextMatrix(ColumnIndex.Trading, Column) = Trading
            wcWar.gridlist.TextMatrix(ColumnIndex.Volatility, Column) = Format(CDbl(Volatility), "#,##0.00") & "%"
            wcWar.gridlist.TextMatrix(ColumnIndex.BlackScholes, Column) = BlackScholes

            wcWar.gridlist.TextMatrix(ColumnIndex.AllInPremium, Column) = Format(CDbl(AllInPremium), "#,##0.00")
            wcWar.gridlist.TextMatrix(ColumnIndex.PremiumOnBS, Column) = Format(CDbl(PremiumOnBS), "#,##0.00")
            wcWar.gridlist.TextMatrix(ColumnIndex.GearingRatio, Column) = Format(CDbl(ChkVal(GearingRatio)), "0.00")
            wcWar.gridlist.TextMatrix(ColumnIndex.Delta, Column) = Format(CDbl(Delta), "#,##0.0000")
            wcWar.gridlist.TextMatrix(ColumnIndex.DeltaElasticity, Column) = Format(CDbl(DeltaElasticity), "#,##0.0000")
            RefreshVolume(wcWar)

            wcWar.gridlist.TextMatrix(ColumnIndex.NoWarrant, Column) = CDbl(ChkVal(NoWarrant)).ToString("#,##0")
            If DiscountPremium > 0.0 Then
                wcWar.gridlist.TextMatrix(ColumnIndex.DiscountPremium, Column) = "(D) " & FormatNumber(Math.Abs(DiscountPremium), 2, , , )
            Else
                wcWar.gridlist.TextMatrix(ColumnIndex.DiscountPremium, Column) = "(P) " & FormatNumber(Math.Abs(DiscountPremium), 2, , , )
            End If

            wcWar.gridlist.TextMatrix(ColumnIndex.InOutMoney, Column) = InOutMoney
            wcWar.gridlist.TextMatrix(ColumnIndex.PerDiscountPremium, Column) = FormatNumber(Math.Abs(PerDiscountPremium), 2, , , )
            ' The colour setters run after all cell text is written, in this order; their logic
            ' lives in wcWarrant.
            wcWar.SetFontColor(Column)
            wcWar.SetNormalColor(Column)
            wcWar.SetDatetimeColor(Column)
            wcWar.SetPrevColor(Column)
            wcWar.SetVolumeColor(Column)
            doUpdateDataIn = False
        Catch ex As Exception
            DetectErrorMsg(Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString + ", " + Reflection.MethodInfo.GetCurrentMethod.ToString(), ex)
        End Try
    End Sub
#End Region

#Region "ChkVal"

    ''' <summary>
    ''' Returns "0.00" for empty or non-numeric input, and otherwise a grouped two-decimal string,
    ''' for example "1234.5" becomes "1,234.50" and "abc" becomes "0.00". Numeric arguments passed
    ''' by callers are converted to text implicitly.
    ''' </summary>
    Private Function ChkVal(ByVal Value As String) As String
        If Value = "" OrElse Not IsNumeric(Value) Then
            Return "0.00"
        End If
        Return Format(CDbl(Value), "#,##0.00")
    End Function
#End Region

#Region "RefreshVolume"

    ''' <summary>
    ''' Nothing is written when Turnover is empty, so the cell keeps its earlier text. With
    ''' DisplayVolume on, the value is shown as is; otherwise it is multiplied by BoardLot. For
    ''' example, 250 with a lot of 100 shows "25,000".
    ''' </summary>
    Public Sub RefreshVolume(ByRef oWar As wcWarrant)
        Dim strVol As String = ""
        Try
            If Turnover <> "" Then
                If oWar.DisplayVolume = True Then
                    strVol = ChkVal(Turnover)
                    oWar.gridlist.TextMatrix(ColumnIndex.Turnover, Column) = CDbl(strVol).ToString("#,##0")
                Else
                    ' ChkVal's grouped text is multiplied implicitly. This relies on the en-US
                    ' culture to parse "1,234.00", and the result is rounded to a whole number for
                    ' display.
                    strVol = ChkVal(Turnover) * BoardLot
                    oWar.gridlist.TextMatrix(ColumnIndex.Turnover, Column) = CDbl(strVol).ToString("#,##0")
                End If
            End If

        Catch ex As Exception
            DetectErrorMsg(Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString + ", " + Reflection.MethodInfo.GetCurrentMethod.ToString(), ex)
        End Try

    End Sub
#End Region


    ''' <summary>
    ''' The culture is set on the whole current thread, not just on this object, and every new
    ''' Warrant sets it again. The CDbl and implicit conversions of the grouped text produced by the
    ''' getters depend on it.
    ''' </summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
    End Sub


End Class
