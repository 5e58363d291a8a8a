Imports D2010_AI_Double_Buffer_Check

Public Class DoubleBufferCheckTests
    Inherits FormTest

    <Fact>
    Public Sub RegistersTheChosenCardAndReleasesItOnClose()
        AssertRegistersTheChosenCardAndReleasesItOnClose(New Form1, "picScreen")
    End Sub

    <Fact>
    Public Sub TimerPlotsEachFilledHalfAndStopEndsIt()
        ' At 6 V the expected peak row is H/2 − 6·H/20 = 0.2·H, which is row 40 ±1 for a
        ' 200-pixel-high picture.
        Environment.SetEnvironmentVariable("D2K_STUB_AMPLITUDE", "6")
        Dim form As New Form1
        Open(form)
        Dim picture As PictureBox = Find(Of PictureBox)(form, "picScreen")
        Dim start As Button = Find(Of Button)(form, "button1")
        NextPlot(picture, StartForPlot(start, picture, 6), 6)
        ' Start stays disabled while the acquisition runs, and the test expects it enabled again
        ' after Button2.
        Assert.False(start.Enabled)

        Find(Of Button)(form, "Button2").PerformClick()
        AssertStill(picture)
        Assert.True(start.Enabled)
        form.Close()
    End Sub

End Class
