''' <summary>
''' Ranks a symbol by the fractional change of its close over a lookback, returning (current close -
''' older close) / older close as the ranking value. SetInitialValues registers four parameters with
''' defaults. RecalcControlVariables copies them into fields and sizes HistoricalBars.
''' GetRankingValue then screens the symbol, computes the value and may clear TradingEnabled. The
''' fields dCurrPrice and dPeriodPrice keep their values between calls, so TraceValues reports
''' whatever the last computation left in them.
''' </summary>
Public Class pmPctChangeRanking
    Inherits pmInterface.pmRankingBase

    ''' <summary>
    ''' Lookback in bars. RecalcControlVariables also derives HistoricalBars from it, so the default
    ''' 30 requests 31 bars.
    ''' </summary>
    Private iPeriod As Integer
    Private dPriceLimit As Double
    Private dRankLimit As Double

    Private dCurrPrice As Double
    Private dPeriodPrice As Double

    ''' <summary>
    ''' Rejects the symbol when its latest close is at or below dPriceLimit, so with the default
    ''' 1.50 a close of exactly 1.50 is rejected. Any exception while reading the close also counts
    ''' as not tradable.
    ''' </summary>
    Public Function AllowSymbolToBeTraded() As Boolean
        Try
            If PriceClose() <= dPriceLimit Then
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Order matters here. Missing price data and the price screen are checked before any close is
    ''' read. Each rejection disables trading and returns the worst value for the sort direction:
    ''' Double.MinValue when high values are better, Double.MaxValue otherwise.
    ''' </summary>
    Public Overrides Function GetRankingValue() As Double
        If Price() Is Nothing Then
            TradingEnabled = False
            If HighValuesAreBetter = True Then
                Return Double.MinValue
            Else
                Return Double.MaxValue
            End If
        End If

        'if the current symbol cannot be traded, return an extreme value indicating that it would be a worst case ranking.  
        'This will insure that it won't be in the top or bottom rank
        If AllowSymbolToBeTraded() = False Then
            TradingEnabled = False
            If HighValuesAreBetter = True Then
                Return Double.MinValue
            Else
                Return Double.MaxValue
            End If
        End If

        'retrieve the current close price
        dCurrPrice = PriceClose()
        ' The older close is taken iPeriod - 1 bars back from the current bar, so the default 30
        ' reads offset 29.
        dPeriodPrice = PriceClose(iPeriod - 1)

        ' A zero base would divide by zero below, so it is handled like the other rejections.
        If dPeriodPrice = 0 Then
            TradingEnabled = False
            If HighValuesAreBetter = True Then
                Return Double.MinValue
            Else
                Return Double.MaxValue
            End If
        End If

        ' Example: a current close of 12 and an older close of 10 give (12 - 10) / 10 = 0.2, a
        ' fraction rather than a percentage.
        dRankValue = (dCurrPrice - dPeriodPrice) / dPeriodPrice

        ' RankLimit filters trading without changing the returned value. With high values better,
        ' 0.2 against the default -1000 keeps trading enabled, while a limit of 0.25 would disable
        ' it. The comparison flips when low values are better.
        If HighValuesAreBetter = True Then
            If dRankValue < dRankLimit Then TradingEnabled = False
        Else
            If dRankValue > dRankLimit Then TradingEnabled = False
        End If

        ' The QA log records the inputs and the formula, then writes every loaded bar as one
        ' tab-separated line of date, open, high, low and close.
        If QALog = True Then

            WriteToQALog("**** Percent Change RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & BarNumber.ToString & " " & PriceDate.ToString("yyyyMMdd HHmm"))
            WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
            WriteToQALog("")

            WriteToQALog("Close=" & dCurrPrice.ToString & ", Close(" & iPeriod.ToString & " bars back)=" & dPeriodPrice.ToString)
            WriteToQALog(" Rank Value = (" & dCurrPrice.ToString & " - " & dPeriodPrice.ToString & ") / " & dPeriodPrice.ToString & " = " & dRankValue.ToString)
            WriteToQALog("Prices:")
            Dim s As String = ""
            For i As Integer = 0 To prc.Count - 1
                s = prc.Item(i).PriceDate.ToString("yyyyMMdd HHmm") & vbTab & prc.Item(i).openPrice.ToString & vbTab & prc.Item(i).highPrice.ToString & vbTab & prc.Item(i).lowPrice.ToString & vbTab & prc.Item(i).closePrice.ToString

                WriteToQALog(s)
            Next
        End If

        Return dRankValue

    End Function

    Protected Overrides Sub RecalcControlVariables()
        iPeriod = Me.GetParameterIntegerValue("Period")
        HistoricalBars = iPeriod + 1

        dPriceLimit = Me.GetParameterNumericValue("PriceLimit")

        RankHighToLow = Me.GetParameterBooleanValue("RankHighToLow")

        dRankLimit = Me.GetParameterNumericValue("RankLimit")

    End Sub

    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_PCT_CHANGE
        StrategyDescription = My.Resources.STR_STRATEGY_DESCRIPTION_PCT_CHANGE
        LogFileName = "pmPctChangeRanking.log"

        Me.AddParameter("Period", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_LOOKBACK_PERIOD, "30")
        Me.AddParameter("PriceLimit", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")
        Me.AddParameter("RankHighToLow", pmInterface.pmExData.exParamType.eBoolean, My.Resources.STR_PARAM_DESC_RANK_HIGH_TO_LOW, "True")
        Me.AddParameter("RankLimit", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_RANK_LIMIT, "-1000")
    End Sub

    ''' <summary>
    ''' Reports the fields set by the most recent GetRankingValue call. Early rejection paths return
    ''' before the closes are read, so after a rejection those two entries still hold the previous
    ''' call's values.
    ''' </summary>
    Public Overrides ReadOnly Property TraceValues() As pmInterface.pmExData.exTraceValue()
        Get
            ClearTraceValues()

            AddTraceValue("CurrentClose", dCurrPrice.ToString)
            AddTraceValue("PeriodAgoClose", dPeriodPrice.ToString)
            AddTraceValue("PctChange", dRankValue.ToString)
            AddTraceValue("TradingEnabled", AllowTrading.ToString)

            Return tv
        End Get

    End Property
End Class
