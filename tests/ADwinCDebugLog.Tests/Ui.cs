using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using ADwin.Driver;
using ADwinC_DebugLog;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ADwinCDebugLog.Tests
{
    /// <summary>
    /// Each test gets its own stand-in device folder and a fresh LogData. Mono posts every
    /// BackgroundWorker completion to the thread that made the first control, so all forms
    /// live on one UI thread for the whole run.
    /// </summary>
    public abstract class Fixture : IDisposable
    {
        private static readonly BlockingCollection<Action> uiWork = new BlockingCollection<Action>();
        protected readonly string Dir = Path.Combine(Path.GetTempPath(), "h004_" + Guid.NewGuid().ToString("N"));
        protected readonly List<string> Said = new List<string>();

        static Fixture()
        {
            var t = new Thread(() => { foreach (var a in uiWork.GetConsumingEnumerable()) a(); }) { IsBackground = true };
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
        }

        protected Fixture()
        {
            Environment.SetEnvironmentVariable("ADWIN_DEVICE_DIR", Dir);
            Directory.CreateDirectory(Dir);
            Reset();
        }

        /// <summary>LogData as at program start: no process running, reading from byte 20.</summary>
        protected static void Reset()
        {
            var s = BindingFlags.Static | BindingFlags.NonPublic;
            typeof(LogData).GetField("processRunning", s).SetValue(null, false);
            typeof(LogData).GetField("readI", s).SetValue(null, LogData.startRead);
            ((Queue<int[]>)typeof(LogData).GetField("readLogs", s).GetValue(null)).Clear();
            var logs = typeof(LogData).GetField("Logs", s).GetValue(null);
            logs.GetType().GetMethod("Clear").Invoke(logs, null);
            LogData.TrySetDBT(LogData.DebugType.String);
            LogData.fValuePairs.Clear();
            LogData.newIntLog = LogData.newByteLog = LogData.newStart = LogData.bufferOverflow = false;
            LogData.printTime = LogData.printProcess = false;
            LogData.bufferOverflowCount = 0;
        }

        public void Dispose()
        {
            Directory.Delete(Dir, true);
        }

        protected void Device(int n, bool booted)
        {
            Directory.CreateDirectory(Path.Combine(Dir, n.ToString()));
            if (booted) File.WriteAllText(Path.Combine(Dir, n.ToString(), "booted"), "T12");
        }

        /// <summary>A string record: process, channel, time in 1e-7 s, float, text, 0.</summary>
        protected static byte[] Rec(byte proc, byte channel, ulong time, string text, float f = 0)
        {
            return new[] { proc, channel }.Concat(BitConverter.GetBytes(time)).Concat(BitConverter.GetBytes(f))
                .Concat(text.Select(c => (byte)c)).Concat(new byte[] { 0 }).ToArray();
        }

        /// <summary>
        /// Writes Data_248 of a device: word 1 holds the state in its second byte, word 2 the write
        /// offset, word 3 the ring length, all in bytes; the ring starts at byte 20.
        /// </summary>
        protected void Data248(int n, int state, int write, int length, params byte[][] ring)
        {
            var bytes = new byte[20].Concat(ring.SelectMany(r => r)).ToList();
            while (bytes.Count % 4 != 0) bytes.Add(0);
            var ints = new int[bytes.Count / 4];
            Buffer.BlockCopy(bytes.ToArray(), 0, ints, 0, bytes.Count);
            ints[1] = state << 8;
            ints[2] = write;
            ints[3] = length;
            string file = Path.Combine(Dir, n.ToString(), "Data_248.txt");
            File.WriteAllText(file + ".tmp", string.Join(" ", ints));
            if (File.Exists(file)) File.Replace(file + ".tmp", file, null); else File.Move(file + ".tmp", file);
        }

        /// <summary>Data248 with one stretch from 20 up to the end of the records.</summary>
        protected void Data248(int n, int state, params byte[][] ring)
        {
            int end = LogData.startRead + ring.Sum(r => r.Length);
            Data248(n, state, end, end, ring);
        }

        /// <summary>Runs the body on the UI thread.</summary>
        protected static void OnUi(Action body)
        {
            ExceptionDispatchInfo error = null;
            using (var done = new ManualResetEventSlim())
            {
                uiWork.Add(() =>
                {
                    try { body(); }
                    catch (Exception e) { error = ExceptionDispatchInfo.Capture(e); }
                    finally { done.Set(); }
                });
                done.Wait();
            }
            error?.Throw();
        }

        /// <summary>Pumps the UI thread until the condition holds or the time is up.</summary>
        protected static void Wait(int ms)
        {
            Until(() => false, ms);
        }

        protected static bool Until(Func<bool> condition, int ms = 10000)
        {
            var sw = Stopwatch.StartNew();
            while (!condition())
            {
                if (sw.ElapsedMilliseconds > ms) return false;
                Application.DoEvents();
                Thread.Sleep(5);
            }
            return true;
        }

        /// <summary>
        /// Answers the next modal dialogs in turn as a user would (OK/Save/Open or Cancel) and
        /// keeps each message box's text in Said.
        /// </summary>
        protected void Answer(params bool[] ok)
        {
            var t = new System.Windows.Forms.Timer { Interval = 50 };
            int n = 0;
            Form last = null;
            t.Tick += (s, e) =>
            {
                var dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && f != last);
                if (dialog == null) return;
                last = dialog;
                var text = dialog.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                if (text != null) Said.Add((string)text.GetValue(dialog));
                if (++n == ok.Length) t.Dispose();
                (ok[n - 1] ? dialog.AcceptButton : dialog.CancelButton ?? dialog.AcceptButton).PerformClick();
            };
            t.Start();
        }

        protected static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
        }

        protected static void Call(object o, string handler)
        {
            o.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, new object[] { o, EventArgs.Empty });
        }

        protected static T Find<T>(Control root, string name) where T : Control
        {
            return (T)root.Controls.Find(name, true).Single();
        }
    }
}
