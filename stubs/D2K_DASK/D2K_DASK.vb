' Stand-in for the data-acquisition card and its driver API, which can't be had here. It holds
' one card of each type 1 to 14 at card number 0 (its handle is the type less 1). Channel 0 of
' each sees a sine wave of 300 samples a period whose amplitude in volts is read from
' D2K_STUB_AMPLITUDE when an acquisition starts (5 when unset). Acquisitions run on a background
' thread of the stand-in's own, at the pace of a 40 MHz timebase, and raise the callbacks there.
Public Module D2K_DASK

    Public Delegate Sub CallbackDelegate()

    Private Const NoError As Short = 0
    Private Const ErrorCardRefused As Short = -1
    Private Const ErrorCardNotRegistered As Short = -2
    Private Const ErrorInvalidArgument As Short = -3
    Private Const ErrorBusy As Short = -4

    Private Const Bipolar10 As UShort = 1
    Private Const TimeBase As Double = 40000000.0
    Private Const Period As Double = 300
    Private Const AsyncOp As UShort = 2

    Private Class Card
        Public Ranges As New Dictionary(Of Integer, UShort)
        Public DoubleBuffer As Boolean
        Public Buffers As New List(Of KeyValuePair(Of IntPtr, UInteger))
        ' Index 0: the acquisition has ended; index 1: a double-buffer half is filled.
        Public Callbacks(1) As CallbackDelegate
        ' The token of the acquisition under way, Nothing when there is none.
        Public Running As Object
        Public HalfReady As Integer
        Public Position As UInteger
        Public Transferred As UInteger
        Public Phase As Long
    End Class

    Private ReadOnly Cards(13) As Card
    Private ReadOnly CardLock As New Object

    Private Function Registered(ByVal handle As UShort) As Card
        If handle > Cards.Length - 1 Then Return Nothing
        Return Cards(handle)
    End Function

    Public Function D2K_Register_Card(ByVal cardType As UShort, ByVal cardNumber As UShort) As Short
        SyncLock CardLock
            If cardType < 1 OrElse cardType > Cards.Length OrElse cardNumber <> 0 OrElse Cards(cardType - 1) IsNot Nothing Then
                Return ErrorCardRefused
            End If
            Cards(cardType - 1) = New Card
            Return CShort(cardType - 1)
        End SyncLock
    End Function

    Public Function D2K_Release_Card(ByVal handle As UShort) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            card.Running = Nothing
            Cards(handle) = Nothing
            Return NoError
        End SyncLock
    End Function

    Public Function D2K_AI_CH_Config(ByVal handle As UShort, ByVal channel As Short, ByVal range As UShort) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            If channel = -1 Then card.Ranges.Clear()
            card.Ranges(channel) = range
            Return NoError
        End SyncLock
    End Function

    ''' <summary>
    ''' Of these arguments only autoResetBuf has an effect in this stub, and it drops the buffers
    ''' set up so far; the library also applies configCtrl, trigCtrl, midOrDlyScans, mCnt and
    ''' reTrgCnt to set up the card's input and triggering.
    ''' </summary>
    Public Function D2K_AI_Config(ByVal handle As UShort, ByVal configCtrl As UShort, ByVal trigCtrl As UInteger, ByVal midOrDlyScans As UInteger, ByVal mCnt As UShort, ByVal reTrgCnt As UShort, ByVal autoResetBuf As Boolean) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            If autoResetBuf Then card.Buffers.Clear()
            Return NoError
        End SyncLock
    End Function

    Public Function D2K_AI_AsyncDblBufferMode(ByVal handle As UShort, ByVal enable As Boolean) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            card.DoubleBuffer = enable
            Return NoError
        End SyncLock
    End Function

    Public Function D2K_AI_ContBufferSetup(ByVal handle As UShort, ByVal buffer As IntPtr, ByVal count As UInteger, ByRef bufferId As UShort) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            card.Buffers.Add(New KeyValuePair(Of IntPtr, UInteger)(buffer, count))
            bufferId = CUShort(card.Buffers.Count - 1)
            Return NoError
        End SyncLock
    End Function

    Public Function D2K_AI_EventCallBack_x64(ByVal handle As UShort, ByVal mode As Short, ByVal eventType As Short, ByVal callback As CallbackDelegate) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            If eventType < 0 OrElse eventType > 1 Then Return ErrorInvalidArgument
            card.Callbacks(eventType) = If(mode = 1, callback, Nothing)
            Return NoError
        End SyncLock
    End Function

    Public Function D2K_AI_ContReadChannel(ByVal handle As UShort, ByVal channel As UShort, ByVal bufferId As UShort, ByVal readCount As UInteger, ByVal scanInterval As UInteger, ByVal sampleInterval As UInteger, ByVal syncMode As UShort) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            If card.Running IsNot Nothing Then Return ErrorBusy
            Dim range As UShort
            If Not card.Ranges.TryGetValue(channel, range) Then card.Ranges.TryGetValue(-1, range)
            ' This stub accepts only an asynchronous read on a channel set to the ±10 V range and
            ' returns an argument error for anything else, whereas the library also runs
            ' synchronous reads and uses the card's other input ranges.
            If syncMode <> AsyncOp OrElse bufferId >= card.Buffers.Count OrElse range <> Bipolar10 OrElse scanInterval = 0 Then
                Return ErrorInvalidArgument
            End If
            Dim setting As String = Environment.GetEnvironmentVariable("D2K_STUB_AMPLITUDE")
            Dim amplitude As Double = If(setting Is Nothing, 5, Double.Parse(setting, Globalization.CultureInfo.InvariantCulture))
            If channel <> 0 Then amplitude = 0
            Dim token As New Object
            Dim buffers() As KeyValuePair(Of IntPtr, UInteger) = card.Buffers.ToArray()
            card.Running = token
            card.HalfReady = 0
            card.Position = 0
            card.Transferred = 0
            Dim worker As New Thread(Sub() Acquire(card, token, buffers, bufferId, scanInterval, amplitude))
            worker.IsBackground = True
            worker.Start()
            Return NoError
        End SyncLock
    End Function

    ' Writes the samples that are due into the buffer being filled; a filled buffer raises its
    ' event outside the lock, so that a callback may clear the acquisition or wait for the UI.
    Private Sub Acquire(ByVal card As Card, ByVal token As Object, ByVal buffers() As KeyValuePair(Of IntPtr, UInteger), ByVal bufferId As Integer, ByVal interval As UInteger, ByVal amplitude As Double)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Dim written As Long = 0
        Do
            Thread.Sleep(1)
            Dim callback As CallbackDelegate = Nothing
            SyncLock CardLock
                If card.Running IsNot token Then Return
                Dim due As Long = CLng(Math.Floor(clock.Elapsed.TotalSeconds * TimeBase / interval))
                Dim buffer As KeyValuePair(Of IntPtr, UInteger) = buffers(bufferId)
                While written < due AndAlso card.Position < buffer.Value
                    Dim volts As Double = amplitude * Math.Sin(2 * Math.PI * card.Phase / Period)
                    Marshal.WriteInt16(buffer.Key, CInt(card.Position) * 2, CShort(Math.Max(-32767, Math.Min(32767, volts * 32767 / 10))))
                    card.Phase += 1
                    card.Position += 1UI
                    card.Transferred += 1UI
                    written += 1
                End While
                If card.Position = buffer.Value Then
                    card.Position = 0
                    If card.DoubleBuffer Then
                        card.HalfReady += 1
                        callback = card.Callbacks(1)
                        bufferId = (bufferId + 1) Mod buffers.Length
                    Else
                        card.Running = Nothing
                        callback = card.Callbacks(0)
                    End If
                End If
            End SyncLock
            If callback IsNot Nothing Then callback()
        Loop
    End Sub

    Public Function D2K_AI_AsyncDblBufferHalfReady(ByVal handle As UShort, ByRef halfReady As Byte, ByRef stopFlag As Byte) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            halfReady = If(card.HalfReady > 0, CByte(1), CByte(0))
            If card.HalfReady > 0 Then card.HalfReady -= 1
            stopFlag = If(card.Running Is Nothing, CByte(1), CByte(0))
            Return NoError
        End SyncLock
    End Function

    Public Function D2K_AI_ContVScale(ByVal handle As UShort, ByVal range As UShort, ByVal buffer As IntPtr, ByVal volts() As Double, ByVal count As UInteger) As Short
        SyncLock CardLock
            If Registered(handle) Is Nothing Then Return ErrorCardNotRegistered
            ' Only the ±10 V range is scaled in this stub and any other range gets an argument
            ' error, whereas the library scales each range the card offers.
            If range <> Bipolar10 Then Return ErrorInvalidArgument
            For i As Integer = 0 To CInt(count) - 1
                volts(i) = Marshal.ReadInt16(buffer, i * 2) * 10 / 32767
            Next
            Return NoError
        End SyncLock
    End Function

    ' Stops the acquisition without waiting for a callback that is running, and reports where the
    ' buffer being filled stands and how many samples were transferred.
    Public Function D2K_AI_AsyncClear(ByVal handle As UShort, ByRef startPos As UInteger, ByRef accessCount As UInteger) As Short
        SyncLock CardLock
            Dim card As Card = Registered(handle)
            If card Is Nothing Then Return ErrorCardNotRegistered
            card.Running = Nothing
            startPos = card.Position
            accessCount = card.Transferred
            Return NoError
        End SyncLock
    End Function

    Public Function D2K_AI_AsyncClearEx(ByVal handle As UShort, ByRef startPos As UInteger, ByRef accessCount As UInteger, ByVal mode As UInteger) As Short
        Return D2K_AI_AsyncClear(handle, startPos, accessCount)
    End Function

End Module
