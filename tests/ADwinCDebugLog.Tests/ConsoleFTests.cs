/*
 * Drives the log console window through the device folders and Data_248 rings that Fixture writes.
 * Each test opens the window with WithConsole, picks a device in DeviceNumber_CB, and polls with
 * Until until the decoded records show up in the per-channel panes, a log file or the console.
 * Private fields and controls are looked up by name, so renaming one breaks these tests only when
 * they run. Every body runs on the one UI thread, and WithConsole waits for the workers and
 * pending decode tasks before the next test resets LogData.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ADwinC_DebugLog;
using Xunit;

namespace ADwinCDebugLog.Tests
{
    public class ConsoleFTests : Fixture
    {
        /// <summary>
        /// Shows the window, runs the body, then picks "--" and lets the workers end before it
        /// closes the window: their loops wait for the flags before they look at the state, and
        /// a worker left over would take the next test's data.
        /// </summary>
        private void WithConsole(Action<ConsoleF> body)
        {
            OnUi(() =>
            {
                var f = new ConsoleF();
                f.Show();
                try { body(f); }
                finally
                {
                    if (!f.IsDisposed)
                    {
                        Pick(f, 0);
                        // Waiting for NotBooted first means the state already reads stopped when
                        // Disconnected wakes the workers, so their loops finish instead of reading
                        // again.
                        Until(() => f.State == ADwinState.NotBooted);
                        Disconnected(f);
                        f.Close();
                    }
                }
            });
        }

        private static void Disconnected(ConsoleF f)
        {
            Until(() =>
            {
                // Both flags are set again on every poll, because a worker waiting on either one
                // only gets to check the state and end once its flag is set.
                LogData.newIntLog = LogData.newByteLog = true;
                return !Field<BackgroundWorker>(f, "ReadParams_BW").IsBusy && !Field<BackgroundWorker>(f, "InterpretData_BW").IsBusy;
            });
            // Decode tasks it started may still wait in the pool; each that finds nothing clears
            // newByteLog, so they are done once the flag stays set.
            Until(() =>
            {
                LogData.newByteLog = true;
                Wait(200);
                return LogData.newByteLog;
            });
        }

        /// <summary>
        /// Index 0 is the "--" entry and the device numbers follow it, so index 1 is the first
        /// device listed.
        /// </summary>
        private static void Pick(ConsoleF f, int index)
        {
            Find<ComboBox>(f, "DeviceNumber_CB").SelectedIndex = index;
        }

        private static string[] Pane(ConsoleF f, byte channel)
        {
            // A channel that has had no record yet has no TextBox, so it reads as an empty array
            // and an Until condition can poll before the pane exists.
            var panes = Field<Dictionary<byte, TextBox>>(f, "logChannels");
            return panes.ContainsKey(channel) ? panes[channel].Lines : new string[0];
        }

        private static string Sec(double s)
        {
            // Uses the current culture's ToString, so with a point as separator 2.5 gives "[2.5
            // sec] ", as in the pane lines.
            return "[" + s.ToString() + " sec] ";
        }

        [Fact]
        public void DeviceListConnectsAndDisconnects()
        {
            Device(1, true);
            // Device 3 has no booted file, so picking it must not start reading even though its
            // ring holds a record.
            Device(3, false);
            Data248(1, 1, Rec(1, 1, 0, "one"));
            Data248(3, 1, Rec(1, 1, 0, "three"));
            WithConsole(f =>
            {
                Assert.Equal(new object[] { "--", 1, 3 }, Find<ComboBox>(f, "DeviceNumber_CB").Items.Cast<object>());
                Pick(f, 2);
                Wait(1000);
                Assert.Equal(ADwinState.NotBooted, f.State);
                Assert.Empty(Find<Panel>(f, "DynamicTBP").Controls);

                Pick(f, 1);
                Assert.True(Until(() => Pane(f, 1).Length == 1));
                Assert.Equal(ADwinState.Running, f.State);

                Pick(f, 0);
                Assert.True(Until(() => f.State == ADwinState.NotBooted));
            });
        }

        [Fact]
        public void AnotherDeviceIsReadFromItsOwnStart()
        {
            Device(1, true);
            Device(2, true);
            // Times are in units of 1e-7 s, so 10000000 is 1 second; both records go to channel 1,
            // giving two pane lines.
            Data248(1, 1, Rec(1, 1, 0, "one"), Rec(1, 1, 10000000, "one more"));
            // This record is longer than each of device 1's, so the exact line asserted below only
            // appears when device 2 is decoded from the start of its own ring.
            Data248(2, 1, Rec(2, 5, 0, "two, longer than device 1's records"));
            WithConsole(f =>
            {
                Pick(f, 1);
                Assert.True(Until(() => Pane(f, 1).Length == 2));
                // Pumped without pause, as by an idle window, so a read of device 1 is under way at the pick.
                var idle = System.Diagnostics.Stopwatch.StartNew();
                while (idle.ElapsedMilliseconds < 300) Application.DoEvents();
                Pick(f, 2);
                Assert.True(Until(() => Pane(f, 5).Length == 1 && Pane(f, 1).Length == 0));
                Assert.Equal("[Proc2]" + Sec(0) + "two, longer than device 1's records", Pane(f, 5)[0]);
                // Switching devices must not count as a buffer overflow.
                Assert.Equal(0, LogData.bufferOverflowCount);
            });
        }

        [Fact]
        public void PanesShowRecordsAndRestartClearsThem()
        {
            Device(1, true);
            // 25000000 and 26000000 are 2.5 s and 2.6 s; the "\v" in a's text is where its float
            // 1.5 appears in the pane line.
            byte[] a = Rec(1, 1, 25000000, "Hi \v", 1.5f), b = Rec(2, 4, 26000000, "Ho");
            Data248(1, 1, a, b);
            WithConsole(f =>
            {
                Pick(f, 1);
                Assert.True(Until(() => Pane(f, 1).Length == 1 && Pane(f, 4).Length == 1));
                Assert.Equal("[Proc1]" + Sec(2.5) + "Hi " + 1.5f, Pane(f, 1)[0]);
                Assert.Equal("[Proc2]" + Sec(2.6) + "Ho", Pane(f, 4)[0]);
                Assert.NotEqual(Color.Salmon, f.BackColor);

                // The process ends, stays stopped a while, then starts again with a time jump.
                Data248(1, 2, 20 + a.Length + b.Length, 20 + a.Length + b.Length, a, b);
                Wait(1000);
                // While the process stays stopped, the queue of read stretches holds at most three
                // entries instead of growing with every read.
                Assert.InRange(((Queue<int[]>)typeof(LogData).GetField("readLogs", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null)).Count, 0, 3);
                Data248(1, 1, Rec(1, 2, 0, "A"), Rec(1, 2, 30000000, "B"));
                Assert.True(Until(() => Pane(f, 2).Length == 2));
                Assert.Equal(new[] { "[Proc1]" + Sec(0) + "A", "[Proc1]" + Sec(3) + "B" }, Pane(f, 2));
                // The restart removed the panes of channels 1 and 4, so only channel 2's pane is
                // left.
                Assert.Single(Find<Panel>(f, "DynamicTBP").Controls.OfType<TextBox>());
                // The jump from 0 to 3 s counts as a buffer overflow, which the window shows by
                // turning Salmon.
                Assert.True(Until(() => f.BackColor == Color.Salmon));
            });
        }

        [Fact]
        public void UndecodableStretchIsDroppedAndOutputGoesOn()
        {
            Device(1, true);
            // A text without its closing 0 up to the end of the array.
            byte[] bad = Rec(1, 1, 0, "bad!!!").Take(20).ToArray(), ok = Rec(1, 1, 0, "ok");
            Data248(1, 1, bad);
            WithConsole(f =>
            {
                Pick(f, 1);
                Wait(1000);
                Data248(1, 1, bad, ok);
                Assert.True(Until(() => Pane(f, 1).Length == 1));
                // The undecodable bytes give no line and do not hold back the record after them.
                Assert.Equal("[Proc1]" + Sec(0) + "ok", Pane(f, 1)[0]);
            });
        }

        [Fact]
        public void PrintToFileAppendsLinesAndCancelUnchecks()
        {
            Device(1, true);
            Data248(1, 1, Rec(3, 1, 0, "Hi"));
            WithConsole(f =>
            {
                var box = Find<CheckBox>(f, "PrintToFile_CB");
                // This keeps the log file inside the test folder, which Dispose deletes.
                Field<SaveFileDialog>(f, "PrintFile_SFD").InitialDirectory = Dir;
                Answer(true);
                box.Checked = true;
                string file = Field<string>(f, "currentLogFile");
                Assert.Equal(Dir, Path.GetDirectoryName(file));

                Pick(f, 1);
                Assert.True(Until(() => File.Exists(file)));
                // File lines carry an extra "[1]" in front that the pane lines do not have.
                Assert.Equal(new[] { "[1][Proc3]" + Sec(0) + "Hi" }, File.ReadAllLines(file));

                box.Checked = false;
                Answer(false);
                // Checking again opens the save dialog, and cancelling it both unchecks the box
                // and clears the file name.
                box.Checked = true;
                Assert.False(box.Checked);
                Assert.Equal("", Field<string>(f, "currentLogFile"));
            });
        }

        [Fact]
        public void FileOutputGoesOnWithoutThePanes()
        {
            Device(1, true);
            byte[] a = Rec(3, 1, 0, "Hi");
            Data248(1, 1, a);
            WithConsole(f =>
            {
                Field<SaveFileDialog>(f, "PrintFile_SFD").InitialDirectory = Dir;
                Answer(true);
                Find<CheckBox>(f, "PrintToFile_CB").Checked = true;
                string file = Field<string>(f, "currentLogFile");
                Pick(f, 1);
                Assert.True(Until(() => File.Exists(file)));
                // This turns off only the panes; the second record must still reach the file,
                // giving two lines.
                Find<CheckBox>(f, "PrintToLog_CB").Checked = false;
                Data248(1, 1, a, Rec(3, 1, 0, "Ho"));
                Assert.True(Until(() => File.ReadAllLines(file).Length == 2));
            });
        }

        [Fact]
        public void ClearEmptiesThePanes()
        {
            Device(1, true);
            Data248(1, 1, Rec(1, 1, 0, "one"), Rec(1, 2, 0, "two"));
            WithConsole(f =>
            {
                Pick(f, 1);
                Assert.True(Until(() => Pane(f, 1).Length == 1 && Pane(f, 2).Length == 1));
                Find<Button>(f, "ClearLogsB").PerformClick();
                Wait(600);
                Assert.Empty(Pane(f, 1));
                Assert.Empty(Pane(f, 2));
            });
        }

        [Fact]
        public void OneDecodeTaskRunsAtATime()
        {
            Device(1, true);
            Data248(1, 1, Rec(1, 1, 0, "one"));
            WithConsole(f =>
            {
                Pick(f, 1);
                Assert.True(Until(() => Pane(f, 1).Length == 1));
                // The flag stays set while a decode task waits for the stretch queue; the pool
                // has threads to spare for any further task.
                System.Threading.ThreadPool.SetMinThreads(16, 16);
                // Holding the lock on LogData's Logs keeps the decode task waiting, while setting
                // newByteLog again and again keeps asking for more tasks.
                lock (typeof(LogData).GetField("Logs", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null))
                {
                    var held = System.Diagnostics.Stopwatch.StartNew();
                    while (held.ElapsedMilliseconds < 1500) LogData.newByteLog = true;
                }
                Wait(500);
                // No second decode task was started while the first was blocked.
                Assert.Equal(1, Field<int>(f, "maxThreads"));
            });
        }

        [Fact]
        public void ClosingPrintsTheStatistics()
        {
            Device(1, true);
            // A time jump of 3 sec counts as one buffer overflow.
            Data248(1, 1, Rec(1, 1, 0, "one"), Rec(1, 1, 30000000, "two"));
            var output = new StringWriter();
            TextWriter console = Console.Out;
            // Captures what closing the window prints; the finally restores Console.Out so later
            // tests write to the real console.
            Console.SetOut(output);
            try { WithConsole(f => { Pick(f, 1); Assert.True(Until(() => Pane(f, 1).Length == 2)); }); }
            finally { Console.SetOut(console); }
            // Exactly two lines: a nonzero count of interpret threads and one buffer overflow for
            // the 3 s jump.
            Assert.Matches("^Interpret Threads Used: [1-9]\\d*\r?\nBuffer Overflow Count: 1\r?\n$", output.ToString());
        }
    }
}
