' Pulls snapshots of a 64-bit data array from an ADwin system and turns the byte-packed log
' records inside them into text lines grouped by key or channel. ReadData queues each raw
' snapshot. InterpretHeader then reads the first three words for the write counter, run state and
' log type, and queues a Log naming the new byte range. InterpretLogs decodes that range with the
' record decoder the header picked. The calls must come in that order; newIntLog and newByteLog
' mark which queue may hold work, and readI and bytesWritten carry positions from one snapshot to
' the next.
Imports ADwin
Imports System.Runtime.InteropServices
Imports System.Text

Public Class cLogData
    ''' <summary>
    ''' Byte offset of the first log byte: the header words i(0), i(1) and i(2) fill bytes 0 to 23,
    ''' and decoding restarts here after a wrap.
    ''' </summary>
    Public Const startRead As Integer = 24 '320 / 8

    ''' <summary>
    ''' Selects bits 3 and 4 of a LoopBFIValues flag byte, so after the shift by 3 the channel is 0
    ''' to 3.
    ''' </summary>
    Private Const channelMask As UInt32 = 24 'vorerst 2 die äußeren für start ende abgezogen
    ''' <summary>
    ''' Low three bits of the flag byte give the key 0 to 7, which is looked up in iValuePairs for a
    ''' name.
    ''' </summary>
    Private Const keyMask As UInt32 = 7
    ''' <summary>
    ''' Bits 5, 6 and 7 of the flag byte say whether a timer, a process number and an Int32 value
    ''' (instead of a Single) follow.
    ''' </summary>
    Private Const timerMask As UInt32 = 32
    Private Const procNumMask As UInt32 = 64
    Private Const isIntMask As UInt32 = 128

    ''' <summary>
    ''' On a little-endian host these two masks cover the same two bytes of a 64-bit word that
    ''' InterpretHeader takes from i(2) as state and log type.
    ''' </summary>
    Private Const runningMask As UInt64 = 255 'max 256 threads
    Private Const debugTypeMask As UInt64 = 65280
    ''' <summary>
    ''' Split i(1) into the write position (low 32 bits) and the end-marker length (high 32 bits).
    ''' </summary>
    Private Const writeMask As UInt64 = 4294967295UL
    Private Const lengthMask As UInt64 = 18446744069414584320UL

    ''' <summary>
    ''' Byte offset where decoding of the next snapshot starts; each Log takes it as Read, and it
    ''' then moves to that Log's Write.
    ''' </summary>
    Private Shared readI As Integer = startRead
    Public Shared newIntLog As Boolean = False
    Public Shared newByteLog As Boolean = False
    Public Shared printTime As Boolean = False
    Public Shared printProcess As Boolean = False
    Public Shared bufferOverflow As Boolean = False
    Public Shared newStart As Boolean = False
    Public Shared bufferOverflowCount As Integer = 0
    ''' <summary>
    ''' Display names for BFI keys 0 to 7; a key without an entry prints as its number.
    ''' </summary>
    Public Shared iValuePairs As New SortedList(Of Integer, String)()
    ''' <summary>
    ''' Last value of the device's byte counter i(0), used to skip unchanged snapshots and to detect
    ''' restarts and overflow.
    ''' </summary>
    Private Shared bytesWritten As UInt64 = 0
    Private Shared ReadOnly readLogs As New Queue(Of Int64())(10)
    ''' <summary>
    ''' Headers waiting for InterpretLogs; both enqueue and dequeue are done under SyncLock.
    ''' </summary>
    Private Shared ReadOnly Logs As New Concurrent.ConcurrentQueue(Of Log)

    ''' <summary>
    ''' Set by a state-1 header and cleared by a state-2 header, so that start and stop are each
    ''' reported once.
    ''' </summary>
    Private Shared processRunning As Boolean = False

    ''' <summary>
    ''' Reads the whole of array 248 as Int64 values and returns -1 on success; if the driver
    ''' throws, it returns the ADwin error number and queues nothing.
    ''' </summary>
    Public Shared Function ReadData(ByVal ADw As Driver.ADwinSystem) As Integer
        Dim neu As Int64()
        Try
            neu = ADw.Datas(248).GetAsInt64(0)
        Catch e As Driver.ADwinSystemException
            Return e.ErrorNumber
        End Try
        readLogs.Enqueue(neu)
        newIntLog = True
        Return -1
    End Function

    ''' <summary>
    ''' SetADwinState is the print window's state setter (twOutputControl.SetADwinState).
    ''' </summary>
    Public Shared Sub InterpretHeader(SetADwinState As Action(Of ADwinState))
        ' With no snapshot pending, the flag is cleared so the caller stops calling this step.
        If readLogs.Count = 0 Then
            newIntLog = False
            Return
        End If
        Dim i As Long()
        i = readLogs.Dequeue

        ' Byte 0 of header word 2 is the run state and byte 1 is the log type that picks the
        ' decoder.
        Dim writes As Byte() = BitConverter.GetBytes(i(2))
        Dim state As Byte = writes(0)
        Dim logType As Byte = writes(1)
        ' An unchanged counter means no new data, so the snapshot is dropped before its state is
        ' looked at.
        If bytesWritten = CULng(i(0)) Then
            Return
        ElseIf CULng(i(0)) < bytesWritten Then
            ' A counter lower than before means the device began counting again, so the snapshot
            ' is treated as a start.
            state = 1
        End If

        If bytesWritten < CULng(i(0)) Then
            Dim diff As UInt64 = CULng(i(0)) - bytesWritten
            ' Example: the counter moves from 100 to 5000 with a 500-element (4000-byte) snapshot,
            ' so diff 4900 > 4000 sets the overflow flag.
            If diff > CULng(i.Length) * 8 Then
                bufferOverflow = True
            End If
        End If
        ' Stored before the state switch; a fresh start in case 1 resets it to 0, so the next
        ' snapshot counts from zero.
        bytesWritten = CULng(i(0))
        Select Case state
            Case 0
                Return
            Case 1
                If Not processRunning Then
                    bytesWritten = 0
                    bufferOverflow = False
                    newStart = True
                    SetADwinState(ADwinState.Running)
                End If
                processRunning = True
            Case 2
                If Not processRunning Then
                    ' A stop with no running process decodes nothing and sends the next read back
                    ' to the first log byte.
                    readI = startRead
                    Return
                Else
                    processRunning = False
                    ' A stop of a running process reports Booted and still goes on, so the bytes
                    ' written before the stop are decoded.
                    SetADwinState(ADwinState.Booted)
                End If
            Case Else
                Return
        End Select

        ' Log type 0 selects null-terminated text records and 1 selects flag-byte records; any
        ' other type queues nothing, although bytesWritten has already moved on.
        Dim delLoop As LoopValues
        Select Case logType
            Case 0
                delLoop = AddressOf LoopStrValues
            Case 1
                delLoop = AddressOf LoopBFIValues
            Case Else
                Return
        End Select

        Dim write As Integer = BitConverter.ToUInt64(BitConverter.GetBytes(i(1) And writeMask), 0)
        Dim tempLength As UInt64 = BitConverter.ToUInt64(BitConverter.GetBytes(i(1)), 0) And lengthMask
        ' The shift by 32 moves the high half down; for example, i(1) = &H00000190000000C8 gives
        ' write 200 and length 400.
        Dim read As Integer = BitConverter.ToInt32(BitConverter.GetBytes(tempLength >> 32), 0)
        Dim length As Integer
        length = read
        ' The new range starts where the previous Log ended, not at a position sent by the device.
        read = readI
        Dim neu As New Log(write, read, length, i, delLoop)
        readI = write
        SyncLock Logs
            Logs.Enqueue(neu)
        End SyncLock
        newByteLog = True
    End Sub

    ''' <summary>
    ''' Decodes the oldest queued Log into lines keyed by record key or channel, with key -1 holding
    ''' every line prefixed with its key. It returns False when nothing was queued or the range is
    ''' empty; logsStr is a new dictionary either way.
    ''' </summary>
    Public Shared Function InterpretLogs(<Out> ByRef logsStr As Dictionary(Of Integer, List(Of String))) As Boolean
        logsStr = New Dictionary(Of Integer, List(Of String))() From {
            {-1, New List(Of String)()}
            }

        Dim structureLog As Byte()
        Dim temp As Log
        SyncLock Logs
            If Not Logs.TryDequeue(temp) Then
                newByteLog = False
                Return False
            End If
        End SyncLock

        ' Reinterprets the Int64 snapshot as bytes, 8 per element, so that records can start at
        ' any byte offset.
        ReDim structureLog((temp.LogsI.Length * 8) - 1)
        Buffer.BlockCopy(temp.LogsI, 0, structureLog, 0, structureLog.Length)
        ' Equal positions give an empty range, so nothing is decoded.
        If temp.Read = temp.Write Then
            Return False
        End If
        If temp.Write < temp.Read Then
            '#Diese schleife muss auch bei n-C vom ende des buffers bis zum endmarker mit durchlaufen werden
            '#Da die read position aktualisiert werden muss.
            'Length enthält normalweise die gleichen werte wie Write
            'falls zwischen bei read und write jedoch ein segmentwechsel (n-C) liegt liest der converter weiter als write steht
            'den maximalen wert gibt der converter für die position des endmarkers aus
            ' Read at the end marker (the last stretch ended there) decodes only the start.
            If temp.Read < temp.Length Then temp.LoopValue.Invoke(temp.Read, temp.Length, structureLog, logsStr)
            ' For example, with Read 900, Length 1000 and Write 100, the two calls decode 900 to
            ' 1000 and then 24 to 100.
            temp.LoopValue.Invoke(startRead, temp.Write, structureLog, logsStr)
        Else
            temp.LoopValue.Invoke(temp.Read, temp.Write, structureLog, logsStr)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Common signature of the record decoders, which read bytes from start up to stop and append
    ''' lines to logs.
    ''' </summary>
    Private Delegate Sub LoopValues(start As Integer, [stop] As Integer, values As Byte(), ByRef logs As Dictionary(Of Integer, List(Of String)))

    ''' <summary>
    ''' Each record is a 14-byte header (process byte, key byte, Int64 timer, Single) followed by
    ''' text up to a 0 terminator. The next header follows the terminator directly, which is why i
    ''' jumps by 15; start must point at a header.
    ''' </summary>
    Private Shared Sub LoopStrValues(start As Integer, [stop] As Integer, values As Byte(), ByRef logs As Dictionary(Of Integer, List(Of String)))
        Dim proc As Byte = values(start)
        Dim key As Byte = values(start + 1)
        Dim timer As Int64 = BitConverter.ToInt64(values, start + 2)
        Dim fValue As Single = BitConverter.ToSingle(values, start + 10)

        start += 14
        Dim str As New System.Text.StringBuilder()
        Dim i As Integer = start
        Do While i < [stop]
            If values(i) = 0 Then
                ' A terminator right after the header produces no line, but the next header is
                ' still read.
                If str.Length <> 0 Then
                    If printTime Then
                        ' The timer is scaled by 1e-7: 25000000 prints as 2.5000000 sec, with
                        ' separators that depend on the current culture.
                        str.Insert(0, "[" & (timer * 1.0E-07).ToString("N7") & " sec] ")
                    End If
                    If printProcess Then
                        ' Because this is inserted at 0 after the time, the process tag comes
                        ' first: [P3][2.5000000 sec] text.
                        str.Insert(0, "[P" & proc & "]")
                    End If
                    If Not logs.ContainsKey(key) Then
                        logs.Add(key, New List(Of String)())
                    End If
                    logs(key).Add((str.ToString()))
                    str.Insert(0, "[" & key & "]")
                    logs(-1).Add((str.ToString()))
                    str.Clear()
                End If
                ' The next header lies at stop or beyond (possibly past the buffer's end): this
                ' stretch is done.
                If i + 15 >= [stop] Then Exit Do
                proc = values(i + 1)
                key = values(i + 2)
                timer = BitConverter.ToInt64(values, i + 3)
                fValue = BitConverter.ToSingle(values, i + 11)
                i += 15
            Else
                Dim responseString As Char = ChrW(values(i))
                Select Case responseString
                    ' Byte 11 (vertical tab) in the text is a placeholder that the record's Single
                    ' value replaces.
                    Case vbVerticalTab
                        'value as single
                        str.Append(fValue.ToString())
                        i += 1
                    Case Else
                        ' Each other byte becomes the character with the same code, so only
                        ' single-byte text is decoded.
                        str.Append(responseString)
                        i += 1
                End Select
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Decodes printf-like records: a 10-byte header (process, key, Int64 timer), format text with
    ''' % specifiers, a 0 terminator, then the argument bytes in specifier order, directly followed
    ''' by the next header.
    ''' </summary>
    Private Shared Sub LoopFormattedValues(start As Integer, [stop] As Integer, values As Byte(), ByRef logs As Dictionary(Of Integer, List(Of String)))
        Dim proc As Byte = values(start)
        Dim key As Byte = values(start + 1)
        Dim timer As Int64 = BitConverter.ToInt64(values, start + 2)

        start += 10
        Dim formats As New List(Of Integer)()
        Dim str As New System.Text.StringBuilder()
        Dim i As Integer = start
        Dim l As Integer
        Dim value As String

        Do While i < [stop]
            Dim responseString As Char = ChrW(values(i))
            Select Case responseString
                Case ChrW(0)
                    'dieses case muss übersprungen werden sonst müssen die bytes sich alle 10 byte wiederholen!
                    i += 1
                    ' l is the shift between the indexes stored in formats and the text after
                    ' earlier replacements; each replacement adds its length minus the one
                    ' specifier character it removes.
                    l = 0
                    For Each f As Integer In formats
                        value = String.Empty
                        ' For example, text T=%d with the Int32 argument 42 stores index 2, the d
                        ' there becomes 42, and l becomes 1.
                        Select Case str(f + l)
                            Case "d"c
                                str.Remove(f + l, 1)
                                value = BitConverter.ToInt32(values, i).ToString()
                                str.Insert(f + l, value)
                                l += (value.Length - 1)
                                i += 4
                            Case "i"c
                                str.Remove(f + l, 1)
                                value = BitConverter.ToInt32(values, i).ToString()
                                str.Insert(f + l, value)
                                l += (value.Length - 1)
                                i += 4
                            Case "u"c
                                str.Remove(f + l, 1)
                                value = BitConverter.ToUInt32(values, i).ToString()
                                str.Insert(f + l, value)
                                l += (value.Length - 1)
                                i += 4
                            Case "x"c
                                str.Remove(f + l, 1)
                                value = BitConverter.ToInt32(values, i).ToString("X")
                                str.Insert(f + l, value)
                                l += (value.Length - 1)
                                i += 4
                            Case "f"c
                                str.Remove(f + l, 1)
                                value = BitConverter.ToSingle(values, i).ToString()
                                str.Insert(f + l, value)
                                l += (value.Length - 1)
                                i += 4
                            Case "e"c
                                str.Remove(f + l, 1)
                                value = BitConverter.ToSingle(values, i).ToString("E")
                                str.Insert(f + l, value)
                                i += 4
                                l += (value.Length - 1)
                            Case "c"c
                                str.Remove(f + l, 1)
                                ' Inserts the argument byte as its decimal number and consumes one
                                ' byte.
                                str.Insert(f + l, values(i))
                                i += 1
                            Case "s"c
                                str.Remove(f + l, 1)
                                ' A %s argument is a 0-terminated byte string, and its terminator
                                ' is skipped after the loop.
                                Do While True
                                    If values(i) = 0 Then
                                        Exit Do
                                    End If
                                    value += ChrW(values(i))
                                    i += 1
                                Loop
                                str.Insert(f + l, value)
                                l += (value.Length - 1)
                                i += 1
                            Case "p"c
                                str.Remove(f + l, 1)
                                value = BitConverter.ToUInt32(values, i).ToString()
                                str.Insert(f + l, value)
                                l += (value.Length - 1)
                                i += 4
                            ' A %% pair keeps a single % and reads no argument; an unknown
                            ' specifier is removed and reads none either.
                            Case "%"c
                            Case Else
                                str.Remove(f + l, 1)
                                l -= 1
                        End Select
                    Next
                    formats.Clear()
                    If printTime Then
                        str.Insert(0, "[" & (timer * 1.0E-07).ToString("N7") & " sec] ")
                    End If
                    If printProcess Then
                        str.Insert(0, "[P" & proc & "]")
                    End If
                    If Not logs.ContainsKey(key) Then
                        logs.Add(key, New List(Of String)())
                    End If
                    logs(key).Add((str.ToString()))
                    str.Insert(0, "[" & key & "]")
                    logs(-1).Add((str.ToString()))
                    str.Clear()
                    proc = values(i)
                    key = values(i + 1)
                    timer = BitConverter.ToInt64(values, i + 2)
                    i += 10
                Case "%"c
                    ' The specifier character, not the %, goes into the text as a placeholder, and
                    ' its index is recorded.
                    str.Append(ChrW(values(i + 1)))
                    formats.Add(str.Length - 1)
                    i += 2
                Case Else
                    str.Append(responseString)
                    i += 1
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Each record is a flag byte, then an optional process byte, an optional Int64 timer and a
    ''' 4-byte Int32 or Single, so a record takes 5 to 14 bytes.
    ''' </summary>
    Private Shared Sub LoopBFIValues(start As Integer, [stop] As Integer, values As Byte(), ByRef logs As Dictionary(Of Integer, List(Of String)))
        Dim i As Integer = start
        Dim value As String
        Dim str As New System.Text.StringBuilder()
        Dim val As String = Nothing
        Do While i < [stop]
            ' For example, flag &HE9 gives key 1 and channel 1, with timer, process and an Int32
            ' value, making a 14-byte record.
            Dim key As Integer = values(i) And keyMask
            Dim channel As Integer = CInt(Int(((values(i) And channelMask) >> 3)))
            Dim hasTimer As Boolean = (timerMask = (timerMask And values(i)))
            Dim hasProcess As Boolean = (procNumMask = (procNumMask And values(i)))
            Dim isInt As Boolean = (isIntMask = (isIntMask And values(i)))
            str.Clear()
            If Not logs.ContainsKey(channel) Then
                logs.Add(channel, New List(Of String)())
            End If
            i += 1
            If hasProcess Then
                If printProcess Then
                    str.Append("[Proc" & values(i).ToString() & "]")
                End If
                ' The process byte and the timer are skipped even when not printed, since the
                ' layout depends only on the flag byte.
                i += 1
            End If
            If hasTimer Then
                If printTime Then
                    Dim time As String = (BitConverter.ToInt64(values, i) * 1.0E-07).ToString("N7")
                    str.Append("[" & time & " sec]")
                End If
                i += 8
            End If

            If isInt Then
                value = BitConverter.ToInt32(values, i).ToString()
            Else
                value = BitConverter.ToSingle(values, i).ToString()
            End If
            i += 4
            If iValuePairs.TryGetValue(key, val) Then
                str.Append(val & " " & value)
            Else
                str.Append(key.ToString() & " " & value)
            End If
            logs(channel).Add(str.ToString())
            ' The combined -1 list gets the same line with the channel in brackets.
            str.Insert(0, "[" & channel.ToString() & "]")
            logs(-1).Add(str.ToString())
        Loop
    End Sub

    ''' <summary>
    ''' Updates trackValue as a running mean, with count as the 1-based index of addVal. Count 1
    ''' sets it to addVal, and trackValue 4 with count 2 and addVal 6 gives 5. When count reaches
    ''' 1000, it writes -1 to parameter 10 of MGlobal.myADwin and prints the mean.
    ''' </summary>
    Public Shared Sub TrackVariable(ByRef trackValue As Single, ByRef count As Integer, addVal As Single)
        trackValue = trackValue * (1.0F - 1.0F / count) + addVal * (1.0F / count)
        count += 1
        If count = 1000 Then
            MGlobal.myADwin.Pars(10).Value = -1
            Console.WriteLine("Auswertung: " & trackValue.ToString())
        End If
    End Sub

    Public Shared readDataSleep As Integer = 0

    ''' <summary>
    ''' Result of one InterpretHeader call for InterpretLogs: byte offsets Read and Write, the
    ''' Length end marker used when Write wrapped below Read, the snapshot, and the chosen decoder.
    ''' </summary>
    Private Structure Log
        Public Sub New(write As Integer, read As Integer, length As Integer, logsI As Int64(), loopValue As LoopValues)
            Me.Write = write
            Me.Read = read
            Me.Length = length
            Me.LogsI = logsI
            Me.LoopValue = loopValue
        End Sub

        Public Property Write As Integer
        Public Property Read As Integer
        Public Property Length As Integer
        Public Property LogsI As Int64()
        Public Property LoopValue As LoopValues
    End Structure

End Class
