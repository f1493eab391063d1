''' <summary>
''' Ranks a symbol by the absolute change of its close over a lookback: the current close minus the
''' close iPeriod bars back, in price units rather than as a fraction. Parameters are registered in
''' SetInitialValues and read into fields by RecalcControlVariables, which also sets HistoricalBars
''' to iPeriod + 1 so that the older bar is loaded. GetRankingValue then uses these fields on each
''' evaluation. The closes and the result stay in fields for TraceValues to report afterwards.
''' </summary>
Public Class pmPriceChangeRanking
    Inherits pmInterface.pmRankingBase

    Private iPeriod As Integer
    Private dPriceLimit As Double
    Private dRankLimit As Double

    Private dCurrPrice As Double
    Private dPeriodPrice As Double

    ''' <summary>
    ''' A PriceLimit of zero rejects every symbol before the close is even checked. Otherwise a
    ''' close at or below the limit, or an exception while reading it, rejects the symbol.
    ''' </summary>
    Public Function AllowSymbolToBeTraded() As Boolean
        If dPriceLimit = 0 Then Return False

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
    ''' Each rejection path disables trading and returns the extreme value that sorts last for the
    ''' current direction. This keeps the symbol out of the selected top or bottom group.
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
        ' Reads exactly iPeriod bars back, which the HistoricalBars = iPeriod + 1 setting makes
        ' available.
        dPeriodPrice = PriceClose(iPeriod)

        ' A zero older close is rejected here even though the subtraction below would not fail on
        ' it.
        If dPeriodPrice = 0 Then
            TradingEnabled = False
            If HighValuesAreBetter = True Then
                Return Double.MinValue
            Else
                Return Double.MaxValue
            End If
        End If

        ' Example: a close of 52.30 now and 50.00 thirty bars back give a rank value of 2.30.
        ' Because the value is in price units, higher-priced symbols produce larger values for the
        ' same relative move.
        dRankValue = dCurrPrice - dPeriodPrice

        ' Trading is disabled when the change falls on the wrong side of RankLimit, for example a
        ' change of -5 against a limit of 0 with high values better. The returned value is left
        ' unchanged, so the symbol is still sorted.
        If HighValuesAreBetter = True Then
            If dRankValue < dRankLimit Then TradingEnabled = False
        Else
            If dRankValue > dRankLimit Then TradingEnabled = False
        End If

        If QALog = True Then

            WriteToQALog("**** Price Change RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & BarNumber.ToString)
            WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
            WriteToQALog("")

            WriteToQALog("Close=" & dCurrPrice.ToString & ", Close(" & iPeriod.ToString & " bars back)=" & dPeriodPrice.ToString)
            WriteToQALog(" Rank Value = " & dCurrPrice.ToString & " - " & dPeriodPrice.ToString & " = " & dRankValue.ToString)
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
        iPeriod = Me.GetParameterIntegerValue("Period")
        HistoricalBars = iPeriod + 1

        dPriceLimit = Me.GetParameterNumericValue("PriceLimit")

        RankHighToLow = Me.GetParameterBooleanValue("RankHighToLow")

        dRankLimit = Me.GetParameterNumericValue("RankLimit")


    End Sub

    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_PRICE_CHANGE
        StrategyDescription = My.Resources.STR_STRATEGY_NAME_PRICE_CHANGE_DESC
        LogFileName = "pmPriceChangeRanking.log"

        Me.AddParameter("Period", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_LOOKBACK_PERIOD, "30")
        Me.AddParameter("PriceLimit", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")
        Me.AddParameter("RankHighToLow", pmInterface.pmExData.exParamType.eBoolean, My.Resources.STR_PARAM_DESC_RANK_HIGH_TO_LOW, "True")
        Me.AddParameter("RankLimit", pmInterface.pmExData.exParamType.eNumeric, My.Resources.STR_PARAM_DESC_RANK_LIMIT, "-1000")
    End Sub

    ''' <summary>
    ''' Values come from the last GetRankingValue call. The rejection paths return before the closes
    ''' are updated, so after a rejection these entries can hold earlier values.
    ''' </summary>
    Public Overrides ReadOnly Property TraceValues() As pmInterface.pmExData.exTraceValue()
        Get
            ClearTraceValues()

            AddTraceValue("CurrentClose", dCurrPrice.ToString)
            AddTraceValue("PeriodAgoClose", dPeriodPrice.ToString)
            AddTraceValue("PriceChange", dRankValue.ToString)
            AddTraceValue("TradingEnabled", AllowTrading.ToString)

            Return tv
        End Get

    End Property
End Class
