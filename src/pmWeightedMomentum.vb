'''<summary>
''' pmWeightedMomentum
''' ----- 
''' 
''' Description: Derivative of the pmBasicCalcs.pmPctChangeRanking.  
'''              Calculates the percent change for two different price periods, then
'''              weights each % change.  The two weighted % change numbers are then
'''              divided.  Result is the Rank Value
''' Inputs: iNearPeriod - 
'''         dNearPeriodWeight - 
'''         iFarPeriod - 
'''         dFarPeriodWeight - 
'''         sPriceSeries - String
'''         dPriceLimit - 
''' </summary>
Public Class pmWeightedMomentum
    Inherits pmInterface.pmRankingBase

    ''' <summary>
    ''' Number of bars back to the near comparison price. RecalcControlVariables swaps it with
    ''' iFarPeriod when it is the larger of the two, so the near bar is never farther back than the
    ''' far bar.
    ''' </summary>
    Private iNearPeriod As Integer
    ''' <summary>
    ''' Multiplier for the near-segment change. It moves with iNearPeriod whenever the periods are
    ''' swapped.
    ''' </summary>
    Private dNearPeriodWeight As Double
    Private iFarPeriod As Integer
    Private dFarPeriodWeight As Double
    ''' <summary>
    ''' Holds the price measurement in its parameter casing when recognised, or "CLOSE" otherwise.
    ''' GetRankingValue upper-cases it before matching.
    ''' </summary>
    Private sPriceSeries As String
    Private dPriceLimit As Double
    ''' <summary>
    ''' Weighted changes kept for TraceValues. GetRankingValue resets them to zero on each call that
    ''' passes the price screen.
    ''' </summary>
    Private dNearPct As Double = 0
    Private dFarPct As Double = 0

    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_WEIGHTED_MOMENTUM
        StrategyDescription = My.Resources.STR_STRATEGY_DESCRIPTION_WEIGHTED_MOMENTUM
        LogFileName = "pmWeightedMomentumRanking.log"

        Me.AddParameter("NearPeriod", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_NEAR_PERIOD, "30")
        Me.AddParameter("NearPeriodWeight", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_NEAR_PERIOD_WEIGHT, ".5")
        Me.AddParameter("FarPeriod", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_FAR_PERIOD, "60")
        Me.AddParameter("FarPeriodWeight", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_FAR_PERIOD_WEIGHT, ".5")
        Me.AddParameter("PriceMeasurement", pmInterface.pmExData.exParamType.eString, My.Resources.STR_PARAM_DESC_PRICE_MEASUREMENT, "Close")
        Me.AddParameter("PriceLimit", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")


        ' The ranking is set to high-to-low here, and no parameter changes it.
        RankHighToLow() = True
    End Sub

    Public Overrides ReadOnly Property TraceValues() As pmInterface.pmExData.exTraceValue()
        Get
            ClearTraceValues()

            AddTraceValue("NearPctChange", dNearPct.ToString)
            AddTraceValue("FarPctChange", dFarPct.ToString)
            AddTraceValue("RankingValue", dRankValue.ToString)

            AddTraceValue("TradingEnabled", AllowTrading.ToString)

            Return tv
        End Get

    End Property

    ''' <summary>
    ''' Computes two weighted fractional changes over consecutive segments, the current price
    ''' against the near bar and the near bar against the far bar, and returns their ratio. Each
    ''' failure path disables trading and returns Double.MinValue.
    ''' </summary>
    Public Overrides Function GetRankingValue() As Double
        Dim dNow As Double = 0
        Dim dNear As Double = 0
        Dim dFar As Double = 0

        ' The price screen runs first, so a rejected symbol leaves the previous call's dNearPct
        ' and dFarPct in the trace.
        If DetermineIfInstrumentIsTradable() = False Then
            Me.TradingEnabled = False
            Return Double.MinValue
        End If

        'reset class level global variables
        dNearPct = 0
        dFarPct = 0

        ' Any unmatched value, including "CLOSE", falls through to the close-price branch.
        Select Case sPriceSeries.ToUpper
            Case "HIGH"
                dNow = PriceHigh()
                dNear = PriceHigh(iNearPeriod)
                dFar = PriceHigh(iFarPeriod)
            Case "LOW"
                dNow = PriceLow()
                dNear = PriceLow(iNearPeriod)
                dFar = PriceLow(iFarPeriod)
            Case "OPEN"
                dNow = PriceOpen()
                dNear = PriceOpen(iNearPeriod)
                dFar = PriceOpen(iFarPeriod)
            Case Else
                dNow = PriceClose()
                dNear = PriceClose(iNearPeriod)
                dFar = PriceClose(iFarPeriod)
        End Select

        If dNear = 0 Then
            Me.TradingEnabled = False
            Return Double.MinValue
        End If

        ' Example with weights 0.5 and 0.5: a price of 110 now and 100 at the near bar gives ((110
        ' - 100) / 100) * 0.5 = 0.05.
        dNearPct = (((dNow - dNear) / dNear) * dNearPeriodWeight)


        If dFar = 0 Then
            Me.TradingEnabled = False
            Return Double.MinValue
        End If

        ' The far segment runs from the far bar to the near bar, not to the current bar. A near
        ' price of 100 and a far price of 80 give ((100 - 80) / 80) * 0.5 = 0.125.
        dFarPct = (((dNear - dFar) / dFar) * dFarPeriodWeight)


        ' A zero far change, from a flat segment or a zero weight, would make the ratio below
        ' divide by zero.
        If dFarPct = 0 Then
            Me.TradingEnabled = False
            Return Double.MinValue
        End If

        ' Continuing the example, 0.05 / 0.125 = 0.4. Signs matter: a rise after a fall gives a
        ' negative ratio, as does a fall after a rise.
        dRankValue = (dNearPct / dFarPct)

        If QALog = True Then
            WriteToQALog("")
            WriteToQALog("**** Weighted Momentum RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & BarNumber.ToString)
            WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
            WriteToQALog("")

            WriteToQALog("Close=" & dNow.ToString & ", Close(" & iNearPeriod.ToString & " bars back)=" & dNear.ToString & ", Close=(" & iFarPeriod.ToString & " bars back)=" & dFar.ToString)
            WriteToQALog(" Near Pct = ((" & dNow.ToString & " - " & dNear.ToString & ") / " & dNear.ToString & ") * " & dNearPeriodWeight.ToString)
            WriteToQALog(" Far Pct = ((" & dNear.ToString & " - " & dFar.ToString & ") / " & dFar.ToString & ") * " & dFarPeriodWeight.ToString)
            WriteToQALog(" Rank Value = (Near Pct/Far Pct) =" & dNearPct.ToString & " / " & dFarPct.ToString & " = " & dRankValue.ToString)
            WriteToQALog("Prices:")
            Dim s As String = ""
            ' Writes every loaded bar as tab-separated date, open, high, low and close.
            For i As Integer = 0 To prc.Count - 1
                s = prc.Item(i).PriceDate.ToString("yyyyMMdd HHmm") & vbTab & prc.Item(i).openPrice.ToString & vbTab & prc.Item(i).highPrice.ToString & vbTab & prc.Item(i).lowPrice.ToString & vbTab & prc.Item(i).closePrice.ToString

                WriteToQALog(s)
            Next
        End If

        Return dRankValue

    End Function

    Protected Overrides Sub RecalcControlVariables()
        Dim iTemp As Integer
        Dim dTemp As Double

        iNearPeriod = Me.GetParameterIntegerValue("NearPeriod")
        dNearPeriodWeight = Me.GetParameterNumericValue("NearPeriodWeight")
        iFarPeriod = Me.GetParameterIntegerValue("FarPeriod")
        dFarPeriodWeight = Me.GetParameterNumericValue("FarPeriodWeight")

        'if the near period param is greater than the far period param
        'then swap the two parameter vlaues
        If iNearPeriod > iFarPeriod Then
            iTemp = iFarPeriod
            iFarPeriod = iNearPeriod
            iNearPeriod = iTemp

            dTemp = dFarPeriodWeight
            dFarPeriodWeight = dNearPeriodWeight
            dNearPeriodWeight = dTemp
        End If

        ' Loads enough bars for the farther offset, for example 61 bars for a far period of 60.
        HistoricalBars = iFarPeriod + 1

        sPriceSeries = Me.GetParameterValue("PriceMeasurement")
        ' Matching ignores case, but a valid value is stored in its original casing.
        Select Case UCase(sPriceSeries)
            Case "HIGH", "LOW", "OPEN", "CLOSE"
            Case Else
                sPriceSeries = "CLOSE"
        End Select

        dPriceLimit = Me.GetParameterNumericValue("PriceLimit")

    End Sub

    ''' <summary>
    ''' Applies the same close-price screen as the other rankings. A close at or below dPriceLimit,
    ''' or an exception while reading the close, makes the instrument untradable.
    ''' </summary>
    Private Function DetermineIfInstrumentIsTradable() As Boolean
        Try
            If PriceClose() <= dPriceLimit Then
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

End Class
