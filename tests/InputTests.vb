Imports Brick
Imports Helpers
Imports Xunit

''' <summary>
''' The number box rule (NumberBoxRules.LimitedText with the box's Class_ValueSetting Tag) that the text
''' check, the wheel and the Up/Down keys share.
''' </summary>
Public Class InputTests

    ''' <summary>
    ''' A typed number within the limits stays exactly as typed, so typing is not disturbed.
    ''' </summary>
    <Fact>
    Public Sub TypedNumberWithinLimits_StaysAsTyped()
        Dim Joint As New Class_ValueSetting(0, 100, 1, "0.#")
        Assert.Equal("12", NumberBoxRules.LimitedText("12", Joint))
    End Sub

    ''' <summary>
    ''' Shadow width at most twice the corner: with corner 4 the window sets MaxVal 8, and 9 becomes 8.
    ''' </summary>
    <Fact>
    Public Sub NumberAboveMaximum_BecomesMaximumInFormat()
        Dim Shadow As New Class_ValueSetting(0, -1, 0.5, "0.#")
        Shadow.MaxVal = 2 * 4
        Assert.Equal("8", NumberBoxRules.LimitedText("9", Shadow))
    End Sub

    ''' <summary>
    ''' The window code converts the box right after the check, so an empty or non-numeric text
    ''' must become a number: the minimum.
    ''' </summary>
    <Fact>
    Public Sub TextThatIsNoNumber_BecomesMinimum()
        Dim Count As New Class_ValueSetting(1, 99, 1, "0")
        Assert.Equal("1", NumberBoxRules.LimitedText("", Count))
        Assert.Equal(1.0, CDbl(NumberBoxRules.LimitedText("x", Count)))
    End Sub

    ''' <summary>
    ''' MaxVal below MinVal means no maximum: -1 (no texture loaded) and an outer radius whose
    ''' minimum (inner radius plus stone width) has passed its maximum.
    ''' </summary>
    <Fact>
    Public Sub MaximumBelowMinimum_MeansNoMaximum()
        Dim StoneHeight As New Class_ValueSetting(1, -1, 1, "0")
        Assert.Equal("5000", NumberBoxRules.LimitedText("5000", StoneHeight))

        Dim Outer As New Class_ValueSetting(1, 10000, 1, "0")
        Outer.MinVal = 9990 + 66
        Assert.Equal("10056", NumberBoxRules.LimitedText("120", Outer))
    End Sub

    ''' <summary>
    ''' The wheel steps by StepWidth and stops at the limits instead of passing them.
    ''' </summary>
    <Fact>
    Public Sub StepAtTheLimit_StaysAtTheLimit()
        Dim EndAngle As New Class_ValueSetting(1, 360, 1, "0")
        Assert.Equal("181", NumberBoxRules.LimitedText("180", EndAngle, EndAngle.StepWidth))
        Assert.Equal("360", NumberBoxRules.LimitedText("360", EndAngle, EndAngle.StepWidth))
        Assert.Equal("1", NumberBoxRules.LimitedText("1", EndAngle, -EndAngle.StepWidth))
    End Sub

End Class
