' Does the host trading program's part: loads a strategy from the plug-in by its class name, sets
' its parameters, ranks the symbols of a CSV file of price bars with it, and prints the ranking.

Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports pmInterface

Module Program

    Function Main(ByVal args As String()) As Integer
        ' The program needs a strategy name and a CSV path. It exits with 2 on wrong usage, 1 when
        ' the strategy, file or parameters fail, and 0 after printing a ranking.
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: dotnet run --project example -- STRATEGY PRICES.csv [Name=Value ...] [--qalog]")
            Return 2
        End If

        Dim plugin As Assembly = Assembly.Load("pmAvgRank")
        ' Every type in the plug-in that derives from pmRankingBase counts as a strategy. They are
        ' sorted by name, so the unknown-strategy message lists them alphabetically.
        Dim strategies = plugin.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(pmRankingBase))).OrderBy(Function(t) t.Name).ToList()
        ' The match against the class name is exact and case-sensitive.
        Dim strategyType As Type = strategies.Find(Function(t) t.Name = args(0))
        If strategyType Is Nothing Then
            Console.Error.WriteLine("Unknown strategy " & args(0) & ". The strategies are: " & String.Join(", ", strategies.Select(Function(t) t.Name)))
            Return 1
        End If

        ' Each symbol's bars, in the file's order.
        Dim bars As New Dictionary(Of String, List(Of pmExData.exPriceBar))
        Try
            ' The first line is skipped as a header and blank lines are dropped. Each remaining
            ' line must hold symbol, date, open, high, low and close, in that order. Invariant
            ' culture makes "1.5" parse the same on every machine. One line with too few fields or
            ' bad numbers abandons the whole file through the Catch.
            For Each line As String In File.ReadAllLines(args(1)).Skip(1).Where(Function(l) l.Trim() <> "")
                Dim f As String() = line.Split(","c)
                If Not bars.ContainsKey(f(0)) Then bars(f(0)) = New List(Of pmExData.exPriceBar)
                bars(f(0)).Add(New pmExData.exPriceBar With {
                    .PriceDate = Date.Parse(f(1), CultureInfo.InvariantCulture),
                    .openPrice = Double.Parse(f(2), CultureInfo.InvariantCulture),
                    .highPrice = Double.Parse(f(3), CultureInfo.InvariantCulture),
                    .lowPrice = Double.Parse(f(4), CultureInfo.InvariantCulture),
                    .closePrice = Double.Parse(f(5), CultureInfo.InvariantCulture)})
            Next
        Catch ex As Exception
            Console.Error.WriteLine("Can't read " & args(1) & ": " & ex.Message)
            Return 1
        End Try

        ' One instance serves every symbol. LoadInstrument re-enables trading for each symbol, so
        ' one symbol's block doesn't carry over to the next.
        Dim strategy As pmRankingBase = CType(Activator.CreateInstance(strategyType), pmRankingBase)
        Try
            For Each arg As String In args.Skip(2)
                If arg = "--qalog" Then
                    strategy.QALog = True
                Else
                    ' The split is at the first "=" only, so a value may contain "=". With no "=",
                    ' Last() returns the whole argument, which then becomes the value too. An
                    ' unknown name throws from SetParameterValue and lands in the Catch.
                    Dim nameValue As String() = arg.Split("="c, 2)
                    strategy.SetParameterValue(nameValue(0), nameValue.Last())
                End If
            Next
        Catch ex As Exception
            Console.Error.WriteLine("Can't set the parameters: " & ex.Message)
            Return 1
        End Try

        Console.WriteLine(strategy.StrategyName)
        Console.WriteLine(strategy.StrategyDescription)
        Console.WriteLine()
        Console.WriteLine("Parameters:")
        For Each p As pmExData.exParameter In strategy.Parameters
            Console.WriteLine("  " & p.Name & " = " & p.Value & "    " & p.Description)
        Next

        Dim ranked As New List(Of (Symbol As String, Value As Double, Trading As Boolean, Trace As String))
        Dim id As Integer = 0
        For Each symbol As KeyValuePair(Of String, List(Of pmExData.exPriceBar)) In bars
            id += 1
            ' IDs count from 1 in the dictionary's order. The bars are sorted newest first, the
            ' order the strategy's price calls index from.
            strategy.LoadInstrument(New pmExData.exInstrument With {.Symbol = symbol.Key, .InstrumentID = id},
                                    symbol.Value.OrderByDescending(Function(b) b.PriceDate).ToList())
            Dim dValue As Double = strategy.GetRankingValue()
            ' Trace values are read right after GetRankingValue, while they still describe this
            ' symbol.
            Dim trace As String = String.Join(", ", strategy.TraceValues.Select(Function(t) t.Description & "=" & t.Value))
            ranked.Add((symbol.Key, dValue, strategy.AllowTrading, trace))
        Next
        ' The strategy's own flag picks the sort direction. LINQ ordering is stable, so equal
        ' values keep their loading order.
        ranked = If(strategy.RankHighToLow, ranked.OrderByDescending(Function(r) r.Value), ranked.OrderBy(Function(r) r.Value)).ToList()

        Console.WriteLine()
        Console.WriteLine("Ranking, " & If(strategy.RankHighToLow, "high to low", "low to high") & ":")
        For Each r In ranked
            Console.WriteLine("  " & r.Symbol & "  " & r.Value.ToString(CultureInfo.InvariantCulture) & "  TradingEnabled=" & r.Trading.ToString() & "  " & r.Trace)
        Next
        If strategy.QALog Then Console.WriteLine(vbCrLf & "QA log: " & Path.GetFullPath(strategy.LogFileName))
        Return 0
    End Function

End Module
