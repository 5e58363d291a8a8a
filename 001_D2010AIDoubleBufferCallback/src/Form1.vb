' Runs a continuous double-buffered analog input acquisition on one data-acquisition card and
' plots each completed buffer as a voltage trace. Form1_Load shows Form2 to choose the card type
' and number, then registers the card, so it must run before any other driver call. button1_Click
' registers Callback with the driver, configures the channels, installs two unmanaged buffers and
' starts reading from channel 0. Each callback alternates between the buffers by the parity of
' index, scales the raw data into voltage_array, and redraws through UpdatePlot on the UI thread.
' Button2 stops the acquisition; closing the form also stops it if it is running, then releases
' the card and frees both buffers.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports D2K_DASK


Partial Public Class Form1

    Private m_dev As Short
    Private index As Integer
    Private count As Integer
    Private cardT As Integer
    Private cardnum As Integer
    ''' <summary>
    ''' 8000 bytes gives 2 bytes for each of the 4000 samples passed to D2K_AI_ContBufferSetup; both
    ''' buffers are freed in Form1_FormClosing.
    ''' </summary>
    Private data_buffer_0 As IntPtr = Marshal.AllocHGlobal(8000)
    Private data_buffer_1 As IntPtr = Marshal.AllocHGlobal(8000)
    ''' <summary>
    ''' An upper bound of 4000 gives 4001 elements; D2K_AI_ContVScale fills the first 4000, and
    ''' ShowData plots those.
    ''' </summary>
    Private voltage_array(4000) As Double

    ''' <summary>
    ''' Held in a field so the delegate given to the driver stays referenced for as long as
    ''' callbacks can arrive.
    ''' </summary>
    Private m_del As CallbackDelegate

    ''' <summary>
    ''' Maps the card-type index chosen in Form2 to the value passed to D2K_Register_Card, e.g.
    ''' SelectedIndex 2 sends 1.
    ''' </summary>
    Private card_value() As Integer = {4, 6, 1, 12, 13, 14, 5, 2, 3, 9, 10, 11, 7, 8}

    Private Sub ShowData(ByVal startidx As Long, ByVal acq_count As Long)

        Const xchnl As Long = 4
        Dim width As Long = picScreen.Width
        Dim height As Long = picScreen.Height
        Dim channel_index As Long
        Dim index As Long
        Dim last_x(xchnl - 1) As Long
        Dim last_y(xchnl - 1) As Long
        Dim x As Long
        Dim y As Long

        For channel_index = 0 To xchnl - 1 Step 1
            last_x(channel_index) = -1
            last_y(channel_index) = -1
        Next channel_index

        Using gr As Graphics = Graphics.FromImage(picScreen.Image)
            gr.FillRectangle(Brushes.Black, 0, 0, picScreen.Width, picScreen.Height)

            For index = 0 To acq_count - 1 Step 1
                channel_index = 0
                Dim data_index As Long = index Mod acq_count
                If (channel_index <> 0) Then
                    x = last_x(0)
                Else
                    ' Spreads the samples across the full width: with acq_count 4000 and width
                    ' 400, sample 1999 gives 1999*400/3999 ≈ 199.95, rounded to 200.
                    x = CLng(index * width / (acq_count - 1))
                End If
                ' Puts 0 V at mid-height, with 10 V filling each half: for height 200, 5 V gives
                ' 100 - 5*200/20 = 50.
                y = CLng(height / 2 - (voltage_array(data_index) * height) / 20.0)

                ' The first sample only sets the starting point; lines are drawn from the second
                ' sample onward.
                If (last_y(channel_index) <> -1) Then
                    gr.DrawLine(Pens.Yellow, last_x(channel_index), last_y(channel_index), x, y)
                End If
                last_x(channel_index) = x
                last_y(channel_index) = y
            Next index

            picScreen.Invalidate()
            picScreen.Update()
        End Using
    End Sub

    Private Delegate Sub MakeDelegate()

    Private Sub UpdatePlot()
        ' The driver may run Callback off the UI thread; Invoke blocks until the redraw has
        ' finished on the UI thread.
        If (Me.InvokeRequired) Then
            Dim d As New MakeDelegate(AddressOf UpdatePlot)
            Me.Invoke(d)
        Else
            ShowData(0, 4000)
        End If

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim form2 As New Form2
        form2.ShowDialog()
        cardT = form2.ComboBox1.SelectedIndex
        cardnum = form2.ComboBox2.SelectedIndex
        m_del = AddressOf Callback
        m_dev = D2K_Register_Card(card_value(cardT), cardnum)
        ' A negative handle means registration failed, and End stops the whole application.
        If m_dev < 0 Then
            MessageBox.Show("D2K_Register_Card error!")
            End
        End If

        picScreen.BackColor = Color.Black
        picScreen.Image = New Bitmap(picScreen.Width, picScreen.Height)
        count = 0
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Button2 is enabled only while acquisition runs, so the acquisition is cleared before the
        ' card is released.
        If Button2.Enabled Then
            Dim status As UInt32
            Dim curCount As UInt32
            D2K_AI_AsyncClear(m_dev, curCount, status)
        End If
        If m_dev >= 0 Then
            D2K_Release_Card(m_dev)
        End If
        Marshal.FreeHGlobal(data_buffer_0)
        Marshal.FreeHGlobal(data_buffer_1)
    End Sub

    Private Sub button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button1.Click
        'call function await callback return.

        button1.Enabled = False
        Button2.Enabled = True

        Dim BufferId0 As UShort
        Dim BufferId1 As UShort
        Dim ret As Short

        If (count) Then
            ret = D2K_AI_EventCallBack_x64(m_dev, 0, 1, m_del)
            If ret < 0 Then
                MessageBox.Show("D2K_AI_EventCallBack error!")
                Return
            End If
        End If

        ret = D2K_AI_EventCallBack_x64(m_dev, 1, 1, m_del)
        If ret < 0 Then
            MessageBox.Show("D2K_AI_EventCallBack error!")
            Return
        End If

        ret = D2K_AI_CH_Config(m_dev, -1, 1)
        If ret < 0 Then
            MessageBox.Show("D2K_AI_CH_Config error!")
            Return
        End If
        ret = D2K_AI_Config(m_dev, 0, 0, 0, 0, 1, 1)
        If ret < 0 Then
            MessageBox.Show("D2K_AI_Config error!")
            Return
        End If

        ' Double-buffer mode is set before both buffers are registered, and reading starts with
        ' BufferId0.
        ret = D2K_AI_AsyncDblBufferMode(m_dev, 255)
        If ret < 0 Then
            MessageBox.Show("D2K_AI_AsyncDblBufferMode error!")
            Return
        End If

        ret = D2K_AI_ContBufferSetup(m_dev, data_buffer_0, 4000, BufferId0)
        If ret < 0 Then
            MessageBox.Show("D2K_AI_ContBufferSetup error!")
            Return
        End If

        ret = D2K_AI_ContBufferSetup(m_dev, data_buffer_1, 4000, BufferId1)
        If ret < 0 Then
            MessageBox.Show("D2K_AI_ContBufferSetup error!")
            Return
        End If
        ' Resetting index makes the first callback scale data_buffer_0.
        index = 0

        ret = D2K_AI_ContReadChannel(m_dev, 0, BufferId0, 4000, 400, 400, 2)
        If (ret < 0) Then
            MessageBox.Show("D2K_AI_ContReadChannel error!")
            Return
        End If
    End Sub

    Sub Callback()
        Dim ret As Short
        ' An even index reads data_buffer_0 and an odd index reads data_buffer_1, so successive
        ' events alternate between the buffers.
        If (index Mod 2 = 0) Then
            ret = D2K_AI_ContVScale(m_dev, 1, data_buffer_0, voltage_array, 4000)
        Else
            ret = D2K_AI_ContVScale(m_dev, 1, data_buffer_1, voltage_array, 4000)
        End If

        If ret < 0 Then
            MessageBox.Show("D2K_AI_ContVScale error!")
            Return
        End If
        UpdatePlot()
        ' Incremented after plotting, so the next event reads the other buffer.
        index = index + 1
        count = 0
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim status As UInt32, curCount As UInt32

        Button2.Enabled = False

        ' Resetting index means a restart begins again with data_buffer_0.
        D2K_AI_AsyncClearEx(m_dev, curCount, status, 1)
        button1.Enabled = True
        index = 0
    End Sub
End Class
