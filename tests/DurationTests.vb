Imports ValmeZo

Public Class DurationTests

    <Fact>
    Public Sub LogDurationsPickTheirFormatFromTheLength()
        ' 3725 s is 1 h 2 min 5 s. 90061 s is one day plus 1:01:01, so the day is written ahead of
        ' a dot. With the argument 3, 1.5 s shows minutes, seconds and a fraction.
        Assert.Equal("01:02:05", TimeSpan.FromSeconds(3725).ToDurationString())
        Assert.Equal("1.01:01:01", TimeSpan.FromSeconds(90061).ToDurationString())
        Assert.Equal("00:01.5", TimeSpan.FromMilliseconds(1500).ToDurationString(3))
    End Sub

End Class
