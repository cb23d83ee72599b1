''' <summary>
''' Checks QuickFixEngineering's conversions between Date and DMTF date-time text: round trips,
''' wildcard fields, UTC offsets and malformed text.
''' </summary>
Public Class DmtfDateTests

    <Fact>
    Sub RoundTripKeepsTheMicroseconds()
        ' 1234560 ticks is 0.123456 s, so all six fraction digits are used and nothing finer is
        ' lost.
        Dim original As Date = New Date(2015, 12, 15, 8, 9, 10).AddTicks(1234560)
        Dim dmtf As String = QuickFixEngineering.ToDmtfDateTime(original)
        Assert.StartsWith("20151215080910.123456", dmtf)
        ' 25 characters: 14 date-time digits, the dot, 6 fraction digits, a sign and a 3-digit
        ' offset in minutes.
        Assert.Equal(25, dmtf.Length)
        Assert.Equal(original, QuickFixEngineering.ToDateTime(dmtf))
    End Sub

    <Fact>
    Sub WildcardFieldsKeepTheirDefaultsAndNoShift()
        Assert.Equal(New Date(2015, 11, 12), QuickFixEngineering.ToDateTime("20151112******.******+***"))
        Assert.Equal(New Date(1, 1, 1, 10, 30, 0), QuickFixEngineering.ToDateTime("********103000.000000+***"))
    End Sub

    <Fact>
    Sub UtcOffsetIsShiftedToTheLocalZone()
        Dim written As New Date(2015, 11, 12, 10, 30, 0)
        ' -300 means five hours behind UTC, so 300 minutes are added to reach UTC and then the
        ' local zone's offset.
        Dim expected As Date = written.AddMinutes(TimeZone.CurrentTimeZone.GetUtcOffset(written).TotalMinutes + 300)
        Assert.Equal(expected, QuickFixEngineering.ToDateTime("20151112103000.000000-300"))
    End Sub

    <Theory>
    <InlineData("20151112103000.000000+0")>
    <InlineData("2015111210300x.000000+000")>
    Sub MalformedTextRaisesArgumentOutOfRange(text As String)
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() QuickFixEngineering.ToDateTime(text))
    End Sub

End Class
