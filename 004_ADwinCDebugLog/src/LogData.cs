/*
 * Pulls log snapshots from an ADwin device and turns them into text lines in three stages, linked
 * by two queues and two flags. ReadLog copies one int array from the device into readLogs and sets
 * newIntLog. InterpretHeader takes one snapshot, reads its start or end marker, picks the decoder
 * for the current DBT and queues a Log whose byte window runs from the last read position to the
 * device's write position, then sets newByteLog. InterpretLogs takes that Log and runs its decoder
 * over the window, splitting it where the ring wraps. fValuePairs, which the editing form fills,
 * swaps numbers for text.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using ADwin.Driver;


namespace ADwinC_DebugLog
{
    public static class LogData
    {
        //Variablen
        public enum DebugType
        {
            /// <summary>
            /// Each value selects one decoder in InterpretHeader. NumToStringLVForm lists the
            /// values in this order, so their int values also serve as combo box indices.
            /// </summary>
            Byte,
            Float,
            String,
            ByteByte,
            ByteFloat,
            ByteInt
        }
        /// <summary>
        /// Device every ReadLog call reads from. NewDevice replaces it under the readLogs lock.
        /// </summary>
        public static ADwinSystem adwin;
        /// <summary>
        /// Set by ReadLog after it queues a snapshot, and cleared by InterpretHeader when readLogs
        /// is empty; it signals that InterpretHeader has work.
        /// </summary>
        public static bool newIntLog = false;
        /// <summary>
        /// Set by InterpretHeader after it queues a Log, and cleared by InterpretLogs when Logs is
        /// empty.
        /// </summary>
        public static bool newByteLog = false;
        /// <summary>
        /// In this class, printTime and printProcess are read only by LoopStrValues, which uses
        /// them to prefix each line.
        /// </summary>
        public static bool printTime = false;
        public static bool printProcess = false;
        /// <summary>
        /// Set by LoopStrValues on a large time gap, and cleared only when a start marker arrives
        /// while no process runs.
        /// </summary>
        public static bool bufferOverflow = false;
        /// <summary>
        /// Set on such a start marker; nothing in this class clears it.
        /// </summary>
        public static bool newStart = false;
        /// <summary>
        /// Grows with every gap LoopStrValues detects and is never reset here.
        /// </summary>
        public static int bufferOverflowCount = 0;
        /// <summary>
        /// Changed only through TrySetDBT, so it cannot change between a start marker and an end
        /// marker.
        /// </summary>
        public static DebugType DBT { get; private set; } = DebugType.String;
        /// <summary>
        /// Byte offset where the next decoded window begins. startRead is a const, so this
        /// initializer already sees 20 even though it is declared further down.
        /// </summary>
        private static int readI = startRead;
        /// <summary>
        /// Bytes below this offset in a snapshot are never decoded. The header ints at indices 1 to
        /// 3 (bytes 4 to 15) lie in that range.
        /// </summary>
        public const int startRead = 20;
        private static readonly Queue<int[]> readLogs = new Queue<int[]>();
        private static readonly Queue<Log> Logs = new Queue<Log>();
        /// <summary>
        /// True between a start marker and an end marker. It keeps repeated start markers from
        /// resetting readI and blocks DBT changes.
        /// </summary>
        private static bool processRunning = false;
        /// <summary>
        /// Lookup table for all decoders. Byte values widen to float for the lookup, so byte 7
        /// matches key 7f.
        /// </summary>
        public static SortedList<float, string> fValuePairs = new SortedList<float, string>();
        /// <summary>
        /// Shared signature of the six decoders: they decode bytes start up to stop (exclusive) of
        /// values and add lines to logs.
        /// </summary>
        private delegate void LoopValues(int start, int stop, byte[] values, ref Dictionary<int, List<string>> logs);
        /// <summary>
        /// A newly picked device is read from its own start, as at program start.
        /// </summary>
        public static void NewDevice(ADwinSystem system)
        {
            // Holding this lock makes the device swap and the queue clear one step as far as
            // ReadLog's enqueue is concerned. Logs already built in the Logs queue are kept.
            lock (readLogs)
            {
                adwin = system;
                readLogs.Clear();
                readI = startRead;
                processRunning = false;
            }
        }
        public static bool TrySetDBT(DebugType debugType)
        {
            // The change is refused while a process runs. Example: when DBT is String and a
            // process is running, asking for Float keeps String and returns false; asking for
            // String returns true.
            DBT = processRunning ? DBT : debugType;
            return DBT == debugType;
        }
        /// <summary>
        /// One decode job. It holds the window Read to Write, the ring length, the whole snapshot,
        /// and the decoder picked when its header was read.
        /// </summary>
        private struct Log
        {
            public int Write { get; private set; }
            public int Read { get; private set; }
            public int Length { get; private set; }
            public int[] LogsI { get; private set; }
            public LoopValues LoopValue { get; private set; }

            public Log(int write, int read, int length, int[] logsI, LoopValues loopValue)
            {
                Write = write;
                Read = read;
                Length = length;
                LogsI = logsI;
                LoopValue = loopValue;
            }
        }
        public static bool ReadLog()
        {//liest Logs aus dem ADwin Speicher und stellt diese in die Warteschlange (wenn vorhanden)
            // The device is copied once, so the check below compares the device that was actually
            // read.
            ADwinSystem system = adwin;
            int[] snapshot;
            try
            {
                // An ADwinSystemException ends the call with false and nothing queued; other
                // exceptions reach the caller.
                snapshot = system.Datas[248].GetAsInt32();/*hole array vom ADwin*/
            }
            catch (ADwinSystemException)
            {
                return false;
            }
            lock (readLogs)
            {
                // A snapshot of the device picked before is dropped.
                if (system == adwin) readLogs.Enqueue(snapshot);
            }
            newIntLog = true;
            return true;
        }
        public static bool InterpretHeader()
        {//interpretiert die Header der Logs
            int[] logsI;
            lock (readLogs)
            {
                // An empty queue clears newIntLog, so the reader waits for the next snapshot.
                if (readLogs.Count == 0) { newIntLog = false; return false; }
                logsI = readLogs.Dequeue();
            }


            // The marker is the second byte of logsI[1] in BitConverter's byte order. On a
            // little-endian machine, a value of 0x0100 gives header[1] = 1, a start.
            byte[] header = BitConverter.GetBytes(logsI[1]);

            switch (header[1])
            {
                case 0:
                    {// nothing was written
                        return false;
                    }
                case 1:
                    {// new start of process
                        // Only the first start marker after a stop resets the read position;
                        // repeated start markers keep decoding from where the last window ended.
                        if (!processRunning)
                        {
                            bufferOverflow = false;
                            newStart = true;
                            readI = startRead;
                        }
                        processRunning = true;
                        break;
                    }
                case 2:
                    {// end of process
                        // An end marker with no process running resets the read position and
                        // queues nothing.
                        if (!processRunning)
                        {
                            readI = startRead;
                            return false;
                        }
                        // An end marker after a start still queues the final stretch; clearing the
                        // flag allows DBT changes again.
                        processRunning = false;
                        break;
                    }
                default:
                    {
                        return false;
                    }
            }
            // The decoder is fixed now and travels with the Log, so InterpretLogs does not read
            // DBT.
            LoopValues LoopTyp;
            switch (DBT)
            {//loop type an debug type kopplen
                case DebugType.Byte:
                    {
                        LoopTyp = LoopBValues;
                        break;
                    }
                case DebugType.Float:
                    {
                        LoopTyp = LoopFValues;
                        break;
                    }
                case DebugType.String:
                    {
                        LoopTyp = LoopStrValues;
                        break;
                    }
                case DebugType.ByteByte:
                    {
                        LoopTyp = LoopBBValues;
                        break;
                    }
                case DebugType.ByteFloat:
                    {
                        LoopTyp = LoopBFValues;
                        break;
                    }
                case DebugType.ByteInt:
                    {
                        LoopTyp = LoopBIValues;
                        break;
                    }
                default:
                    {
                        return false;
                    }
            }
            // logsI[2] is the device's write offset and logsI[3] the ring end, both used as byte
            // indices into the snapshot. The next window starts where this one ends.
            int write = logsI[2];
            int length = logsI[3];
            int read = readI;
            readI = write;

            lock (Logs)
            {
                Logs.Enqueue(new Log(write, read, length, logsI, LoopTyp));
            }

            newByteLog = true;
            return true;
        }
        public static bool InterpretLogs(out Dictionary<int, List<string>> logsStr)
        {//lößt die Logs auf und stellt ein PRogramm Log bereit
            // Key -2 collects lines from the numeric decoders. Key -1 gets every string line with
            // its format tag, and string lines also go under their own format byte.
            logsStr = new Dictionary<int, List<string>>();
            logsStr.Add(-2, new List<string>());
            logsStr.Add(-1, new List<string>());

            byte[] value;/*value array*/
            Log log;

            lock (Logs)
            {
                // An empty queue clears newByteLog, so the decoder waits for the next stretch.
                if (Logs.Count == 0) { newByteLog = false; return false; }
                log = Logs.Dequeue();
            }
            // The whole int array is viewed as bytes, four per int, so the offsets from the header
            // index it directly.
            value = new byte[log.LogsI.Length * 4];
            Buffer.BlockCopy(log.LogsI, 0, value, 0, value.Length);
            // Equal positions mean nothing new arrived; the Log has already been taken from the
            // queue either way.
            if (log.Read == log.Write) { return false; }
            // The writer wrapped. Read 900, Write 60, Length 1000 decodes 900–999, then 20–59;
            // Read 1000 decodes only 20–59, Write 20 only 900–999.
            if (log.Write < log.Read)
            {//ring buffer end > starts
                if (log.Read < log.Length) log.LoopValue(log.Read, log.Length, value, ref logsStr);
                if (log.Write > startRead) log.LoopValue(startRead, log.Write, value, ref logsStr);
            }
            else
            {//nur eine Seite im ringBuffer
                log.LoopValue(log.Read, log.Write, value, ref logsStr);
            }
            return true;
        }
        /// <summary>
        /// One byte per entry. With key 7f mapped to "Start", byte 7 gives "Start"; without a
        /// mapping it gives "7".
        /// </summary>
        private static void LoopBValues(int start, int stop, byte[] values, ref Dictionary<int, List<string>> logs)
        {
            for (int i = start; i < stop; i++)
            {
                if (fValuePairs.TryGetValue(values[i], out var ident))
                {
                    logs[-2].Add(ident);
                }
                else
                {
                    logs[-2].Add(values[i].ToString());
                }
            }
        }
        /// <summary>
        /// Two bytes per entry: an identifier byte looked up in fValuePairs, then a raw byte. The
        /// bytes 3, 9 with key 3f mapped to "Temp" give "Temp 9".
        /// </summary>
        private static void LoopBBValues(int start, int stop, byte[] values, ref Dictionary<int, List<string>> logs)
        {
            for (int i = start; i < stop; i += 2)
            {
                if (fValuePairs.TryGetValue(values[i], out var ident))
                {
                    logs[-2].Add(ident + " " + values[i + 1].ToString());
                }
                else
                {
                    logs[-2].Add(values[i].ToString() + " " + values[i + 1].ToString());
                }
            }
        }
        /// <summary>
        /// Four-byte floats that are expected to count up by one and wrap from 255 to 0. A break in
        /// that sequence writes ERROR F to the console. Setting lastFVal to one below the first
        /// value lets the first entry pass; a first value of 0 gives -1, which is replaced by 255
        /// so the wrap rule accepts it.
        /// </summary>
        private static void LoopFValues(int start, int stop, byte[] values, ref Dictionary<int, List<string>> logs)
        {
            float fVal = BitConverter.ToSingle(values, start);
            float lastFVal = fVal - 1;

            if (lastFVal < 0) { lastFVal = 255; }

            for (int i = start; i < stop; i += 4)
            {
                fVal = BitConverter.ToSingle(values, i);
                if (lastFVal != (fVal - 1) && !(fVal == 0 && lastFVal == 255)) { Console.WriteLine("ERROR F"); }
                lastFVal = fVal;

                if (fValuePairs.TryGetValue(fVal, out var ident))
                {
                    logs[-2].Add(ident);
                }
                else
                {
                    logs[-2].Add(fVal.ToString());
                }
            }
        }
        /// <summary>
        /// Five-byte records: an identifier byte, then a float at i + 1 that is checked as a
        /// counter wrapping from 1000000 to 0. Each line is the identifier or its text, a space,
        /// and the float.
        /// </summary>
        private static void LoopBFValues(int start, int stop, byte[] values, ref Dictionary<int, List<string>> logs)
        {
            float fVal = BitConverter.ToSingle(values, start + 1);
            float lastFVal = fVal - 1;

            if (lastFVal < 0) { lastFVal = 1000000; }

            for (int i = start; i < stop; i += 5)
            {
                fVal = BitConverter.ToSingle(values, i + 1);
                if (lastFVal != (fVal - 1) && !(fVal == 0 && lastFVal == 1000000)) { Console.WriteLine("ERROR F"); }
                lastFVal = fVal;

                if (fValuePairs.TryGetValue(values[i], out var ident))
                {
                    logs[-2].Add(ident + " " + fVal);
                }
                else
                {
                    logs[-2].Add(values[i].ToString() + " " + fVal);
                }
            }
        }
        /// <summary>
        /// Same five-byte layout as LoopBFValues, but the four bytes at i + 1 are read as an int
        /// and converted to float before the counter check and printing.
        /// </summary>
        private static void LoopBIValues(int start, int stop, byte[] values, ref Dictionary<int, List<string>> logs)
        {
            float fVal = BitConverter.ToInt32(values, start + 1);
            float lastFVal = fVal - 1;

            if (lastFVal < 0) { lastFVal = 1000000; }

            for (int i = start; i < stop; i += 5)
            {
                fVal = BitConverter.ToInt32(values, i + 1);
                if (lastFVal != (fVal - 1) && !(fVal == 0 && lastFVal == 1000000)) { Console.WriteLine("ERROR F"); }
                lastFVal = fVal;

                if (fValuePairs.TryGetValue(values[i], out var ident))
                {
                    logs[-2].Add(ident + " " + fVal);
                }
                else
                {
                    logs[-2].Add(values[i].ToString() + " " + fVal);
                }
            }
        }
        /// <summary>
        /// Records laid out as process byte, format byte, 8-byte time, 4-byte float, then text
        /// bytes ending in 0. The first record's header starts at start; each later header follows
        /// its record's 0 byte.
        /// </summary>
        private static void LoopStrValues(int start, int stop, byte[] values, ref Dictionary<int, List<string>> logs)
        {
            byte proc = values[start];
            byte format = values[start + 1];
            ulong time = BitConverter.ToUInt64(values, start + 2);
            ulong lastTime = time;
            float fVal = BitConverter.ToSingle(values, start + 10);
            // The 14 header bytes (1 + 1 + 8 + 4) are skipped to reach the first text byte.
            start += 14;

            StringBuilder message = new StringBuilder();
            int i = start;
            while (true)
            {
                if (values[i] == 0)
                {//Zeilenende gefunden
                    if (message.Length != 0)
                    {
                        // The process tag is inserted after the time, so it ends up first. With
                        // proc 2, format 5, text "hi" and printTime off, logs[5] gets "[Proc2]hi"
                        // and logs[-1] gets "[5][Proc2]hi".
                        if (printTime) message.Insert(0, "[" + (time * 1e-07).ToString() + " sec] ");
                        if (printProcess) message.Insert(0, "[Proc" + proc.ToString() + "]");
                        if (!logs.ContainsKey(format))
                        {
                            logs.Add(format, new List<string>());
                        }
                        logs[format].Add(message.ToString());
                        message.Insert(0, "[" + format.ToString() + "]");
                        logs[-1].Add(message.ToString());
                        message.Clear();
                    }
                    // The walk stops only at a 0 byte whose next index reaches stop. An empty
                    // record still has its header read and is skipped.
                    if (i + 1 >= stop) { return; }
                    proc = values[i + 1];
                    format = values[i + 2];
                    time = BitConverter.ToUInt64(values, i + 3);
                    fVal = BitConverter.ToSingle(values, i + 11);
                    // Skips the 0 byte plus the next 14-byte header.
                    i += 15;
                    ulong timeDiff = (time - lastTime);
                    lastTime = time;
                    // A gap over 21474836 steps (about 2.1 sec) sets the flag; a time going
                    // backwards wraps the unsigned difference and sets it too. Only a new start
                    // clears it. Each such gap counts for the statistics printed at closing.
                    if (timeDiff > 21474836) { bufferOverflow = true; bufferOverflowCount++; }
                }
                else if (values[i] == 0x0B)
                {//float value gefunden
                    // A 0x0B byte is replaced by the record's single float, so every 0x0B in one
                    // record shows the same value.
                    message.Append(fVal.ToString());
                    i++;
                }
                else
                {
                    message.Append((char)values[i]);
                    i++;
                }
            }
        }
        /// <summary>
        /// Running mean with count as the weight of the new sample. With trackValue 2, count 2 and
        /// addVal 4, it gives 2 × 0.5 + 4 × 0.5 = 3 and count becomes 3. With count 1, the result
        /// is addVal alone.
        /// </summary>
        private static void TrackVariable(ref float trackValue, ref int count, float addVal)
        {
            trackValue = trackValue * (1f - (1f / count)) + addVal * (1f / count);
            count++;
            // At exactly 1000 samples, the mean is printed and device parameter 10 is set to -1.
            if (count == 1000)
            {
                Console.WriteLine("Auswertung: " + trackValue);
                adwin.Pars[10].Value = -1;
            }
        }
    }
}
