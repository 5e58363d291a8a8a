' Acquires a continuous double-buffered analog input on one channel and plots each filled buffer
' as a trace. Load registers the card picked in Form2 and creates the bitmap. The start button
' configures the input, sets up two unmanaged sample buffers and starts acquisition. Each timer
' tick polls for a filled half, scales the buffer for that turn into voltage_array and calls
' ShowData. The stop button clears the operation. index and fstop are shared across these
' handlers.
Imports System.Runtime.InteropServices

Public Class Form1
    Dim m_dev As Short
    Dim index As Integer
    Dim cardT As Integer
    Dim cardnum As Integer
    ''' <summary>
    ''' Each buffer is 8000 bytes, which fits the 4000 two-byte samples passed to ContBufferSetup
    ''' and ContVScale.
    ''' </summary>
    Dim data_buffer_0 As IntPtr = Marshal.AllocHGlobal(8000)
    Dim data_buffer_1 As IntPtr = Marshal.AllocHGlobal(8000)
    Dim voltage_array(4000) As Double
    Dim fstop As Integer
    ''' <summary>
    ''' Maps Form2's card-type combo index to the code passed to D2K_Register_Card, so its order
    ''' must match the combo's items.
    ''' </summary>
    Dim card_value() As Integer = {4, 6, 1, 12, 13, 14, 5, 2, 3, 9, 10, 11, 7, 8}
    Private Sub ShowData(ByVal startidx As Long, ByVal acq_count As Long)

        Dim s_pos_x(0 To 3), s_pos_y(0 To 3) As Long

        Dim i, ch_idx, x, y As Long
        Dim pic_width As Long = picScreen.Width
        Dim pic_height As Long = picScreen.Height

        ' A value of -1 marks a trace with no previous point, so the first sample draws no line.
        For i = 0 To 3
            s_pos_x(i) = -1
            s_pos_y(i) = -1
        Next

        Using g As Graphics = Graphics.FromImage(picScreen.Image)
            g.FillRectangle(Brushes.Black, 0, 0, picScreen.Width, picScreen.Height)

            For i = 0 To (acq_count - 1)

                ch_idx = 0
                If ch_idx <> 0 Then
                    x = s_pos_x(0)
                Else
                    ' ch_idx is always 0, so x spreads the samples across the width: with a width
                    ' of 400 and 4000 samples, i = 3999 gives x = 400.
                    x = (i * pic_width) / (acq_count - 1)
                End If
                ' A value of 0 maps to the vertical center, 10 maps to the top (y = 0) and -10
                ' maps to the bottom (y = pic_height).
                y = pic_height / 2 - voltage_array(i) * pic_height / (10 * 2)

                If s_pos_y(ch_idx) <> -1 Then
                    g.DrawLine(Pens.Yellow, s_pos_x(ch_idx), s_pos_y(ch_idx), x, y)
                End If

                s_pos_x(ch_idx) = x
                s_pos_y(ch_idx) = y
            Next
            picScreen.Invalidate()
            picScreen.Update()
        End Using
    End Sub
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Frm2 As Form2 = New Form2
        ' ShowDialog blocks until Form2 closes, so the indices read next are the user's choice.
        Frm2.ShowDialog()
        cardT = Frm2.ComboBox1.SelectedIndex
        cardnum = Frm2.ComboBox2.SelectedIndex
        m_dev = D2K_DASK.D2K_Register_Card(card_value(cardT), cardnum)
        ' A failed registration ends the application, because every later call needs m_dev.
        If (m_dev < 0) Then
            MessageBox.Show("D2K_Register_Card error!")
            End
        End If
        picScreen.BackColor = Color.Black
        ' ShowData draws into this bitmap, so it must exist before the first timer tick.
        picScreen.Image = New Bitmap(picScreen.Width, picScreen.Height)
    End Sub
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a registered card is released, and the buffers are freed after that release.
        If m_dev >= 0 Then
            D2K_DASK.D2K_Release_Card(m_dev)
        End If
        Marshal.FreeHGlobal(data_buffer_0)
        Marshal.FreeHGlobal(data_buffer_1)
    End Sub
    Private Sub button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button1.Click
        Dim ErrorCode As Short
        Dim bufId(0 To 1) As UShort
        'Configure channels
        ErrorCode = D2K_DASK.D2K_AI_CH_Config(m_dev, -1, 1)
        If (ErrorCode < 0) Then
            MessageBox.Show("D2K_AI_CH_Config error!")
            Exit Sub
        End If
        'Configure the AI circuitry
        ErrorCode = D2K_DASK.D2K_AI_Config(m_dev, 0, 0, 0, 0, 1, 1)
        If (ErrorCode < 0) Then
            MessageBox.Show("D2K_AI_Config error!")
            Exit Sub
        End If
        'Configure the AI circuitry double buffer mode
        ErrorCode = D2K_DASK.D2K_AI_AsyncDblBufferMode(m_dev, 255)
        If (ErrorCode < 0) Then
            MessageBox.Show("D2K_AI_AsyncDblBufferMode error!")
            Exit Sub
        End If
        'Set ContBufferSetup wrapper Function
        ErrorCode = D2K_DASK.D2K_AI_ContBufferSetup(m_dev, data_buffer_0, 4000, bufId(0))
        If (ErrorCode < 0) Then
            MessageBox.Show("D2K_AI_ContBufferSetup error!")
            Exit Sub
        End If

        'Set ContBufferSetup wrapper Function
        ErrorCode = D2K_DASK.D2K_AI_ContBufferSetup(m_dev, data_buffer_1, 4000, bufId(1))
        If (ErrorCode < 0) Then
            MessageBox.Show("D2K_AI_ContBufferSetup error!")
            Exit Sub
        End If

        ' Resetting index makes the first filled half read from data_buffer_0.
        index = 0
        fstop = 0
        'Start AI acquisition 
        ErrorCode = D2K_DASK.D2K_AI_ContReadChannel(m_dev, 0, bufId(0), 4000, 400, 400, 2)
        If (ErrorCode < 0) Then
            MessageBox.Show("D2K_AI_ContReadChannel error!")
            Exit Sub
        End If
        button1.Enabled = False
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim ErrorCode As Short
        Dim HalfReady As Byte
        Dim quadStatus As Byte

        ' A tick that was already queued after Button2 returns here without polling the cleared
        ' device.
        If fstop = 1 Then Exit Sub

        'Check AI acquisition status
        ErrorCode = D2K_DASK.D2K_AI_AsyncDblBufferHalfReady(m_dev, HalfReady, quadStatus)
        If (ErrorCode < 0) Then
            Timer1.Enabled = False
            MessageBox.Show("D2K_AI_AsyncCheck error!")
            Exit Sub
        End If

        ' HalfReady is nonzero only when a half-buffer is filled.
        If (HalfReady <> 0) Then

            ' Even counts read data_buffer_0 and odd counts read data_buffer_1, which matches the
            ' order in which the buffers were set up.
            If (index Mod 2 = 0) Then
                ErrorCode = D2K_DASK.D2K_AI_ContVScale(m_dev, 1, data_buffer_0, voltage_array, 4000)
            Else
                ErrorCode = D2K_DASK.D2K_AI_ContVScale(m_dev, 1, data_buffer_1, voltage_array, 4000)
            End If

            If (ErrorCode < 0) Then
                Timer1.Enabled = False
                MessageBox.Show("D2K_AI_ContVScale error!")
                Exit Sub
            End If

            ShowData(0, 4000)
            index += 1
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim stopped As UInteger
        Dim AccessCnt As UInteger

        ' The timer is stopped and fstop is set before the clear, so no further tick polls the
        ' device, and resetting index makes the next run start on buffer 0.
        Timer1.Enabled = False
        fstop = 1
        D2K_DASK.D2K_AI_AsyncClear(m_dev, stopped, AccessCnt)
        button1.Enabled = True
        index = 0
    End Sub
End Class
