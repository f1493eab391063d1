Imports System.IO
Imports System.Reflection
Imports pmInterface
Imports Xunit

''' <summary>
''' Drives each strategy as the host does: created by its class name from the plug-in's assembly,
''' its parameters set, one instrument's bars loaded (newest first), then GetRankingValue.
''' Each bar's high is its close + 10 and its low its close - 1.
''' </summary>
Public Class RankingTests

    ''' <summary>
    ''' The plug-in is loaded once and shared by every test in the class.
    ''' </summary>
    Private Shared ReadOnly Plugin As Assembly = Assembly.Load("pmAvgRank")

    Private Shared Function Create(ByVal sName As String) As pmRankingBase
        ' The class is looked up by the plug-in's namespace plus its class name, as the host would
        ' name it.
        Return CType(Activator.CreateInstance(Plugin.GetType("pmAvgRank." & sName)), pmRankingBase)
    End Function

    ''' <summary>Closes newest first and settings as Name=Value, each separated by spaces.</summary>
    Private Shared Function Run(ByVal sName As String, ByVal sCloses As String, ByVal sSettings As String,
                                Optional ByVal sLogFile As String = Nothing) As (Strategy As pmRankingBase, Value As Double)
        Dim strategy As pmRankingBase = Create(sName)
        ' Settings are applied before the log switch and before loading, in the same order the
        ' example program uses. Each one recalculates the control variables.
        For Each setting As String In sSettings.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
            ' Only the text between the first and second "=" becomes the value.
            strategy.SetParameterValue(setting.Split("="c)(0), setting.Split("="c)(1))
        Next
        If sLogFile IsNot Nothing Then
            strategy.LogFileName = sLogFile
            strategy.QALog = True
        End If
        ' Val reads the closes with a "." decimal point whatever the culture. Bar i is dated i
        ' days before the first bar's date. A close of 12 gets high 22 and low 11, so the HIGH and
        ' LOW series differ visibly from CLOSE.
        Dim bars = sCloses.Split(" "c).Select(Function(c) Val(c)).Select(Function(c, i) New pmExData.exPriceBar With {
            .PriceDate = New Date(2026, 12, 1).AddDays(-i), .openPrice = c, .highPrice = c + 10,
            .lowPrice = c - 1, .closePrice = c}).ToList()
        ' HistoricalBars is left at whatever the strategy set, so LoadInstrument may keep fewer
        ' bars than are passed.
        strategy.LoadInstrument(New pmExData.exInstrument With {.Symbol = "T", .InstrumentID = 1}, bars)
        Return (strategy, strategy.GetRankingValue())
    End Function

    Private Shared Sub Check(ByVal sName As String, ByVal sCloses As String, ByVal sSettings As String, ByVal dExpected As Double, ByVal bTrading As Boolean)
        Dim result = Run(sName, sCloses, sSettings)
        ' The value is compared to 10 decimal places, then the trading flag is checked.
        Assert.Equal(dExpected, result.Value, 10)
        Assert.Equal(bTrading, result.Strategy.AllowTrading)
    End Sub

    <Theory>
    <InlineData("pmAvgRank", "12 10 9 11 5", "Period=4 SplitPoint=2", 0.1, "OlderAvg", 10.0)>
    <InlineData("pmMomentum", "110 105 100 90 80", "NearPeriod=2 FarPeriod=4", 0.4, Nothing, 0.0)>
    <InlineData("pmPctChangeRanking", "12 11 10 9", "Period=3", 0.2, "PeriodAgoClose", 10.0)>
    <InlineData("pmPriceChangeRanking", "12 11 10 9", "Period=3", 3.0, "PeriodAgoClose", 9.0)>
    <InlineData("pmRSIHighRank", "12 13 10", "Period=2", 75.0, "NetChange", 2.0)>
    <InlineData("pmRSILowRank", "12 13 10", "Period=2 MaxRSI=80", 75.0, "RSI", 75.0)>
    <InlineData("pmRSIRanking", "10 13 12", "Period=2", 25.0, "NetChange", -2.0)>
    <InlineData("pmWeightedMomentum", "110 105 100 90 80", "NearPeriod=2 FarPeriod=4", 0.4, "NearPctChange", 0.05)>
    Public Sub EachStrategyRanksAnInstrument(ByVal sName As String, ByVal sCloses As String, ByVal sSettings As String,
                                             ByVal dExpected As Double, ByVal sTraceKey As String, ByVal dTrace As Double)
        Dim result = Run(sName, sCloses, sSettings)
        Assert.Equal(dExpected, result.Value, 10)
        Assert.True(result.Strategy.AllowTrading)
        ' Trace checks run only for rows that name a key. A blocked-free run must also report
        ' TradingEnabled as "True".
        If sTraceKey IsNot Nothing Then
            Dim trace = result.Strategy.TraceValues
            Assert.Equal(dTrace, Double.Parse(trace.Single(Function(t) t.Description = sTraceKey).Value), 10)
            Assert.Equal("True", trace.Single(Function(t) t.Description = "TradingEnabled").Value)
        End If
    End Sub

    ' A close equal to PriceLimit (default 1.50) blocks; pmAvgRank still returns its value.
    <Theory>
    <InlineData("pmAvgRank", "Period=4 SplitPoint=2", 0.2 / 1.25)>
    <InlineData("pmMomentum", "NearPeriod=2 FarPeriod=4", Double.MinValue)>
    <InlineData("pmPctChangeRanking", "Period=3", Double.MinValue)>
    <InlineData("pmPctChangeRanking", "Period=3 RankHighToLow=False", Double.MaxValue)>
    <InlineData("pmPriceChangeRanking", "Period=3 RankHighToLow=False", Double.MaxValue)>
    <InlineData("pmRSIHighRank", "Period=2", Double.MinValue)>
    <InlineData("pmRSILowRank", "Period=2 MaxRSI=100", Double.MaxValue)>
    <InlineData("pmRSIRanking", "Period=2", Double.MinValue)>
    <InlineData("pmWeightedMomentum", "NearPeriod=2 FarPeriod=4", Double.MinValue)>
    Public Sub CloseAtPriceLimitBlocks(ByVal sName As String, ByVal sSettings As String, ByVal dExpected As Double)
        ' The newest close, 1.5, sits exactly on the default PriceLimit. Blocked strategies are
        ' expected to return the value that sorts last: Double.MinValue when ranking high to low,
        ' Double.MaxValue when low to high.
        Check(sName, "1.5 1.4 1.3 1.2 1.1", sSettings, dExpected, False)
    End Sub

    <Theory>
    <InlineData("pmAvgRank", "12 10 0 0 5", "Period=4 SplitPoint=2")>
    <InlineData("pmMomentum", "110 105 100 90 100", "NearPeriod=2 FarPeriod=4")>
    <InlineData("pmPctChangeRanking", "12 11 0 9", "Period=3")>
    <InlineData("pmPriceChangeRanking", "12 11 10 0", "Period=3")>
    <InlineData("pmWeightedMomentum", "110 105 0 90 80", "NearPeriod=2 FarPeriod=4")>
    Public Sub ZeroDivisorBlocks(ByVal sName As String, ByVal sCloses As String, ByVal sSettings As String)
        Check(sName, sCloses, sSettings, Double.MinValue, False)
    End Sub

    <Theory>
    <InlineData("pmAvgRank", "Period=2 SplitPoint=4", 0.1)>
    <InlineData("pmMomentum", "NearPeriod=4 FarPeriod=2", 0.4)>
    <InlineData("pmWeightedMomentum", "NearPeriod=4 NearPeriodWeight=1 FarPeriod=2 FarPeriodWeight=.5", 0.2)>
    Public Sub PeriodsEnteredInReverseAreSwapped(ByVal sName As String, ByVal sSettings As String, ByVal dExpected As Double)
        Check(sName, If(sName = "pmAvgRank", "12 10 9 11 5", "110 105 100 90 80"), sSettings, dExpected, True)
    End Sub

    <Theory>
    <InlineData("pmAvgRank", "PriceMeasurement=Bogus", 0.1)>
    <InlineData("pmAvgRank", "PriceMeasurement=high", 0.05)>
    <InlineData("pmWeightedMomentum", "PriceMeasurement=Bogus", 0.4)>
    <InlineData("pmWeightedMomentum", "PriceMeasurement=low", 790.0 / 1980.0)>
    Public Sub PriceMeasurementPicksTheSeriesAndFallsBackToClose(ByVal sName As String, ByVal sSetting As String, ByVal dExpected As Double)
        If sName = "pmAvgRank" Then
            Check(sName, "12 10 9 11 5", "Period=4 SplitPoint=2 " & sSetting, dExpected, True)
        Else
            Check(sName, "110 105 100 90 80", "NearPeriod=2 FarPeriod=4 " & sSetting, dExpected, True)
        End If
    End Sub

    <Theory>
    <InlineData("pmPctChangeRanking", "Period=3 RankLimit=0.5", 0.2)>
    <InlineData("pmPriceChangeRanking", "Period=3 RankHighToLow=False RankLimit=1", 3.0)>
    Public Sub RankLimitDisablesTradingButKeepsTheValue(ByVal sName As String, ByVal sSettings As String, ByVal dExpected As Double)
        Check(sName, "12 11 10 9", sSettings, dExpected, False)
        Assert.Equal(pmExData.exParamType.eNumeric, Create(sName).Parameters.First(Function(p) p.Name = "RankLimit").ParamType)
    End Sub

    ' The RSI of these closes is 75, and the RSI trace keeps it when the symbol is blocked.
    <Theory>
    <InlineData("pmRSIHighRank", "Period=2 MinRSI=75", 75.0, True)>
    <InlineData("pmRSIHighRank", "Period=2 MinRSI=80", Double.MinValue, False)>
    <InlineData("pmRSIHighRank", "Period=2 MinRSI=0", Double.MinValue, False)>
    <InlineData("pmRSILowRank", "Period=2 MaxRSI=75", 75.0, True)>
    <InlineData("pmRSILowRank", "Period=2 MaxRSI=70", Double.MaxValue, False)>
    Public Sub RSILimitsBlock(ByVal sName As String, ByVal sSettings As String, ByVal dExpected As Double, ByVal bTrading As Boolean)
        Dim result = Run(sName, "12 13 10", sSettings)
        Assert.Equal(dExpected, result.Value, 10)
        Assert.Equal(bTrading, result.Strategy.AllowTrading)
        ' The RSI trace reads 75 whether or not the symbol was blocked.
        Assert.Equal(75.0, Double.Parse(result.Strategy.TraceValues.Single(Function(t) t.Description = "RSI").Value), 10)
    End Sub

    <Theory>
    <InlineData("pmRSIHighRank", "Period=1", Double.MinValue)>
    <InlineData("pmRSILowRank", "Period=1 MaxRSI=100", Double.MaxValue)>
    <InlineData("pmRSIRanking", "Period=1", Double.MinValue)>
    Public Sub RSIPeriodBelowTwoGivesTheExtremeValue(ByVal sName As String, ByVal sSettings As String, ByVal dExpected As Double)
        ' Exact equality is used here, since the extremes are exact sentinel values.
        Assert.Equal(dExpected, Run(sName, "13 12 10", sSettings).Value)
    End Sub

    <Theory>
    <InlineData("pmAvgRank", "Period=4 SplitPoint=2", "AvgRank")>
    <InlineData("pmMomentum", "NearPeriod=2 FarPeriod=4", "Momentum")>
    <InlineData("pmPctChangeRanking", "Period=3", "Percent Change")>
    <InlineData("pmPriceChangeRanking", "Period=3", "Price Change")>
    <InlineData("pmRSIHighRank", "Period=2", "RSI High")>
    <InlineData("pmRSILowRank", "Period=2", "RSI Low")>
    <InlineData("pmRSIRanking", "Period=2", "RSI")>
    <InlineData("pmWeightedMomentum", "NearPeriod=2 FarPeriod=4", "Weighted Momentum")>
    Public Sub QALogIsWrittenWhenOn(ByVal sName As String, ByVal sSettings As String, ByVal sLabel As String)
        ' A fresh temporary file per run keeps the theory rows from writing to one log. The
        ' Finally block removes it even when an assertion fails.
        Dim sLogFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".log")
        Try
            Run(sName, "12 11 10 9 8", sSettings, sLogFile)
            Dim lines As String() = File.ReadAllLines(sLogFile)
            ' One line must carry the strategy's label and the symbol T. Another must start with
            ' the newest bar's date in yyyyMMdd HHmm form, followed by a tab.
            Assert.Contains(lines, Function(l) l.StartsWith("**** " & sLabel & " RankValue for T="))
            Assert.Contains(lines, Function(l) l.StartsWith("20261201 0000" & vbTab))
        Finally
            File.Delete(sLogFile)
        End Try
    End Sub

    <Fact>
    Public Sub NamesAndDescriptionsComeFromTheResources()
        ' Every strategy is built with its parameterless constructor, which runs SetInitialValues.
        Dim strategies = Plugin.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(pmRankingBase))).
            Select(Function(t) CType(Activator.CreateInstance(t), pmRankingBase)).ToList()
        ' Eight distinct names mean no two strategies share a name.
        Assert.Equal(8, strategies.Select(Function(s) s.StrategyName).Distinct().Count())
        For Each strategy As pmRankingBase In strategies
            Assert.False(String.IsNullOrEmpty(strategy.StrategyName))
            Assert.False(String.IsNullOrEmpty(strategy.StrategyDescription))
            Assert.All(strategy.Parameters, Sub(p) Assert.False(String.IsNullOrEmpty(p.Description)))
        Next
    End Sub

End Class
