' Two ranking strategies on pmRankingBase each turn recent price history into one ranking number
' per instrument. pmAvgRank compares the average of the newest bars with the average of the older
' bars in its lookback window. pmMomentum divides the recent percentage change in close by the
' change over the earlier stretch. In both, the base class calls SetInitialValues to declare
' parameters, and RecalcControlVariables reads them into fields. GetRankingValue then uses those
' fields and also sets TradingEnabled. Any instrument whose rank cannot be computed gets
' Double.MinValue.
Imports pmInterface
Imports System
Imports System.Math

Public Class pmAvgRank
    Inherits pmInterface.pmRankingBase

    ''' <summary>
    ''' RecalcControlVariables keeps these ordered so iSplitPoint never exceeds iPeriod.
    ''' </summary>
    Dim iPeriod As Integer
    Dim iSplitPoint As Integer
    Dim sPriceSeries As String
    Dim dPriceLimit As Double
    ''' <summary>
    ''' These are derived from Period and SplitPoint in RecalcControlVariables and consumed by
    ''' GetRankingValue as bar counts and the offset of the older average.
    ''' </summary>
    Dim iNewAvgBarCnt As Integer
    Dim iOldAvgBarCnt As Integer
    Dim iOldOffset As Integer
    ''' <summary>
    ''' These are fields rather than locals so TraceValues can report the averages from the most
    ''' recent GetRankingValue call.
    ''' </summary>
    Dim dOlderAvg As Double = 0.0
    Dim dNewerAvg As Double = 0.0

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_AVG_RANKING_CALC
        StrategyDescription = My.Resources.STR_STRATEGY_DESCRIPTION_AVG_RANKING_CALC
        LogFileName = "pmAvgRanking.log"

        Me.AddParameter("Period", pmExData.exParamType.pmInterfaceInteger, My.Resources.STR_PARAM_DESC_LOOKBACK_PERIOD, "60") 'General Parameters
        Me.AddParameter("SplitPoint", pmExData.exParamType.pmInterfaceInteger, My.Resources.STR_PARAM_DESC_SPLIT_POINT, "30")
        Me.AddParameter("PriceMeasurement", pmExData.exParamType.pmInterfaceString, My.Resources.STR_PARAM_DESC_PRICE_MEASUREMENT, "Close")
        Me.AddParameter("PriceLimit", pmExData.exParamType.pmInterfaceInteger, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")

        RankHighToLow = True
    End Sub

    Public Overrides ReadOnly Property TraceValues As pmExData.exTraceValue()
        Get
            ' The list is cleared first so each read rebuilds it from the current state instead of
            ' appending to earlier entries.
            Me.ClearTraceValues()

            Me.AddTraceValue("OlderAvg", dOlderAvg.ToString)
            Me.AddTraceValue("NewerAvg", dNewerAvg.ToString)
            Me.AddTraceValue("RankingValue", dRankValue.ToString)
            Me.AddTraceValue("TradingEnabled", AllowTrading.ToString)

            Return tv
        End Get
    End Property

    ''' <summary>
    ''' The rank is the fractional change from the older average to the newer one. A rising series
    ''' ranks higher, matching the high-to-low ordering set in SetInitialValues.
    ''' </summary>
    Public Overrides Function GetRankingValue() As Double
        ' A failed price check only clears TradingEnabled here. The ranking value is still
        ' computed below.
        TradingEnabled = DetermineIfInstrumentIsTradable()

        dNewerAvg = pmLib.Average(Price, iNewAvgBarCnt, sPriceSeries, 0)
        dOlderAvg = pmLib.Average(Price, iOldAvgBarCnt, sPriceSeries, iOldOffset)
        ' A zero older average would divide by zero, so the instrument is disabled and given the
        ' lowest possible Double, which cannot outrank any computed value.
        If dOlderAvg = 0.0 Then
            TradingEnabled = False
            dRankValue = Double.MinValue
        Else
            ' For example, a newer average of 11 and an older average of 10 give (11 - 10) / 10 =
            ' 0.1.
            dRankValue = (dNewerAvg - dOlderAvg) / dOlderAvg
        End If

        If QALog = True Then
            Me.WriteToQALog("**** AvgRank RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & Me.BarNumber.ToString)
            Me.WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
            Me.WriteToQALog("")
            Me.WriteToQALog("New Average=" & dNewerAvg.ToString & ", Old Average=" & dOlderAvg.ToString)
            Me.WriteToQALog("  (" & dNewerAvg.ToString & " - " & dOlderAvg.ToString & ") / " & dOlderAvg.ToString)

            Me.WriteToQALog("Prices:")
            Dim sMsg As String = ""
            ' Each bar in prc is dumped as its date and time followed by open, high, low and
            ' close, separated by tabs.
            For i As Integer = 0 To prc.Count - 1
                sMsg = prc(i).PriceDate.ToString("yyyyMMdd HHmm") & vbTab &
                   prc(i).openPrice.ToString & vbTab &
                   prc(i).highPrice.ToString & vbTab &
                   prc(i).lowPrice.ToString & vbTab &
                    prc(i).closePrice.ToString
                Me.WriteToQALog(sMsg)
            Next
        End If

        Return dRankValue

    End Function

    Protected Overrides Sub RecalcControlVariables()
        iPeriod = Me.GetParameterIntegerValue("Period")
        iSplitPoint = Me.GetParameterIntegerValue("SplitPoint")
        ' Parameters given in the wrong order are swapped. For example, Period 60 and SplitPoint
        ' 80 become Period 80 and SplitPoint 60.
        If iSplitPoint > iPeriod Then
            Dim iSwap As Integer = iPeriod
            iPeriod = iSplitPoint
            iSplitPoint = iSwap
        End If
        ' With the defaults of 60 and 30, the newer average covers the latest 30 bars. The older
        ' average covers the next 30 bars, starting 30 bars back.
        iNewAvgBarCnt = iSplitPoint
        iOldAvgBarCnt = iPeriod - iSplitPoint
        iOldOffset = iSplitPoint

        ' The strategy requests one bar more than the full lookback.
        HistoricalBars = iPeriod + 1

        sPriceSeries = Me.GetParameterValue("PriceMeasurement").ToUpper
        ' Because the value is upper-cased first, "close" is accepted. Only HIGH, LOW, OPEN and
        ' CLOSE are kept, and any other text falls back to CLOSE.
        Select Case sPriceSeries
            Case "HIGH"
            Case "LOW"
            Case "OPEN"
            Case "CLOSE"
            Case Else : sPriceSeries = "CLOSE"
        End Select

        dPriceLimit = Me.GetParameterNumericValue("PriceLimit")

    End Sub

    ''' <summary>
    ''' The instrument is tradable only when the latest close is strictly above the price limit.
    ''' With a limit of 1.50, a close of 1.50 is rejected. Any exception while reading the close
    ''' also counts as not tradable.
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

Public Class pmMomentum
    Inherits pmInterface.pmRankingBase

    Dim iNearPeriod As Integer
    Dim iFarPeriod As Integer
    Dim dPriceLimit As Double

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' This returns False when the latest close is at or below the price limit.
    ''' </summary>
    Public Function AllowSymbolToBeTraded() As Boolean

        If PriceClose() <= dPriceLimit Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Overrides Function GetRankingValue() As Double

        ' Unlike pmAvgRank, an instrument that fails the price check gets no ranking value and
        ' returns Double.MinValue immediately.
        If AllowSymbolToBeTraded() = False Then
            TradingEnabled = False
            Return Double.MinValue
        End If

        Dim dCloseToday As Double = 0.0
        Dim dNearPeriodClose As Double = 0.0
        Dim dFarPeriodClose As Double = 0.0
        Dim dNearPct As Double = 0.0
        Dim dFarPct As Double = 0.0

        dNearPct = 0.0
        dFarPct = 0.0

        dCloseToday = PriceClose()
        dNearPeriodClose = PriceClose(iNearPeriod)
        dFarPeriodClose = PriceClose(iFarPeriod)
        ' Each divisor is checked before use. A zero close or a zero far change disables trading
        ' and returns Double.MinValue instead of dividing.
        If dNearPeriodClose = 0.0 Then
            TradingEnabled = False
            Return Double.MinValue
        End If
        dNearPct = (dCloseToday - dNearPeriodClose) / dNearPeriodClose

        If dFarPeriodClose = 0.0 Then
            TradingEnabled = False
            Return Double.MinValue
        End If
        dFarPct = (dNearPeriodClose - dFarPeriodClose) / dFarPeriodClose

        If dFarPct = 0.0 Then
            TradingEnabled = False
            Return Double.MinValue
        End If
        ' For example, a close of 110, a near close of 100 and a far close of 80 give 0.10 / 0.25
        ' = 0.4. A falling far stretch makes dFarPct negative and flips the sign of the result.
        dRankValue = dNearPct / dFarPct

        If QALog = True Then
            Me.WriteToQALog("**** Momentum RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & Me.BarNumber.ToString)
            Me.WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
            Me.WriteToQALog("")
            Me.WriteToQALog("Close=" & dCloseToday.ToString & ", Close(" & iNearPeriod.ToString & " bars back)=" & dNearPeriodClose.ToString & ", Close=(" & iFarPeriod.ToString & " bars back)=" & dFarPeriodClose.ToString)
            Me.WriteToQALog(" Near Pct = (" & dCloseToday.ToString & " - " & dNearPeriodClose.ToString & ") / " & dNearPeriodClose.ToString)
            Me.WriteToQALog(" Far Pct = (" & dNearPeriodClose.ToString & " - " & dFarPeriodClose.ToString & ") / " & dFarPeriodClose.ToString)
            Me.WriteToQALog(" Rank Value = (Near Pct/Far Pct) =" & dNearPct.ToString & " / " & dFarPct.ToString & " = " & dRankValue.ToString)

            Me.WriteToQALog("Prices:")
            Dim sMsg As String = ""
            For i As Integer = 0 To prc.Count - 1
                sMsg = prc(i).PriceDate.ToString("yyyyMMdd HHmm") & vbTab &
                   prc(i).openPrice.ToString & vbTab &
                   prc(i).highPrice.ToString & vbTab &
                   prc(i).lowPrice.ToString & vbTab &
                    prc(i).closePrice.ToString
                Me.WriteToQALog(sMsg)
            Next
        End If

        Return dRankValue

    End Function

    Protected Overrides Sub RecalcControlVariables()
        iNearPeriod = Me.GetParameterIntegerValue("NearPeriod")
        iFarPeriod = Me.GetParameterIntegerValue("FarPeriod")
        ' The periods are swapped if reversed, so iNearPeriod is never larger than iFarPeriod.
        If iNearPeriod > iFarPeriod Then
            Dim iSwap As Integer
            iSwap = iFarPeriod
            iFarPeriod = iNearPeriod
            iNearPeriod = iSwap
        End If
        ' The far close is read iFarPeriod bars back, so that many bars plus the current one are
        ' requested.
        HistoricalBars = iFarPeriod + 1

        dPriceLimit = Me.GetParameterNumericValue("PriceLimit")
    End Sub

    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_MOMENTUM
        StrategyDescription = My.Resources.STR_STRATEGY_DESCRIPTION_MOMENTUM
        LogFileName = "MomentumRanking.log"
        ' The defaults compare the last 30 bars against the 30 bars before them.
        Me.AddParameter("NearPeriod", pmExData.exParamType.pmInterfaceInteger, My.Resources.STR_PARAM_DESC_NEAR_PERIOD, "30") 'General Parameters
        Me.AddParameter("FarPeriod", pmExData.exParamType.pmInterfaceInteger, My.Resources.STR_PARAM_DESC_FAR_PERIOD, "60")
        Me.AddParameter("PriceLimit", pmExData.exParamType.pmInterfaceInteger, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")
    End Sub

End Class
