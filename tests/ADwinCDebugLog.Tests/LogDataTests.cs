using System;
using System.Collections.Generic;
using System.Linq;
using ADwin.Driver;
using ADwinC_DebugLog;
using Xunit;

namespace ADwinCDebugLog.Tests
{
    /// <summary>The decoding rules, fed through the device as the reading worker does.</summary>
    public class LogDataTests : Fixture
    {
        public LogDataTests()
        {
            Device(1, true);
            LogData.adwin = new ADwinSystem { DeviceNumber = 1 };
        }

        /// <summary>One snapshot read, its header taken and its stretch decoded; null when none.</summary>
        private Dictionary<int, List<string>> Snapshot(int state, int write, int length, params byte[][] ring)
        {
            Data248(1, state, write, length, ring);
            Assert.True(LogData.ReadLog());
            LogData.InterpretHeader();
            return LogData.InterpretLogs(out var logs) ? logs : null;
        }

        private Dictionary<int, List<string>> Snapshot(int state, params byte[][] ring)
        {
            int end = LogData.startRead + ring.Sum(r => r.Length);
            return Snapshot(state, end, end, ring);
        }

        [Fact]
        public void RingWrapDecodesTheEndThenTheStart()
        {
            byte[] a = Rec(1, 1, 0, "A"), b = Rec(1, 1, 0, "B"), c = Rec(1, 1, 0, "CC"), d = Rec(1, 1, 0, "D"), e = Rec(1, 1, 0, "E");
            Assert.Equal(new[] { "A", "B" }, Snapshot(1, 52, 52, a, b)[1]);
            // The reader stands at the end: only the new start of the ring is decoded.
            Assert.Equal(new[] { "CC" }, Snapshot(1, 37, 52, c, new byte[15])[1]);
            Assert.Equal(new[] { "D", "E" }, Snapshot(1, 36, 53, e, new byte[1], d)[1]);
        }

        [Fact]
        public void WrapEndingAtTheRingStartDecodesOnlyTheEnd()
        {
            byte[] a = Rec(1, 1, 0, "A"), b = Rec(1, 1, 0, "B");
            Assert.Equal(new[] { "A" }, Snapshot(1, 36, 36, a)[1]);
            // The writer filled the ring up to its end and stands at byte 20 again.
            Assert.Equal(new[] { "B" }, Snapshot(1, 20, 52, a, b)[1]);
        }

        [Fact]
        public void TimeJumpMarksOverflowUntilTheNextStart()
        {
            byte[] a = Rec(1, 1, 0, "a"), b = Rec(1, 1, 21474836, "b"), c = Rec(1, 1, 21474836, "c"), d = Rec(1, 1, 42949673, "d");
            Assert.Equal(new[] { "a", "b" }, Snapshot(1, a, b)[1]);
            Assert.False(LogData.bufferOverflow);
            Assert.Equal(new[] { "c", "d" }, Snapshot(1, a, b, c, d)[1]);
            Assert.True(LogData.bufferOverflow);

            // Stopped twice: the first end still takes its stretch, the second rewinds to byte 20.
            Assert.Null(Snapshot(2, a, b, c, d));
            Assert.Null(Snapshot(2, a, b, c, d));
            Assert.Null(Snapshot(0, a));
            Assert.Equal(new[] { "a" }, Snapshot(1, a)[1]);
            Assert.True(LogData.newStart);
            Assert.False(LogData.bufferOverflow);
        }

        [Fact]
        public void NumberModesDecodeThroughTheTable()
        {
            LogData.fValuePairs.Add(3, "three");
            var cases = new (LogData.DebugType, byte[], string[])[]
            {
                (LogData.DebugType.Byte, new byte[] { 3, 7 }, new[] { "three", "7" }),
                (LogData.DebugType.ByteByte, new byte[] { 3, 9, 7, 9 }, new[] { "three 9", "7 9" }),
                (LogData.DebugType.Float, Bytes(3f, 4f), new[] { "three", "4" }),
                (LogData.DebugType.ByteFloat, Bytes((byte)3, 5f, (byte)7, 6f), new[] { "three 5", "7 6" }),
                (LogData.DebugType.ByteInt, Bytes((byte)3, 5, (byte)7, 6), new[] { "three 5", "7 6" }),
            };
            foreach (var (type, ring, expected) in cases)
            {
                Assert.True(LogData.TrySetDBT(type));
                Assert.Equal(expected, Snapshot(1, ring)[-2]);
                Snapshot(2, ring);
                Snapshot(2, ring);
            }
        }

        /// <summary>A byte stays one byte, a float or an int takes four.</summary>
        private static byte[] Bytes(params object[] values)
        {
            return values.SelectMany(v => v is byte b ? new[] { b } : v is float f ? BitConverter.GetBytes(f) : BitConverter.GetBytes((int)v)).ToArray();
        }
    }
}
