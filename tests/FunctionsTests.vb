Public Class FunctionsTests
    Public Sub New()
        UseGermanCulture()
    End Sub

    <Fact>
    Public Sub B4_round_half_away_from_zero()
        Assert.Equal(1.3, functions.pusf_round(1.25, 1))
        Assert.Equal(-1.3, functions.pusf_round(-1.25, 1))
    End Sub
End Class
