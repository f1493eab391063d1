''' <summary>
''' Ranks symbols by their RSI over iPeriod bars, as returned by pmLib.RSI. It blocks trading for
''' any symbol whose RSI is below the MinRSI parameter or whose close is at or below the price
''' limit. GetRankingValue writes the RSI into dRankValue first, and AllowSymbolToBeTraded then
''' reads that field, so the RSI has to be computed before the screen runs. Blocked symbols get
''' Double.MinValue as their ranking value.
''' </summary>
Public Class pmRSIHighRank
    Inherits pmInterface.pmRankingBase

    Private iPeriod As Integer
    Private dMinRSILimit As Double
    Private dPriceLimit As Double

    Private dRSIValue As Double

    Private dCurrentClose As Double
    Private dPeriodsAgoClose As Double
    Private dNetChange As Double

    ''' <summary>
    ''' Applies two screens in sequence. First the close must exceed dPriceLimit. Then the RSI held
    ''' in dRankValue must be at least dMinRSILimit; with the default of 70, an RSI of 69.9 is
    ''' blocked. A MinRSI of zero blocks every symbol.
    ''' </summary>
    Public Function AllowSymbolToBeTraded() As Boolean
        Try
            If PriceClose() <= dPriceLimit Then
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

        If dMinRSILimit = 0 Then Return False

        Try
            If dRankValue < dMinRSILimit Then Return False
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function


    Public Overrides Function GetRankingValue() As Double

        ' Periods below 2 are refused outright. This path returns Double.MinValue without changing
        ' TradingEnabled. Because Or does not short-circuit, both conditions are evaluated.
        If Price() Is Nothing Or iPeriod < 2 Then
            Return Double.MinValue
        End If

        ' The RSI is written to dRankValue, which AllowSymbolToBeTraded reads. It is also copied
        ' to dRSIValue, so the trace keeps the raw RSI even after a rejection replaces the rank
        ' value.
        dRankValue = pmLib.RSI(Price(), iPeriod, 1, InstRec.InstrumentID, "close", 0)

        dRSIValue = dRankValue
        ' The current close and its change over iPeriod bars are captured only for trace output
        ' and do not affect the ranking.
        dCurrentClose = PriceClose()
        dPeriodsAgoClose = PriceClose(iPeriod)
        dNetChange = dCurrentClose - dPeriodsAgoClose

        'if the current symbol cannot be traded, return an extreme value indicating that it would be a worst case ranking.  
        'This will insure that it won't be in the top or bottom rank
        If AllowSymbolToBeTraded() = False Then
            TradingEnabled = False
            ' Overwriting with Double.MinValue puts the symbol at the bottom whatever its RSI was.
            dRankValue = Double.MinValue
        End If

        If QALog = True Then

            WriteToQALog("**** RSI High RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & BarNumber.ToString)
            WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)

            WriteToQALog("")

            WriteToQALog("This needs to be compared to TS function to verify RSI calculated correctly. RSI value (" & dRSIValue.ToString & ") must be >= " & dMinRSILimit.ToString & " or trading is blocked")
            WriteToQALog("Prices:")
            Dim s As String = ""
            For i As Integer = 0 To prc.Count - 1
                s = prc.Item(i).PriceDate.ToString("yyyyMMdd HHmm") & vbTab & prc.Item(i).closePrice.ToString

                WriteToQALog(s)
            Next
        End If

        Return dRankValue

    End Function

    Protected Overrides Sub RecalcControlVariables()
        iPeriod = Me.GetParameterIntegerValue("Period")
        ' Requests iPeriod + 1 bars, enough for the PriceClose(iPeriod) read in GetRankingValue.
        HistoricalBars = iPeriod + 1

        dPriceLimit = Me.GetParameterNumericValue("PriceLimit")

        dMinRSILimit = Me.GetParameterNumericValue("MinRSI")

    End Sub

    Protected Overrides Sub SetInitialValues()

        sName = My.Resources.STR_STRATEGY_NAME_RSI_HIGH_VALUES
        sDesc = My.Resources.STR_STRATEGY_NAME_RSI_HIGH_VALUES_DESC

        LogFileName = "pmRSIHighRank.log"

        Me.AddParameter("Period", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_LOOKBACK_PERIOD, "14")
        Me.AddParameter("MinRSI", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_MIN_RSI, "70")
        Me.AddParameter("PriceLimit", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")

    End Sub

    ''' <summary>
    ''' Reports the raw RSI rather than dRankValue, so a blocked symbol still shows its computed
    ''' RSI.
    ''' </summary>
    Public Overrides ReadOnly Property TraceValues() As pmInterface.pmExData.exTraceValue()
        Get
            ClearTraceValues()

            AddTraceValue("RSI", dRSIValue.ToString)
            AddTraceValue("CurrentClose", dCurrentClose.ToString)
            AddTraceValue("PeriodsAgoClose", dPeriodsAgoClose.ToString)
            AddTraceValue("NetChange", dNetChange.ToString)
            AddTraceValue("TradingEnabled", AllowTrading.ToString)

            Return tv
        End Get

    End Property

End Class
