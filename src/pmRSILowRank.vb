Option Explicit On
' ========================================================================
'   FILE:   Positron Money Manager 4.0 Relative Strength Ranking Modules
'
'   CLASSES:
'           pmRSILowRank 
' ========================================================================

Imports pmInterface.pmExData

Public Class pmRSILowRank
    Inherits pmInterface.pmRankingBase
    Private iPeriod As Integer
    Private dMaxRSILimit As Double
    Private dPriceLimit As Double
    Private dRSIValue As Double
    Private dCurrentClose As Double
    Private dPeriodsAgoClose As Double
    Private dNetChange As Double


    '*******************************************************************
    '
    ' Name: AllowSymbolToBeTraded method
    '*******************************************************************
    Public Function AllowSymbolToBeTraded() As Boolean
        ' First test fails if the price is below the minimum value...
        Try
            ' The test uses <=, so a close equal to the limit also blocks. With the default 1.50,
            ' a close of exactly 1.50 is rejected.
            If PriceClose() <= dPriceLimit Then
                Return False
            End If
        Catch ex As Exception
            ' Any failure to read the close is treated as a failed test rather than passed on.
            Return False
        End Try

        ' A MaxRSI of zero blocks every symbol, whatever its RSI or price.
        If dMaxRSILimit = 0 Then
            Return False
        End If

        ' STRATEGY-SPECIFIC TRADING CONSTRAINTS
        Try
            ' This will return False if RSI value is higher than max value allowed.
            If dRankValue > dMaxRSILimit Then
                Return False
            End If
        Catch ex As Exception
            ' A failed comparison blocks trading rather than letting the symbol through.
            Return False
        End Try

        ' If we got here, all tests were passed
        Return True
    End Function


    '*******************************************************************
    '
    ' Name: GetRankingValue method
    '*******************************************************************
    Public Overrides Function GetRankingValue() As Double
        ' Make sure we have price data...if not, trading is impossible
        If (Price() Is Nothing) Or (iPeriod < 2) Then
            ' An RSI needs at least two bars, so a Period below 2 or missing prices disables
            ' trading for this symbol.
            TradingEnabled = False
            ' The largest possible value sorts this symbol last in the low-to-high ranking.
            Return Double.MaxValue
        Else
            ' CALCULATE CUSTOM LOGIC-BASED VARIABLES....
            dRankValue = pmLib.RSI(Price, iPeriod, 1, InstRec.InstrumentID, "close", 0)

            ' OPTIONAL...ASSIGN CALCULATED VALUES TO TRACE VARIABLES.
            dRSIValue = dRankValue
            ' Trace values are filled in before the tests, so the grid still shows them when
            ' trading is blocked.
            dCurrentClose = PriceClose()
            ' Needs the close iPeriod bars back, which is why HistoricalBars is iPeriod + 1. With
            ' Period 14, 15 bars are loaded, and a close of 52.00 against 50.00 fourteen bars ago
            ' gives a NetChange of 2.00.
            dPeriodsAgoClose = PriceClose(iPeriod)
            dNetChange = dCurrentClose - dPeriodsAgoClose

            ' If any test fails, disable trading
            If Not AllowSymbolToBeTraded() Then
                ' AllowSymbolToBeTraded reads dRankValue, so it must run after the RSI is assigned
                ' above.
                TradingEnabled = False
                ' RankHighToLow is False, so Double.MaxValue places a blocked symbol after every
                ' real RSI.
                dRankValue = Double.MaxValue
            End If

            '' WRITE DEBUG INFO TO LOG HERE....
            If QALog Then
                ' This logs dRankValue after blocking, so a blocked symbol shows Double.MaxValue
                ' here. The raw RSI is kept in dRSIValue.
                WriteToQALog("**** RSI Low RankValue for " & InstRec.Symbol & "=" & dRankValue.ToString & " on bar " & BarNumber.ToString)
                WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
                WriteToQALog("")
                WriteToQALog("RSI value (" & dRSIValue.ToString & ") must be <= " & _
                dMaxRSILimit.ToString & " or trading is blocked")
                WriteToQALog("Prices:")
                Dim sString As String = ""
                For i As Integer = 0 To prc.Count - 1
                    sString = prc(i).PriceDate.ToString("yyyyMMdd HHmm") & vbTab & prc(i).closePrice.ToString()
                    WriteToQALog(sString)
                Next
            End If
            Return dRankValue
        End If
    End Function

    '*******************************************************************
    '
    ' Name: pmRSILowRank Class Constructor
    '*******************************************************************
    Public Sub New()
        MyBase.New()
    End Sub


    '*******************************************************************
    '
    ' Name: RecalcControlVariables method
    '       **Must be overridden!
    '       Reload and control variables manipulated by parameter
    '       changes in this method.
    '       NOTE:  NO TRACE VALUES ARE RELOADED!  THE BEST PLACE
    '       TO LOAD TRACE VALUES IS IN THE GETRANKING() METHOD.
    '*******************************************************************
    Protected Overrides Sub RecalcControlVariables()
        ' Strategy Specific Parameters
        iPeriod = GetParameterIntegerValue("Period")
        ' RSI requires one additional Close price...
        HistoricalBars = iPeriod + 1
        ' Limits are re-read on every recalculation, so parameter changes take effect on the next
        ' ranking.
        dPriceLimit = GetParameterNumericValue("PriceLimit")
        dMaxRSILimit = GetParameterNumericValue("MaxRSI")
    End Sub


    '*******************************************************************
    '
    ' Name: SetInitialValues method
    '       **Must be overridden!
    '       Asssigns values to strategy name, description,
    '       parameters, and other one-time variables and control structures
    '       ONLY.  NO TRACE VALUES OR
    '       CONTROL VARIABLES ARE SET IN THIS METHOD.
    '*******************************************************************
    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_RSI_LOW_VALUES
        StrategyDescription = My.Resources.STR_STRATEGY_NAME_RSI_LOW_VALUES_DESC
        LogFileName = "pmRSILowRank.log"

        ' Lower RSI values rank first.
        RankHighToLow = False

        ' RSI Period - Lookback period of the RSI. Can be changed in preferences.
        AddParameter("Period", exParamType.eNumeric, My.Resources.STR_PARAM_DESC_LOOKBACK_PERIOD, "14")
        ' MaxRSI - Maximum value allowed to trade a security. Can be changed in preferences.
        AddParameter("MaxRSI", exParamType.eNumeric, My.Resources.STR_PARAM_DESC_MAX_RSI, "30")
        ' PriceLimit - Minimum close price necessary to enable trading on a security. 
        AddParameter("PriceLimit", exParamType.eNumeric, My.Resources.STR_PARAM_DESC_PRICE_LIMIT, "1.50")
    End Sub

    ' ========================================================================
    ' ========================================================================
    '
    '   TRACE VALUES
    '
    ' ========================================================================
    ' The following values appear in the Data Grids in the pmEquityRankView objects
    ' They override the base class trace value fields derived from the pmBaseClass ancestor.
    ' Modify these values to change their description and values in the grid.  If you
    ' you make changes here, be sure to reload the trace values in the GetRankingValue()
    ' method so the trace values will be updated whenever the trade graph is checked on a
    ' security.
    ' ========================================================================
    Public Overrides ReadOnly Property TraceValues() As pmInterface.pmExData.exTraceValue()
        Get
            ' A call to this function is required to clear ALL trace values stored in the 
            ' base class before reloading their current values.
            ClearTraceValues()

            ' Each call to AddTraceValue appends a new description and variable value 
            ' pair.  These values are displayed in the pmEquityRankView data grids.
            ' These values overwrite any exisiting values with the same description key.

            ' Key is desc, value memory var value.
            AddTraceValue("RSI", dRSIValue.ToString)
            AddTraceValue("CurrentClose", dCurrentClose.ToString)
            AddTraceValue("PeriodsAgoClose", dPeriodsAgoClose.ToString)
            AddTraceValue("NetChange", dNetChange.ToString)
            ' Shows the trading flag as it stands after the last GetRankingValue call.
            AddTraceValue("TradingEnabled", AllowTrading.ToString)

            ' Return local pointer to base class variable that holds the trace values
            Return tv
        End Get
    End Property

End Class
