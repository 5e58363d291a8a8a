''' <summary>
''' Reads one buffer of analog input from a card through D2K_DASK and plots it as a trace.
''' Form1_Load shows Form2 to pick the card type and number, maps the type index through card_value
''' and registers the card. button1 registers Callback with the driver, configures the channel and
''' starts a continuous read into data_buffer. Callback clears the acquisition, scales the raw
''' samples into voltage_array and calls UpdatePlot, which moves onto the UI thread before ShowData
''' draws. FormClosing releases the card and frees the unmanaged buffer.
''' </summary>
Public Class Form1
    Private m_dev As Int16
    Private cardT, cardnum As Integer
    ''' <summary>
    ''' Maps the Form2 type combo index to the code passed to D2K_Register_Card.
    ''' </summary>
    Private card_value() As Integer = New Integer() {4, 6, 1, 12, 13, 14, 5, 2, 3, 9, 10, 11, 7, 8}
    ''' <summary>
    ''' 2 bytes per sample times 1000 samples, matching the counts given to the buffer setup and the
    ''' scaling call.
    ''' </summary>
    Private data_buffer As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(2 * 1000)
    Dim voltage_array(1000 - 1) As Double

    ''' <summary>
    ''' Kept in a field so the delegate handed to native code stays reachable.
    ''' </summary>
    Private m_del As D2K_DASK.CallbackDelegate

    ''' <summary>
    ''' Each sample j maps to x = j*width/(acq_count-1) and y = height/2 - v*height/20, so ±10 V
    ''' spans the full height. With height 200, 5 V gives y = 50.
    ''' </summary>
    Private Sub ShowData(ByVal startidx As Long, ByVal acq_count As Long)
        Dim i, ch_idx, j As Long
        Dim last_x() As Long = New Long(3) {}
        Dim last_y() As Long = New Long(3) {}
        Dim width As Long = PicScreen.Width


        Dim height As Long = PicScreen.Height
        Dim x0, y0 As Long
        For i = 0 To 3
            last_x(i) = -1
            last_y(i) = -1
        Next i
        Using g As Graphics = Graphics.FromImage(PicScreen.Image)
            g.FillRectangle(Brushes.Black, 0, 0, PicScreen.Width, PicScreen.Height)
            For j = 0 To acq_count - 1
                ch_idx = 0
                If ch_idx <> 0 Then
                    x0 = last_x(0)
                Else
                    x0 = CLng(j * width / (acq_count - 1))
                End If
                y0 = CLng(height / 2 - (voltage_array(j) * height / 20.0))
                ' The first point has no predecessor, so no line is drawn for it.
                If last_y(ch_idx) <> -1 Then
                    g.DrawLine(Pens.Yellow, last_x(ch_idx), last_y(ch_idx), x0, y0)
                End If

                last_x(ch_idx) = x0
                last_y(ch_idx) = y0

            Next j
            ' Forces an immediate repaint of the bitmap just drawn.
            PicScreen.Invalidate()
            PicScreen.Update()
        End Using

    End Sub

    Private Sub UpdatePlot()
        ' The driver may call Callback off the UI thread, and Invoke re-enters here on it.
        If InvokeRequired Then
            Invoke(New MakeDelegate(AddressOf UpdatePlot))

        Else
            ShowData(0, 1000)
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dlg As Form2 = New Form2
        dlg.ShowDialog()
        cardT = dlg.ComboBox1.SelectedIndex
        cardnum = dlg.ComboBox2.SelectedIndex
        m_del = AddressOf Callback
        ' A negative handle means registration failed, and End quits the program.
        m_dev = D2K_DASK.D2K_Register_Card(card_value(cardT), cardnum)
        If (m_dev < 0) Then
            MessageBox.Show("D2K_Register_Card error!")
            End
        End If
        PicScreen.BackColor = Color.Black
        PicScreen.Image = New Bitmap(PicScreen.Width, PicScreen.Height)
    End Sub


    Private Sub Form1_FormClosing(ByVal sender As Object, _
   ByVal e As System.Windows.Forms.FormClosingEventArgs) _
   Handles Me.FormClosing
        If (m_dev >= 0) Then
            D2K_DASK.D2K_Release_Card(m_dev)
        End If
        Runtime.InteropServices.Marshal.FreeHGlobal(data_buffer)
    End Sub
    Private Sub button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button1.Click
        Dim err As Int16
        Dim buffer_id As UInt16

        D2K_DASK.D2K_AI_EventCallBack_x64(m_dev, 1, 0, m_del)

        err = D2K_DASK.D2K_AI_CH_Config(m_dev, -1, 1)
        If (err < 0) Then
            MessageBox.Show("D2K_AI_CH_Config error!")
            Exit Sub
        End If

        err = D2K_DASK.D2K_AI_Config(m_dev, 0, 0, 0, 0, 1, 1)
        If (err < 0) Then
            MessageBox.Show("D2K_AI_Config error!")
            Exit Sub
        End If

        ' Registers data_buffer with the driver and returns the buffer_id that the read uses.
        err = D2K_DASK.D2K_AI_ContBufferSetup(m_dev, _
       Me.data_buffer, 1000, buffer_id)
        If (err < 0) Then
            MessageBox.Show("D2K_AI_ContBufferSetup error!")
            Exit Sub
        End If

        err = D2K_DASK.D2K_AI_ContReadChannel(m_dev, _
        0, buffer_id, 1000, 400, 400, 2)
        If (err < 0) Then
            MessageBox.Show("D2K_AI_ContReadChannel error!")
            Exit Sub
        End If
    End Sub


    Sub Callback()
        Dim err As Int16
        Dim iStartSegment, iWrapPoint As UInt32
        ' Ends the asynchronous read before its data is scaled.
        err = D2K_DASK.D2K_AI_AsyncClear(m_dev, iStartSegment, iWrapPoint)
        If (err < 0) Then
            MessageBox.Show("D2K_AI_AsyncClear error!")
            Exit Sub
        End If

        ' Converts the 1000 raw samples in data_buffer into volts in voltage_array for ShowData.
        err = D2K_DASK.D2K_AI_ContVScale(m_dev, _
       1, data_buffer, voltage_array, 1000)
        If (err < 0) Then
            MessageBox.Show("D2K_AI_ContVScale error!")
            Exit Sub
        End If
        UpdatePlot()
    End Sub

    Private Delegate Sub MakeDelegate()

End Class
