Public Enum ColumnIndex
    Blank = 0 'dummy column
    Share = 1
    ''' <summary>
    ''' Later members count up from Share, so inserting or reordering one shifts every following
    ''' grid row.
    ''' </summary>
    LastUpdate
    ClosePrice
    LastPrice
    PerCentChange
    LastStkPrice
    ExpirationDate
    ConversionRatio
    ExcercisePrice
    Period
    DividentYield
    RiskFreeRate
    Trading
    Volatility
    BlackScholes
    AllInPremium
    PremiumOnBS
    GearingRatio
    Delta
    DeltaElasticity
    Turnover
    NoWarrant
    DiscountPremium
    PerDiscountPremium
    InOutMoney
End Enum
