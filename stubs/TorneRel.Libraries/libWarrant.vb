' Stand-in for the outside pricing library TorneRel.Libraries.Warrant.libWarrant, which no registry
' serves. Black-Scholes-Merton with a continuous dividend yield; rates and yields arrive in
' percent, the variance as a fraction and times in years. Each pricing remembers its delta.

Namespace TorneRel.Libraries.Warrant
    Public Class libWarrant
        Private m_Delta As Double

        ' Days between the two dates / 365. Throws when a date can't be read.
        Public Function GetPeriodYears(ByVal FromDate As String, ByVal ToDate As String) As Double
            Dim dtFrom As Date = Date.Parse(FromDate, CultureInfo.InvariantCulture)
            Dim dtTo As Date = Date.Parse(ToDate, CultureInfo.InvariantCulture)
            Return (dtTo.Date - dtFrom.Date).TotalDays / 365
        End Function

        Public Function GetBlackSholesC(ByVal S As Double, ByVal K As Double, ByVal r As Double, ByVal q As Double, ByVal Variance As Double, ByVal T As Double, ByVal OptionType As String) As Double
            Dim bPut As Boolean = (OptionType = "P")
            If T <= 0 OrElse Variance <= 0 Then
                m_Delta = If(bPut, If(S < K, -1, 0), If(S > K, 1, 0))
                Return Math.Max(If(bPut, K - S, S - K), 0)
            End If
            Dim dRate As Double = r / 100
            Dim dYield As Double = q / 100
            Dim dSigmaT As Double = Math.Sqrt(Variance * T)
            Dim d1 As Double = (Math.Log(S / K) + (dRate - dYield + Variance / 2) * T) / dSigmaT
            Dim d2 As Double = d1 - dSigmaT
            Dim dDiscountS As Double = S * Math.Exp(-dYield * T)
            Dim dDiscountK As Double = K * Math.Exp(-dRate * T)
            If bPut Then
                m_Delta = Math.Exp(-dYield * T) * (NormCdf(d1) - 1)
                Return dDiscountK * NormCdf(-d2) - dDiscountS * NormCdf(-d1)
            End If
            m_Delta = Math.Exp(-dYield * T) * NormCdf(d1)
            Return dDiscountS * NormCdf(d1) - dDiscountK * NormCdf(d2)
        End Function

        ' Warrant value = ratio x dilution x call price; dilution = shares / (shares + warrants x ratio).
        Public Function GetBlackSholes(ByVal S As Double, ByVal K As Double, ByVal r As Double, ByVal q As Double, ByVal Variance As Double, ByVal T As Double, ByVal Warrants As Double, ByVal Shares As Double, ByVal Ratio As Double) As Double
            Dim dDilution As Double = 1
            If Shares <> 0 Then dDilution = Shares / (Shares + Warrants * Ratio)
            Return Ratio * dDilution * GetBlackSholesC(S, K, r, q, Variance, T, "C")
        End Function

        Public Function GetDelta() As Double
            Return m_Delta
        End Function

        Public Function GetAllInPremium(ByVal W As Double, ByVal Ratio As Double, ByVal K As Double, ByVal S As Double) As Double
            Return (W / Ratio + K - S) / S * 100
        End Function

        Public Function GetPremiumOnBS(ByVal W As Double, ByVal BS As Double) As Double
            Return (W - BS) / BS * 100
        End Function

        Public Function GerGearingRatio(ByVal S As Double, ByVal W As Double, ByVal Ratio As Double) As Double
            Return S * Ratio / W
        End Function

        Public Function GerDeltaElasticity(ByVal Gearing As Double) As Double
            Return m_Delta * Gearing
        End Function

        Public Function GetInOutMoney(ByVal S As Double, ByVal K As Double, ByVal Ratio As Double, ByVal OptionType As String) As Double
            If OptionType = "P" Then Return (K - S) * Ratio
            Return (S - K) * Ratio
        End Function

        ' Standard normal distribution function (Abramowitz and Stegun 26.2.17, error below 7.5e-8).
        Private Shared Function NormCdf(ByVal x As Double) As Double
            Dim t As Double = 1 / (1 + 0.2316419 * Math.Abs(x))
            Dim dPoly As Double = t * (0.31938153 + t * (-0.356563782 + t * (1.781477937 + t * (-1.821255978 + t * 1.330274429))))
            Dim dTail As Double = Math.Exp(-x * x / 2) / Math.Sqrt(2 * Math.PI) * dPoly
            Return If(x >= 0, 1 - dTail, dTail)
        End Function
    End Class
End Namespace
