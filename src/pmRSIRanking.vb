''' <summary>
''' Ranks symbols by RSI over iPeriod bars, as returned by pmLib.RSI, with a minimum close price as
''' the only screen. GetRankingValue computes the RSI and records the close and net change for
''' tracing. It then applies the price screen and replaces the value with Double.MinValue when the
''' symbol is rejected. Until RecalcControlVariables has run, iPeriod is 0 and every call takes the
''' early exit.
''' </summary>
Public Class pmRSIRanking
    Inherits pmInterface.pmRankingBase

    Private iPeriod As Integer
    Private dPriceLimit As Double

    Private dRSIValue As Double

    Private dCurrentClose As Double
    Private dPeriodsAgoClose As Double
    Private dNetChange As Double

    ''' <summary>
    ''' Rejects a close at or below dPriceLimit, such as 1.50 against the default limit. An
    ''' exception while reading the close also counts as a rejection.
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


    Public Overrides Function GetRankingValue() As Double

        ' Missing price data or a period below 2 disables trading and returns the lowest possible
        ' value.
        If Price() Is Nothing Or iPeriod < 2 Then
            TradingEnabled = False
            Return Double.MinValue
        End If

        ' The RSI becomes the ranking value. It is also kept in dRSIValue, so the trace still
        ' shows it after a rejection replaces dRankValue.
        dRankValue = pmLib.RSI(Price(), iPeriod, 1, InstRec.InstrumentID, "CLOSE", 0)

        dRSIValue = dRankValue
        dCurrentClose = PriceClose()
        dPeriodsAgoClose = PriceClose(iPeriod)
        ' Net change over iPeriod bars, used only by the trace. For example, 48 now and 45
        ' fourteen bars back give 3.
        dNetChange = dCurrentClose - dPeriodsAgoClose

        'if the current symbol cannot be traded, return an extreme value indicating that it would be a worst case ranking.  
        'This will insure that it won't be in the top or bottom rank
        If AllowSymbolToBeTraded() = False Then
            TradingEnabled = False
            ' The price screen runs after the RSI is computed, so a rejected symbol still has its
            ' RSI and closes recorded.
            dRankValue = Double.MinValue
        End If

        If QALog = True Then

            WriteToQALog("**** RSI RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & BarNumber.ToString)
            WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
            WriteToQALog("")

            WriteToQALog("This needs to be compared to TS function to verify RSI calculated correctly")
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
        HistoricalBars = iPeriod + 1

        dPriceLimit = Me.GetParameterNumericValue("PriceLimit")

    End Sub

    Protected Overrides Sub SetInitialValues()

        StrategyName = My.Resources.STR_STRATEGY_NAME_RSI_VALUE
        StrategyDescription = My.Resources.STR_STRATEGY_DESCRIPTION_RSI_VALUE

        LogFileName = "pmRSIRank.log"

        Me.AddParameter("Period", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_LOOKBACK_PERIOD, "14")
        Me.AddParameter("PriceLimit", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")

    End Sub

    ''' <summary>
    ''' All five entries reflect the last GetRankingValue call that got past the early exit.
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
