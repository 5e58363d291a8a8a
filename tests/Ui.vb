' The stand-in's cards are shared by the whole test process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives a program's Form1 as its user would.
Module Ui

    ' Form2 lists "2010" third; Form1's card_value maps it to card type 1.
    Public Const TypeIndex As Integer = 2
    Public Const CardType As Integer = 1

    ' Shows Form1; a timer answers its card dialog with TypeIndex and card 0.
    Public Sub Open(ByVal form As Form)
        Dim answer As New Windows.Forms.Timer With {.Interval = 20}
        AddHandler answer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms
                    If dialog.Name = "Form2" Then
                        answer.Stop()
                        CType(dialog.Controls("ComboBox1"), ComboBox).SelectedIndex = TypeIndex
                        CType(dialog.Controls("ComboBox2"), ComboBox).SelectedIndex = 0
                        CType(dialog.Controls("Button1"), Button).PerformClick()
                        Exit For
                    End If
                Next
            End Sub
        answer.Start()
        form.Show()
        answer.Dispose()
    End Sub

    Public Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls(name), T)
    End Function

    ' Pumps the form's messages until the condition holds or 5 s pass.
    Public Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not condition() AndAlso clock.ElapsedMilliseconds < 5000
            Pump(10)
        End While
        Return condition()
    End Function

    Public Sub Pump(ByVal milliseconds As Integer)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Thread.Sleep(2)
        Loop While clock.ElapsedMilliseconds < milliseconds
    End Sub

    ' The picture's bitmap as PNG bytes, to tell one plot from another.
    Public Function Plot(ByVal picture As PictureBox) As String
        Using stream As New IO.MemoryStream()
            picture.Image.Save(stream, Imaging.ImageFormat.Png)
            Return Convert.ToBase64String(stream.ToArray())
        End Using
    End Function

    ' The highest row of the picture's bitmap that holds a yellow pixel, or -1.
    Public Function TopYellowRow(ByVal picture As PictureBox) As Integer
        Dim image As Bitmap = CType(picture.Image, Bitmap)
        For y As Integer = 0 To image.Height - 1
            For x As Integer = 0 To image.Width - 1
                Dim pixel As Color = image.GetPixel(x, y)
                If pixel.R > 128 AndAlso pixel.G > 128 AndAlso pixel.B < 128 Then Return y
            Next
        Next
        Return -1
    End Function

    ' Asserts the plot of a sine of the given amplitude as ShowData maps ±10 V onto the height.
    Public Sub AssertPeak(ByVal picture As PictureBox, ByVal amplitude As Double)
        Dim expected As Double = picture.Height / 2 - amplitude * picture.Height / 20
        Assert.InRange(TopYellowRow(picture), expected - 1, expected + 1)
    End Sub

    ' Waits for a plot other than the previous one, asserts its peak and returns it.
    Public Function NextPlot(ByVal picture As PictureBox, ByVal previous As String, ByVal amplitude As Double) As String
        Assert.True(WaitFor(Function() Plot(picture) <> previous))
        AssertPeak(picture, amplitude)
        Return Plot(picture)
    End Function

    ' Clicks Start and returns the first plot that follows.
    Public Function StartForPlot(ByVal start As Button, ByVal picture As PictureBox, ByVal amplitude As Double) As String
        Dim before As String = Plot(picture)
        start.PerformClick()
        Return NextPlot(picture, before, amplitude)
    End Function

    ' Asserts that the plot no longer changes, once what was under way is drawn.
    Public Sub AssertStill(ByVal picture As PictureBox)
        Pump(200)
        Dim still As String = Plot(picture)
        Pump(300)
        Assert.Equal(still, Plot(picture))
    End Sub

    ' The card dialog registers the chosen card and the picture gets its bitmap; closing releases it.
    Public Sub AssertRegistersTheChosenCardAndReleasesItOnClose(ByVal form As Form, ByVal pictureName As String)
        Open(form)
        Assert.NotNull(Find(Of PictureBox)(form, pictureName).Image)
        AssertReleasedOnClose(form)
    End Sub

    ' Asserts that this very card is registered, closes the form and asserts that it was released.
    Public Sub AssertReleasedOnClose(ByVal form As Form)
        Assert.True(D2K_DASK.D2K_Register_Card(CardType, 0) < 0)
        form.Close()
        Dim handle As Short = D2K_DASK.D2K_Register_Card(CardType, 0)
        Assert.True(handle >= 0)
        D2K_DASK.D2K_Release_Card(handle)
    End Sub

End Module

' Closes the forms that a failed test left open, so that their card is released for the next test.
Public MustInherit Class FormTest
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToArray()
            form.Close()
        Next
    End Sub

End Class
