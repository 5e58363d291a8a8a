Imports D2010_AI_Single_Buffer_Callback

Public Class SingleBufferCallbackTests
    Inherits FormTest

    <Fact>
    Public Sub RegistersTheChosenCardAndReleasesItOnClose()
        AssertRegistersTheChosenCardAndReleasesItOnClose(New Form1, "PicScreen")
    End Sub

    <Fact>
    Public Sub EachStartPlotsOneAcquisitionWhenItEnds()
        Environment.SetEnvironmentVariable("D2K_STUB_AMPLITUDE", "3")
        Dim form As New Form1
        Open(form)
        Dim picture As PictureBox = Find(Of PictureBox)(form, "PicScreen")
        Dim start As Button = Find(Of Button)(form, "button1")
        ' Each Start gives one plot. AssertStill checks that nothing more is drawn after it, so
        ' the second Start must bring its own plot.
        StartForPlot(start, picture, 3)
        AssertStill(picture)
        StartForPlot(start, picture, 3)
        form.Close()
    End Sub

End Class
