' A stand-in for the host trading program's plug-in interface (pmInterface): the data types that
' pass between the host and a ranking strategy.

Public Class pmExData

    ''' <summary>The kinds a strategy gives its parameters. Every value is kept as text.</summary>
    Public Enum exParamType
        pmInterfaceInteger
        pmInterfaceString
        eNumeric
        eString
        eBoolean
    End Enum

    ''' <summary>One description and value pair that a strategy shows for the current instrument.</summary>
    Public Class exTraceValue
        Public Description As String
        Public Value As String

        Public Sub New(ByVal sDescription As String, ByVal sValue As String)
            Description = sDescription
            Value = sValue
        End Sub
    End Class

    ''' <summary>One price bar.</summary>
    Public Class exPriceBar
        Public PriceDate As Date
        Public openPrice As Double
        Public highPrice As Double
        Public lowPrice As Double
        Public closePrice As Double
    End Class

    ''' <summary>The instrument being ranked.</summary>
    Public Class exInstrument
        Public Symbol As String
        Public InstrumentID As Integer
    End Class

    ''' <summary>A strategy parameter: its name, kind, description and value as text.</summary>
    Public Class exParameter
        Public Name As String
        Public ParamType As exParamType
        Public Description As String
        Public Value As String
    End Class

End Class
