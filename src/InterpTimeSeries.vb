' Holds a date-ordered series of single values and reads it at a point or over a period.
' Interpolate estimates a value at any date by straight-line interpolation between the
' neighbouring samples, and clamps to the first or last value outside the range. Aggregate reduces
' the samples in one period to a sum, mean, geometric mean or median. It also moves its date
' argument to the start of the next period, so a caller can step through the series. Both methods
' search a key list that is copied from Keys on first use.
Imports System.Collections.Generic
Imports System.Linq

Friend Class InterpTimeSeries
    Inherits SortedList(Of DateTime, Single)

    ''' <summary>
    ''' Holds a copy of Keys that is made on the first lookup and then reused for every binary
    ''' search.
    ''' </summary>
    Private keyList As List(Of Date) = Nothing

#Region "Public Methods"


    Friend Function Interpolate(ByVal DateLookup As DateTime) As Single

        Dim dti As Integer
        If keyList Is Nothing Then keyList = Keys.ToList
        dti = keyList.BinarySearch(DateLookup)
        If dti >= 0 Then
            Return Values(dti)
        Else
            ' Xor -1 flips all bits, which turns a negative search result into the insertion
            ' index, and minus one gives the preceding key. Example: keys Jan 1 and Jan 3 with
            ' values 10 and 20, and a lookup of Jan 2, give index 0 and a result of 10 + 1 * 10 /
            ' 2 = 15.
            dti = (dti Xor -1) - 1
            If Count = 0 Then
                Return Single.NaN
            ElseIf Count = 1 Then
                Return Values(0)
            ElseIf (dti = -1) Then
                Return Values(0)
            ElseIf (dti = Count - 1) Then
                Return Values(dti)
            Else
                Return Values(dti) + DateLookup.Subtract(Keys(dti)).TotalDays * (Values(dti + 1) - Values(dti)) / Keys(dti + 1).Subtract(Keys(dti)).TotalDays
            End If
        End If

    End Function

    Friend Function Aggregate(ByRef DateLookup As DateTime, Operation As enumOperation, AggregatePeriod As enumAggregate, Optional Month1 As Integer = Nothing, Optional Day1 As Integer = Nothing, Optional Month2 As Integer = Nothing, Optional Day2 As Integer = Nothing) As Single


        Dim endDt As DateTime
        Dim curDt As DateTime = DateLookup
        Dim dti1, dti2 As Integer

        Select Case AggregatePeriod
            Case enumAggregate.Hour
                endDt = curDt.AddHours(1)
            Case enumAggregate.Day
                endDt = curDt.AddDays(1)
            Case enumAggregate.Week
                endDt = curDt.AddDays(7)
            Case enumAggregate.Month
                endDt = curDt.AddMonths(1)
            Case enumAggregate.CalendarYear, enumAggregate.WaterYear, enumAggregate.ClimaticYear
                endDt = curDt.AddYears(1)
            Case enumAggregate.Growing
                curDt = New DateTime(curDt.Year, Month1, Day1)
                endDt = New DateTime(curDt.Year, Month2, Day2)
        End Select

        ' DateLookup goes back to the caller as the start of the next period. For Growing, that is
        ' the season start in the following year.
        Select Case AggregatePeriod
            Case enumAggregate.Growing
                DateLookup = New DateTime(curDt.Year + 1, Month1, Day1)
            Case Else
                DateLookup = endDt
        End Select

        If Operation = enumOperation.Interpolate Then
            Return Interpolate(curDt)
        End If

        If keyList Is Nothing Then keyList = Keys.ToList
        ' The window is half-open. dti1 is the first key at or after curDt and dti2 is the last
        ' key before endDt, so a sample exactly at endDt falls in the next period.
        dti1 = keyList.BinarySearch(curDt)
        If dti1 < 0 Then dti1 = dti1 Xor -1
        dti2 = keyList.BinarySearch(endDt)
        If dti2 < 0 Then dti2 = dti2 Xor -1
        dti2 = dti2 - 1

        Dim viList As New List(Of Single)
        For vi As Integer = dti1 To dti2
            viList.Add(Values(vi))
        Next

        If viList.Count = 0 Then Return Single.NaN

        Select Case Operation
            Case enumOperation.Sum
                Return viList.Sum()
            Case enumOperation.Mean
                Return viList.Average()
            Case enumOperation.GeoMean
                Dim vSum As Single = 0
                Dim vCount As Integer = 0
                For Each Value As Single In viList
                    ' Zero and negative values are skipped because their logarithm is undefined.
                    If (Value > 0) Then
                        vSum += Math.Log(Value)
                        vCount += 1
                    End If
                Next

                If vCount = 0 Then
                    Return Single.NaN
                Else
                    Return CSng(Math.Exp(vSum / vCount))
                End If

            Case enumOperation.Median
                viList.Sort()
                If viList.Count Mod 2 = 0 Then
                    Return (viList(viList.Count / 2 - 1) + viList(viList.Count / 2)) / 2
                Else
                    ' Int truncates, so five values give index 2, which is the middle one.
                    Return viList(Int(viList.Count / 2))
                End If
        End Select

        Return Single.NaN

    End Function

#End Region

#Region "Enums"
    Friend Enum enumAggregate
        None
        Hour
        Day
        Week
        Month
        CalendarYear
        WaterYear
        ClimaticYear
        Growing
    End Enum

    Friend Enum enumOperation
        None
        Mean
        GeoMean
        Median
        Sum
        Interpolate
    End Enum
#End Region

End Class
