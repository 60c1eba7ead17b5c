''' <summary>
''' Checks RowCounter's two tallies: Record(True) adds to the positive count and Record(False) to
''' the negative one. Three records, two True and one False, give 2 and 1. Reset sets both back to
''' 0.
''' </summary>
Public Class RowCounterTests

    <Fact>
    Public Sub RecordCountsEachSideUntilReset()
        Dim counter As New RowCounter
        counter.Record(True)
        counter.Record(False)
        counter.Record(True)
        Assert.Equal(2, counter.GetPositiveCount())
        Assert.Equal(1, counter.GetNegativeCount())
        counter.Reset()
        Assert.Equal(0, counter.GetPositiveCount())
        Assert.Equal(0, counter.GetNegativeCount())
    End Sub

End Class
