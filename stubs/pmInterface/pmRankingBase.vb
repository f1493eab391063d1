' A stand-in for the host trading program's plug-in interface (pmInterface): the base class of a
' ranking strategy, with the calls that the host uses to drive it.

Imports System.Globalization

Public MustInherit Class pmRankingBase

    Protected sName As String = ""
    Protected sDesc As String = ""
    Protected dRankValue As Double
    Protected bAllowTrading As Boolean = True
    Protected tv As pmExData.exTraceValue() = {}
    Protected prc As List(Of pmExData.exPriceBar)

    Private ReadOnly lstParameters As New List(Of pmExData.exParameter)
    Private bRankHighToLow As Boolean = True

    ''' <summary>Sets up the strategy's names and parameters, then its control variables.</summary>
    Public Sub New()
        SetInitialValues()
        RecalcControlVariables()
    End Sub

    Protected MustOverride Sub SetInitialValues()
    Protected MustOverride Sub RecalcControlVariables()
    Public MustOverride Function GetRankingValue() As Double

    Public Overridable ReadOnly Property TraceValues As pmExData.exTraceValue()
        Get
            Return tv
        End Get
    End Property

    Public Property StrategyName As String
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property

    Public Property StrategyDescription As String
        Get
            Return sDesc
        End Get
        Set(ByVal value As String)
            sDesc = value
        End Set
    End Property

    Public Property LogFileName As String = ""
    Public Property HistoricalBars As Integer
    Public Property QALog As Boolean
    Public Property BarNumber As Integer
    Public Property InstRec As New pmExData.exInstrument

    ''' <summary>RankHighToLow and HighValuesAreBetter are one flag.</summary>
    Public Property RankHighToLow As Boolean
        Get
            Return bRankHighToLow
        End Get
        Set(ByVal value As Boolean)
            bRankHighToLow = value
        End Set
    End Property

    Public ReadOnly Property HighValuesAreBetter As Boolean
        Get
            Return bRankHighToLow
        End Get
    End Property

    ''' <summary>TradingEnabled and AllowTrading are one flag, bAllowTrading.</summary>
    Public Property TradingEnabled As Boolean
        Get
            Return bAllowTrading
        End Get
        Set(ByVal value As Boolean)
            bAllowTrading = value
        End Set
    End Property

    Public ReadOnly Property AllowTrading As Boolean
        Get
            Return bAllowTrading
        End Get
    End Property

    Public ReadOnly Property Parameters As IReadOnlyList(Of pmExData.exParameter)
        Get
            Return lstParameters.AsReadOnly()
        End Get
    End Property

    ''' <summary>Sets a parameter's value as text, then recalculates the control variables.</summary>
    Public Sub SetParameterValue(ByVal sParamName As String, ByVal sValue As String)
        FindParameter(sParamName).Value = sValue
        RecalcControlVariables()
    End Sub

    ''' <summary>
    ''' Loads an instrument with its bars, newest first, keeping at most HistoricalBars of them.
    ''' BarNumber becomes the number of bars given, and trading is enabled again.
    ''' </summary>
    Public Sub LoadInstrument(ByVal instrument As pmExData.exInstrument, ByVal bars As IList(Of pmExData.exPriceBar))
        InstRec = instrument
        prc = bars.Take(HistoricalBars).ToList()
        BarNumber = bars.Count
        bAllowTrading = True
    End Sub

    ''' <summary>The loaded bars, newest first, or Nothing before any are loaded.</summary>
    Public Function Price() As List(Of pmExData.exPriceBar)
        Return prc
    End Function

    ''' <summary>The current bar's date.</summary>
    Public ReadOnly Property PriceDate As Date
        Get
            Return If(prc Is Nothing OrElse prc.Count = 0, Date.MinValue, prc(0).PriceDate)
        End Get
    End Property

    Public Function PriceClose(Optional ByVal iBarsBack As Integer = 0) As Double
        Return BarPrice(iBarsBack, Function(bar) bar.closePrice)
    End Function

    Public Function PriceOpen(Optional ByVal iBarsBack As Integer = 0) As Double
        Return BarPrice(iBarsBack, Function(bar) bar.openPrice)
    End Function

    Public Function PriceHigh(Optional ByVal iBarsBack As Integer = 0) As Double
        Return BarPrice(iBarsBack, Function(bar) bar.highPrice)
    End Function

    Public Function PriceLow(Optional ByVal iBarsBack As Integer = 0) As Double
        Return BarPrice(iBarsBack, Function(bar) bar.lowPrice)
    End Function

    ''' <summary>The price of the bar iBarsBack bars back, or 0 where that bar is not loaded.</summary>
    Private Function BarPrice(ByVal iBarsBack As Integer, ByVal price As Func(Of pmExData.exPriceBar, Double)) As Double
        If prc Is Nothing OrElse iBarsBack < 0 OrElse iBarsBack >= prc.Count Then Return 0.0
        Return price(prc(iBarsBack))
    End Function

    Protected Sub AddParameter(ByVal sParamName As String, ByVal paramType As pmExData.exParamType, ByVal sDescription As String, ByVal sDefault As String)
        lstParameters.Add(New pmExData.exParameter With {.Name = sParamName, .ParamType = paramType, .Description = sDescription, .Value = sDefault})
    End Sub

    Protected Function GetParameterValue(ByVal sParamName As String) As String
        Return FindParameter(sParamName).Value
    End Function

    Protected Function GetParameterIntegerValue(ByVal sParamName As String) As Integer
        Return Integer.Parse(GetParameterValue(sParamName), CultureInfo.InvariantCulture)
    End Function

    Protected Function GetParameterNumericValue(ByVal sParamName As String) As Double
        Return Double.Parse(GetParameterValue(sParamName), CultureInfo.InvariantCulture)
    End Function

    Protected Function GetParameterBooleanValue(ByVal sParamName As String) As Boolean
        Return Boolean.Parse(GetParameterValue(sParamName))
    End Function

    Private Function FindParameter(ByVal sParamName As String) As pmExData.exParameter
        Dim param As pmExData.exParameter = lstParameters.Find(Function(p) p.Name = sParamName)
        If param Is Nothing Then Throw New ArgumentException("Unknown parameter: " & sParamName)
        Return param
    End Function

    Protected Sub ClearTraceValues()
        tv = {}
    End Sub

    ''' <summary>Appends a trace value, or overwrites the one with the same key.</summary>
    Protected Sub AddTraceValue(ByVal sKey As String, ByVal sValue As String)
        For Each t As pmExData.exTraceValue In tv
            If t.Description = sKey Then
                t.Value = sValue
                Return
            End If
        Next
        tv = tv.Append(New pmExData.exTraceValue(sKey, sValue)).ToArray()
    End Sub

    ''' <summary>Appends a line to the QA log file, LogFileName.</summary>
    Protected Sub WriteToQALog(ByVal sLine As String)
        IO.File.AppendAllText(LogFileName, sLine & Environment.NewLine)
    End Sub

End Class
