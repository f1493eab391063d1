' A stand-in for the host trading program's plug-in interface (pmInterface): the library of price
' calculations that strategies call. Bars come newest first; series names are HIGH, LOW, OPEN and
' CLOSE in any case.

Public Module pmLib

    ''' <summary>
    ''' The mean of the series over iBarCount bars, starting iOffset bars back. Returns 0 where the
    ''' bars are too few or iBarCount is not positive.
    ''' </summary>
    Public Function Average(ByVal prices As List(Of pmExData.exPriceBar), ByVal iBarCount As Integer, ByVal sSeries As String, ByVal iOffset As Integer) As Double
        If prices Is Nothing OrElse iBarCount <= 0 OrElse iOffset < 0 OrElse iOffset + iBarCount > prices.Count Then Return 0.0
        Dim dSum As Double = 0.0
        For i As Integer = iOffset To iOffset + iBarCount - 1
            dSum += SeriesValue(prices(i), sSeries)
        Next
        Return dSum / iBarCount
    End Function

    ''' <summary>
    ''' The relative strength index of the series over the iPeriod changes, each iStep bars apart,
    ''' ending iOffset bars back: 100 - 100 / (1 + average gain / average loss). Returns 0 where
    ''' the bars are too few or iPeriod is not positive, and 100 where there is no loss.
    ''' iInstrumentID names the instrument; nothing is kept for it.
    ''' </summary>
    Public Function RSI(ByVal prices As List(Of pmExData.exPriceBar), ByVal iPeriod As Integer, ByVal iStep As Integer, ByVal iInstrumentID As Integer, ByVal sSeries As String, ByVal iOffset As Integer) As Double
        If prices Is Nothing OrElse iPeriod <= 0 OrElse iStep <= 0 OrElse iOffset < 0 OrElse iOffset + iPeriod * iStep >= prices.Count Then Return 0.0
        Dim dGain As Double = 0.0
        Dim dLoss As Double = 0.0
        For i As Integer = 0 To iPeriod - 1
            Dim iBar As Integer = iOffset + i * iStep
            Dim dChange As Double = SeriesValue(prices(iBar), sSeries) - SeriesValue(prices(iBar + iStep), sSeries)
            If dChange > 0 Then dGain += dChange Else dLoss -= dChange
        Next
        If dLoss = 0.0 Then Return 100.0
        Return 100.0 - 100.0 / (1.0 + (dGain / iPeriod) / (dLoss / iPeriod))
    End Function

    Private Function SeriesValue(ByVal bar As pmExData.exPriceBar, ByVal sSeries As String) As Double
        Select Case sSeries.ToUpperInvariant()
            Case "HIGH" : Return bar.highPrice
            Case "LOW" : Return bar.lowPrice
            Case "OPEN" : Return bar.openPrice
            Case Else : Return bar.closePrice
        End Select
    End Function

End Module
