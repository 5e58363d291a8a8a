Imports D2010_AI_Double_Buffer_Callback

Public Class DoubleBufferCallbackTests
    Inherits FormTest

    <Fact>
    Public Sub RegistersTheChosenCardAndReleasesItOnClose()
        AssertRegistersTheChosenCardAndReleasesItOnClose(New Form1, "picScreen")
    End Sub

    <Fact>
    Public Sub StartPlotsEachFilledBufferStopEndsItAndCloseReleasesWhileAcquiring()
        ' The amplitude is picked up when the next acquisition starts. At 4 V, AssertPeak expects
        ' the top yellow row at 0.3 of the height, which is row 60 ±1 on a 200-pixel picture.
        Environment.SetEnvironmentVariable("D2K_STUB_AMPLITUDE", "4")
        Dim form As New Form1
        Open(form)
        Dim picture As PictureBox = Find(Of PictureBox)(form, "picScreen")
        Dim start As Button = Find(Of Button)(form, "button1")
        ' A second, different plot shows that each filled buffer is drawn, not just the first.
        NextPlot(picture, StartForPlot(start, picture, 4), 4)

        Find(Of Button)(form, "Button2").PerformClick()
        AssertStill(picture)
        Assert.True(start.Enabled)

        StartForPlot(start, picture, 4)
        AssertReleasedOnClose(form)
    End Sub

End Class
