Imports System.IO
Imports System.Text
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>
''' The Print Output window's chain: cLogData.ReadData reads Data_248 from the stand-in device,
''' InterpretHeader queues the new stretch, InterpretLogs decodes it into lines per key.
''' </summary>
<Collection("ADwin device")>
Public Class LogDataTests
    Implements IDisposable

    Private ReadOnly D As New StandInDevice
    Private ReadOnly Zustaende As New List(Of ADwinState)
    Private Shared Zaehler As Long = 1000000

    Public Sub New()
        ' cLogData keeps its place in shared fields: two stop snapshots end a run that an earlier
        ' test left open and rewind it to startRead.
        Schnappschuss(2, 0, 24, 24)
        Schnappschuss(2, 0, 24, 24)
        Dim L As Dictionary(Of Integer, List(Of String)) = Nothing
        Do
        Loop While cLogData.InterpretLogs(L) OrElse cLogData.newByteLog
        Zustaende.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        D.Dispose()
    End Sub

    ''' <summary>A text record: process, key, timer, Single value, text, zero.</summary>
    Private Shared Function Rec(ByVal Proc As Byte, ByVal Key As Byte, ByVal Text As String, Optional ByVal Wert As Single = 0) As Byte()
        Dim B As New List(Of Byte) From {Proc, Key}
        B.AddRange(BitConverter.GetBytes(0L))
        B.AddRange(BitConverter.GetBytes(Wert))
        B.AddRange(Encoding.ASCII.GetBytes(Text))
        B.Add(0)
        Return B.ToArray
    End Function

    ''' <summary>
    ''' Writes Data_248 (64 values: byte counter, write offset and end marker, state and log type,
    ''' then the records at their byte offsets), reads it as the window's read loop does and hands
    ''' it to InterpretHeader.
    ''' </summary>
    Private Sub Schnappschuss(ByVal State As Integer, ByVal LogType As Integer, ByVal Write As Integer, ByVal Length As Integer, ParamArray Records As Object())
        Dim B(64 * 8 - 1) As Byte
        Zaehler += 1000
        BitConverter.GetBytes(Zaehler).CopyTo(B, 0)
        BitConverter.GetBytes(CLng(Write) Or (CLng(Length) << 32)).CopyTo(B, 8)
        BitConverter.GetBytes(CLng(State Or (LogType << 8))).CopyTo(B, 16)
        For i = 0 To Records.Length - 1 Step 2
            CType(Records(i + 1), Byte()).CopyTo(B, CInt(Records(i)))
        Next
        Dim Werte(63) As Long
        Buffer.BlockCopy(B, 0, Werte, 0, B.Length)
        D.Schreibe_Data(248, Werte)
        Assert.Equal(-1, cLogData.ReadData(D.Adw))
        cLogData.InterpretHeader(AddressOf Zustaende.Add)
    End Sub

    Private Shared Function Zeilen() As Dictionary(Of Integer, List(Of String))
        Dim L As Dictionary(Of Integer, List(Of String)) = Nothing
        Assert.True(cLogData.InterpretLogs(L))
        Return L
    End Function

    <Fact>
    Public Sub Print_output_decodes_the_text_records_of_Data_248()
        ' "Hello" at 24..43, then a text whose vertical tab stands for the record's value.
        Schnappschuss(1, 0, 62, 62, 24, Rec(1, 0, "Hello"), 44, Rec(1, 2, "x=" & vbVerticalTab, 2.0F))

        Assert.Equal(New ADwinState() {ADwinState.Running}, Zustaende.ToArray)
        Dim L = Zeilen()
        Assert.Equal({"Hello"}, L(0))
        Assert.Equal({"x=2"}, L(2))
        Assert.Equal({"[0]Hello", "[2]x=2"}, L(-1))
    End Sub

    <Fact>
    Public Sub A_wrapped_buffer_is_decoded_to_the_end_marker_and_then_from_the_start()
        Schnappschuss(1, 0, 41, 41, 24, Rec(1, 0, "AA"))
        Assert.Equal({"[0]AA"}, Zeilen()(-1))

        ' The process stops after writing "B" up to the end marker 57 and "C" again from 24.
        Schnappschuss(2, 0, 40, 57, 24, Rec(1, 0, "C"), 41, Rec(1, 0, "B"))

        Assert.Equal(New ADwinState() {ADwinState.Running, ADwinState.Booted}, Zustaende.ToArray)
        Assert.Equal({"[0]B", "[0]C"}, Zeilen()(-1))
    End Sub

    <Fact>
    Public Sub A_buffer_filled_to_its_last_byte_wraps_to_the_start()
        Dim Lang As New String("x"c, 473)
        Schnappschuss(1, 0, 512, 512, 24, Rec(1, 0, Lang))
        Assert.Equal({"[0]" & Lang}, Zeilen()(-1))

        Schnappschuss(1, 0, 40, 512, 24, Rec(1, 0, "C"))
        Assert.Equal({"[0]C"}, Zeilen()(-1))
    End Sub

    <Fact>
    Public Sub Value_records_go_to_their_channel_and_skip_unprinted_fields()
        ' Flag 233: key 1, channel 1, timer, process 3, integer -77. Flag 2: key 2, channel 0, Single 2.
        Dim R1 As New List(Of Byte) From {233, 3}
        R1.AddRange(BitConverter.GetBytes(10000000L))
        R1.AddRange(BitConverter.GetBytes(-77))
        Dim R2 As New List(Of Byte) From {2}
        R2.AddRange(BitConverter.GetBytes(2.0F))
        cLogData.printProcess = True
        Try
            Schnappschuss(1, 1, 43, 43, 24, R1.ToArray, 38, R2.ToArray)
            Dim L = Zeilen()

            Assert.Equal({"[Proc3]1 -77"}, L(1))
            Assert.Equal({"2 2"}, L(0))
            Assert.Equal({"[1][Proc3]1 -77", "[0]2 2"}, L(-1))
        Finally
            cLogData.printProcess = False
        End Try
    End Sub

    <Fact>
    Public Sub ReadData_returns_the_driver_error_number()
        File.Delete(Path.Combine(D.Root, "1", "Data_248.txt"))
        Assert.Equal(ADwin.Driver.ADwinSystemException.DataNotDeclared, cLogData.ReadData(D.Adw))
        ' 2000, the device does not answer, sets the window back to NotBooted.
        File.Delete(Path.Combine(D.Root, "1", "booted"))
        Assert.Equal(2000, cLogData.ReadData(D.Adw))
    End Sub

End Class
