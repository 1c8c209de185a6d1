/*
 * Displays debug log output from an ADwin device in per-channel text boxes and can also append it
 * to a text file. A connection-check worker polls the device in an endless chain and drives the
 * State property; on boot, State starts the UI timer and three workers that read raw log data,
 * decode it and read header parameters, all through the static LogData. The decode worker queues
 * lines in uiLogs and printLogs under locks, and each timer tick drains those queues into the
 * channel panes and the chosen file. Switching to NotBooted stops the timer, and the looping
 * workers end at their next state check without being restarted.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using ADwin.Driver;

namespace ADwinC_DebugLog
{
    public partial class ConsoleF : Form
    {
        /// <summary>
        /// Current device handle; it is null until InitADwinSystem succeeds, and the connection
        /// check treats null as a failed connection.
        /// </summary>
        private ADwinSystem adwin = null;
        private NumToStringLVForm numToStringDialog;
        /// <summary>
        /// One read-only text box per channel number. AddChannel creates it when lines for that
        /// channel first arrive, and ClearChannel disposes it.
        /// </summary>
        private Dictionary<byte, TextBox> logChannels;
        private Dictionary<byte, Label> channelLabels;
        /// <summary>
        /// Lines decoded but not yet shown, keyed by channel. The decode worker fills it and the UI
        /// timer drains it, both inside lock(uiLogs).
        /// </summary>
        private Dictionary<byte, List<string>> uiLogs;
        /// <summary>
        /// Lines waiting to be appended to currentLogFile; each timer tick writes and clears them
        /// under lock(printLogs).
        /// </summary>
        private List<string> printLogs;

        /// <summary>
        /// Ids of decode passes in progress, kept in ascending order. Each pass waits until the id
        /// below its own is gone, so passes publish their lines in start order.
        /// </summary>
        private List<int> currentThreadsIds;
        // Last set of devices recognized
        private int[] configuredDevices = null;

        /// <summary>
        /// Setting the state starts and stops the pipeline. Booted sets a 500 ms tick and starts
        /// any idle worker, NotBooted stops the timer, Running only records the value, and any
        /// other value is ignored. Because every start is guarded by IsBusy, setting Booted again
        /// does not start a second copy of a worker.
        /// </summary>
        public ADwinState State
        {
            get
            {
                return _state;
            }
            set
            {
                switch (value)
                {
                    case ADwinState.NotBooted:
                        Ui_T.Stop();
                        break;

                    case ADwinState.Booted:
                        Ui_T.Interval = 500;
                        if (!Ui_T.Enabled)
                            Ui_T.Start();

                        // Start communication operations
                        if (!ReadData_BW.IsBusy)
                            ReadData_BW.RunWorkerAsync();

                        // Start interpret operations
                        if (!InterpretData_BW.IsBusy)
                            InterpretData_BW.RunWorkerAsync();

                        // Start parameter read operations
                        if (!ReadParams_BW.IsBusy)
                            ReadParams_BW.RunWorkerAsync();

                        break;

                    case ADwinState.Running:
                        break;

                    default:
                        // Unknown states return before _state is assigned, so the stored state
                        // stays as it was.
                        return;
                }

                _state = value;
            }
        }
        private ADwinState _state = ADwinState.NotBooted;




        /// <summary>
        /// The connection poller starts before Load while adwin is still null. Its first result is
        /// therefore a failure, and the state stays NotBooted until a device is selected.
        /// </summary>
        public ConsoleF()
        {
            InitializeComponent();
            logChannels = new Dictionary<byte, TextBox>();
            channelLabels = new Dictionary<byte, Label>();
            uiLogs = new Dictionary<byte, List<string>>();
            printLogs = new List<string>();
            currentThreadsIds = new List<int>();
            numToStringDialog = new NumToStringLVForm();

            CheckConnection_BW.RunWorkerAsync();
        }
        /// <summary>
        /// Upper bound on the lines kept in each channel pane; WriteLogsToText drops the oldest
        /// lines first.
        /// </summary>
        private int maxNumberLogs = 1000;
        private string currentLogFile = "";

        /// <summary>
        /// Peak number of concurrent decode passes seen; it is printed to the console when the form
        /// closes.
        /// </summary>
        int maxThreads = 0;

        private void ConsoleF_Load(object sender, EventArgs e)
        {
            State = ADwinState.NotBooted;
            // Checking this box fires PrintToLog_CB_CheckedChanged, which starts Ui_T again even
            // before any device boots. The two print options below pass their values to LogData
            // through their handlers in the same way.
            PrintToLog_CB.Checked = true;
            PrintToFile_CB.Checked = false;
            PrintTimeCB.Checked = true;
            PrintProcCB.Checked = true;

            // This call fills the list, and index 0 then selects the "--" entry. That entry fails
            // int.TryParse, so InitADwinSystem(-1) is called.
            DeviceNumber_CB_Click(sender, e);
            DeviceNumber_CB.SelectedIndex = 0;
        }

        private void ConsoleF_FormClosed(object sender, FormClosedEventArgs e)
        {
            Console.WriteLine("Interpret Threads Used: " + maxThreads);
            Console.WriteLine("Buffer Overflow Count: " + LogData.bufferOverflowCount);
        }


        /// <summary>
        /// Runs one decode pass: it takes decoded logs from LogData, then copies channel lines into
        /// uiLogs and file lines into printLogs. Keys 0 to 255 are channels, -1 holds the file
        /// lines, and -2 holds string entries, which go both to channel 0 and to the file. Keys -1
        /// and -2 are indexed directly, so they must be present whenever decoding succeeds.
        /// </summary>
        private void InterpretPrintData()
        {
            // Get parallel thread number
            int threadId;
            lock (currentThreadsIds)
            {
                if (currentThreadsIds.Count > 0)
                {
                    // Each new id is one above the highest active id. With ids 3 and 4 active the
                    // next pass gets 5, and an empty list restarts numbering at 0.
                    threadId = currentThreadsIds[currentThreadsIds.Count - 1] + 1;
                }
                else
                {
                    threadId = 0;
                }

                currentThreadsIds.Add(threadId);

                if (currentThreadsIds.Count > maxThreads)
                {
                    maxThreads = currentThreadsIds.Count;
                }
            }

            bool success;
            Dictionary<int, List<string>> localLogs;

            // A stretch that fails to decode is dropped like an empty one, so its id is still
            // removed below and later tasks do not wait for it.
            try { success = LogData.InterpretLogs(out localLogs); }
            catch (Exception) { success = false; localLogs = null; }

            if (success)
            {
                // Waiting for last thread to end updating the UI
                // Only over the UI, not the worker counterpart
                // This ensures orderly printing
                SpinWait sWait = new SpinWait();
                while (true)
                {
                    // Pass 0 checks for -1, which is never listed, so it proceeds at once. Pass 5
                    // spins until pass 4 has removed its id.
                    lock (currentThreadsIds) { if (!currentThreadsIds.Contains(threadId - 1)) break; }
                    sWait.SpinOnce();
                }

                // Printing to log
                if (PrintToLog_CB.Checked)
                {
                    // Only update UI if it is enabled
                    lock (uiLogs)
                    {
                        // Filter all the standard channels
                        foreach (var item in localLogs)
                        {
                            // Keys outside the byte range, including the -1 and -2 collections,
                            // are not channels and are skipped here.
                            if ((item.Key < 0) || (item.Key > byte.MaxValue)) continue;

                            if (!uiLogs.ContainsKey((byte)item.Key))
                            {
                                uiLogs.Add((byte)item.Key, new List<string>());
                            }

                            uiLogs[(byte)item.Key].AddRange(item.Value);
                        }

                        // Edge case for string logs
                        if (localLogs[-2].Count > 0)
                        {
                            if (!uiLogs.ContainsKey((byte)0))
                                uiLogs.Add((byte)0, new List<string>());
                            uiLogs[(byte)0].AddRange(localLogs[-2]);
                        }
                    }
                }

                // Printing to file
                if (PrintToFile_CB.Checked)
                {
                    lock (printLogs)
                    {
                        // Printing includes + intLog and all string logs
                        printLogs.AddRange(localLogs[-1]);
                        printLogs.AddRange(localLogs[-2]);
                    }
                }
            }

            // Done with thread, remove from list
            lock (currentThreadsIds)
            { currentThreadsIds.Remove(threadId); }
        }

        /// <summary>
        /// Rebuilds the device drop-down from ADwinSystem.ConfiguredDevices only when that set
        /// differs from the last one. Clicking the box when nothing has changed keeps the current
        /// selection.
        /// </summary>
        private void DeviceNumber_CB_Click(object sender, EventArgs e)
        {
            List<int> num = new List<int>();
            num.AddRange(ADwinSystem.ConfiguredDevices);

            if (configuredDevices != null)
            {
                if (configuredDevices.SequenceEqual(num)) return;
            }

            DeviceNumber_CB.Items.Clear();
            // The "--" placeholder sits at index 0 ahead of the devices. Selecting it makes
            // SelectedValueChanged call InitADwinSystem(-1).
            DeviceNumber_CB.Items.Add("--");
            for (int i = 0; i < num.Count; i++)
            {
                DeviceNumber_CB.Items.Add(num[i]);
            }

            configuredDevices = num.ToArray();
        }

        /// <summary>
        /// Text that parses as a number switches to that device unless it matches the current one.
        /// Any other text, such as "--", passes -1.
        /// </summary>
        private void DeviceNumber_CB_SelectedValueChanged(object sender, EventArgs e)
        {
            int num;
            if (int.TryParse(DeviceNumber_CB.Text, out num))
            {
                // Don't do anything if the same number is reselected
                if (adwin == null || num != adwin.DeviceNumber)
                    InitADwinSystem(num);
            }
            else
            {
                InitADwinSystem(-1);
            }
        }

        /// <summary>
        /// Runs on the UI thread, every 500 ms once booted, and moves queued lines out to the panes
        /// and the file.
        /// </summary>
        private void Ui_T_Tick(object sender, EventArgs e)
        {
            // A new start on the device discards all panes, so channels are rebuilt from the
            // entries decoded since; newStart is set before the first of them is decoded.
            if (LogData.newStart)
            {
                LogData.newStart = false;
                ClearChannel();
            }
            if (PrintToLog_CB.Checked)
                WriteLogsToText();
            if (PrintToFile_CB.Checked)
                WriteLogsToFile();
        }

        /// <summary>
        /// Puts each channel's pending lines after the lines already shown and keeps only the
        /// newest maxNumberLogs. For example, 990 shown lines plus 30 new ones make 1020; the first
        /// 20 are removed, leaving 1000 that end with the new lines. The caret is then moved to the
        /// end so the pane scrolls to the latest line.
        /// </summary>
        private void WriteLogsToText()
        {
            // This count is read outside the lock only as a quick skip; each channel is checked
            // again inside the lock.
            if (uiLogs.Count == 0) return;

            lock (uiLogs)
            {
                foreach (var item in uiLogs)
                {
                    if (item.Value.Count == 0) continue;

                    // Create channel if needed
                    if (!logChannels.ContainsKey(item.Key))
                    {
                        AddChannel(item.Key);
                    }

                    item.Value.InsertRange(0, logChannels[item.Key].Lines);

                    if (item.Value.Count > maxNumberLogs)
                    {
                        item.Value.RemoveRange(0, item.Value.Count - maxNumberLogs);
                    }

                    logChannels[item.Key].Lines = item.Value.ToArray();

                    // The merged list is the pending list itself, so without this clear those
                    // lines would be shown again on the next tick.
                    uiLogs[item.Key].Clear();
                    logChannels[item.Key].Select(logChannels[item.Key].Text.Length, 0);
                    logChannels[item.Key].ScrollToCaret();
                }
            }


        }

        /// <summary>
        /// Nothing is written until a file has been chosen. Each flush appends the queued lines and
        /// empties the queue, so each line reaches the file once.
        /// </summary>
        private void WriteLogsToFile()
        {
            if (currentLogFile == "") return;

            lock (printLogs)
            {
                if (printLogs.Count == 0) return;
                File.AppendAllLines(currentLogFile, printLogs.ToArray());
                printLogs.Clear();
            }

        }

        private void ReadData_BW_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        { e.Result = LogData.ReadLog(); }

        /// <summary>
        /// Chains itself: each completed read starts the next one while the state is not NotBooted.
        /// A successful read moves Booted to Running, and a failed one moves Running back to
        /// Booted. The Booted setter may already have restarted this worker, so IsBusy is checked
        /// first, because calling RunWorkerAsync on a busy worker throws.
        /// </summary>
        private void ReadData_BW_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            if ((bool)e.Result && State == ADwinState.Booted) State = ADwinState.Running;

            if (!(bool)e.Result && State == ADwinState.Running) State = ADwinState.Booted;
            if (State != ADwinState.NotBooted)
            {
                if (!ReadData_BW.IsBusy)
                    ReadData_BW.RunWorkerAsync();
            }

            // Indicators
            if (LogData.bufferOverflow)
            {
                // The form turns salmon while LogData reports a buffer overflow and returns to its
                // default colour otherwise.
                this.BackColor = System.Drawing.Color.Salmon;
            }
            else
            {
                this.BackColor = System.Drawing.Color.Empty;
            }
        }

        /// <summary>
        /// Loops until the state becomes NotBooted, reading a header snapshot and then spinning
        /// until LogData sets newIntLog.
        /// </summary>
        private void ReadParams_BW_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            SpinWait sWait = new SpinWait();

            while (State != ADwinState.NotBooted)
            {
                // Takes one snapshot off the queue; once it is empty the flag is cleared so the loop
                // waits for fresh data.
                LogData.InterpretHeader();

                while (!LogData.newIntLog)
                {
                    sWait.SpinOnce();
                }
            }
        }

        private void ReadParams_BW_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            if (State != ADwinState.NotBooted)
            {
                if (!ReadParams_BW.IsBusy)
                    ReadParams_BW.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Spins on newByteLog between decode passes. When the state becomes NotBooted the outer
        /// loop ends, and the completed handler does not restart the worker.
        /// </summary>
        private void InterpretData_BW_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            SpinWait sWait = new SpinWait();
            while (State != ADwinState.NotBooted)
            {
                while (!LogData.newByteLog)
                {
                    sWait.SpinOnce();
                }

                // The flag stays set until a pass finds no stretch queued, so the passes run one
                // after another on this worker.
                InterpretPrintData();
            }
        }

        private void InterpretData_BW_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            if (State != ADwinState.NotBooted)
            {
                if (!InterpretData_BW.IsBusy)
                    InterpretData_BW.RunWorkerAsync();
            }
        }

        private void PrintToLog_CB_CheckedChanged(object sender, EventArgs e)
        {
            if (PrintToLog_CB.Checked)
            {
                if (!Ui_T.Enabled) Ui_T.Start();
            }
            else if (!PrintToFile_CB.Checked)
            {
                // File writes are done on the same tick, so the timer only stops when file output
                // is off too.
                Ui_T.Stop();
            }
        }

        /// <summary>
        /// Checking the box opens the save dialog first; cancelling it unchecks the box, which
        /// re-enters this handler and clears currentLogFile. Unchecking the box leaves the timer
        /// running.
        /// </summary>
        private void PrintToFile_CB_CheckedChanged(object sender, EventArgs e)
        {
            if (PrintToFile_CB.Checked)
            {
                SelectLogSave();
                if (!Ui_T.Enabled) Ui_T.Start();
            }
            else
            {
                currentLogFile = "";
            }
        }

        private void SelectLogSave()
        {
            // Spaces, dots, colons and slashes from the current date and time are replaced with
            // underscores to make a default file name.
            StringBuilder defFilename = new StringBuilder("ADwinLog_" + DateTime.Now.ToString());
            defFilename.Replace(" ", "_");
            defFilename.Replace(".", "_");
            defFilename.Replace(":", "_");
            defFilename.Replace("/", "_");
            PrintFile_SFD.FileName = defFilename.ToString();
            // ShowDialog blocks the form until the user picks a file or cancels.
            DialogResult result = PrintFile_SFD.ShowDialog(this);

            if (result == DialogResult.OK)
            {
                currentLogFile = PrintFile_SFD.FileName;
            }
            else
            {
                PrintToFile_CB.Checked = false;
            }

        }

        /// <summary>
        /// Creates a system object for the chosen device number and passes it to LogData once the
        /// number is accepted. If either step throws, it returns false and sets adwin to null, so
        /// the next connection check fails.
        /// </summary>
        private bool InitADwinSystem(int deviceNo)
        {
            try
            {
                Tools.SetExtendedDebugPattern("AdWiN_All");
                // The new system object is handed to LogData once its device number is set. If
                // setting the number throws, the local reference becomes null while LogData keeps
                // the device before.
                adwin = new ADwinSystem();
                // Throws exception if device is not connected
                adwin.DeviceNumber = deviceNo;
                LogData.NewDevice(adwin);
            }
            catch (Exception)
            {
                adwin = null;
                return false;
            }
            return true;
        }

        /// <summary>
        /// A null adwin reports BufferWriteError, which is handled like any other unsuccessful
        /// result.
        /// </summary>
        private void CheckConnection_BW_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            if (adwin == null)
            {
                e.Result = CommunicationState.BufferWriteError;
            }
            else
            {
                e.Result = adwin.TestCommunication();
            }
        }

        private void CheckConnection_BW_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // Polls without pause, since each completion starts the next check. Success moves
            // NotBooted to Booted, and any failure while Booted or Running falls back to
            // NotBooted.
            if ((CommunicationState)e.Result == CommunicationState.OperationSuccessful && State == ADwinState.NotBooted) State = ADwinState.Booted;
            else if ((CommunicationState)e.Result != CommunicationState.OperationSuccessful && State != ADwinState.NotBooted) State = ADwinState.NotBooted;

            CheckConnection_BW.RunWorkerAsync();
        }

        private void EditNumToString_Click(object sender, EventArgs e)
        {
            numToStringDialog.ShowDialog();
        }

        /// <summary>
        /// Empties the visible text only; the panes, labels and pending queues are kept.
        /// </summary>
        private void ClearLogsB_Click(object sender, EventArgs e)
        {
            foreach (var item in logChannels)
            {
                logChannels[item.Key].Text = "";
            }
        }

        /// <summary>
        /// Disposes every pane and label and empties the panel. The next WriteLogsToText then
        /// recreates panes only for channels that receive lines again.
        /// </summary>
        private void ClearChannel()
        {
            // Clear Channels
            foreach (var item in logChannels)
            {
                item.Value.Dispose();
                channelLabels[item.Key].Dispose();
            }
            logChannels.Clear();
            channelLabels.Clear();
            DynamicTBP.Controls.Clear();
        }

        /// <summary>
        /// Creates a pane and its label for a channel and adds both to the panel. It then lays out
        /// all panes again so the new one takes its share of the width.
        /// </summary>
        private void AddChannel(byte id)
        {
            TextBox logContainer = new TextBox();
            Label logLabel = new Label();
            logChannels.Add(id, logContainer);
            channelLabels.Add(id, logLabel);

            // Arrange container
            logContainer.Anchor = AnchorStyles.Top | AnchorStyles.Bottom;

            // The label's default height is subtracted, leaving room above the pane for the label.
            logContainer.Height = this.DynamicTBP.Height - logLabel.Height;

            // Arrange label
            logLabel.Anchor = AnchorStyles.Top;
            logLabel.Text = "Channel " + id + ":";

            logContainer.Multiline = true;
            logContainer.ScrollBars = ScrollBars.Vertical;
            logContainer.ReadOnly = true;

            //Add to dynamic panel
            DynamicTBP.Controls.Add(logContainer);
            DynamicTBP.Controls.Add(logLabel);

            ArrangeLogChannelLayout();
            DynamicTBP.Show();
        }

        private void ConsoleF_SizeChanged(object sender, EventArgs e)
        {
            ArrangeLogChannelLayout();
        }

        /// <summary>
        /// Splits the panel width evenly among the panes in ascending channel order, with each
        /// label at the top and its pane just below. For example, a 604-pixel panel with 3 channels
        /// gives width 201 at x 0, 201 and 402, leaving the last pixel unused. An empty set returns
        /// early, which also avoids dividing by zero.
        /// </summary>
        private void ArrangeLogChannelLayout()
        {
            if (logChannels.Count == 0) return;

            int width = DynamicTBP.Width / logChannels.Count;

            List<byte> order = new List<byte>();

            foreach (var item in logChannels)
            {
                order.Add(item.Key);
            }
            order.Sort();

            for (int i = 0; i < order.Count; i++)
            {
                byte key = order[i];
                logChannels[key].Location = new System.Drawing.Point(
                    (i * width), this.channelLabels[key].Height);

                this.channelLabels[key].Location = new System.Drawing.Point((i * width), 0);
                logChannels[key].Width = width;
            }
        }

        private void PrintTimeCB_CheckedChanged(object sender, EventArgs e)
        {
            // The check box value is copied into a static LogData flag; the form does not read it
            // back.
            LogData.printTime = PrintTimeCB.Checked;
        }

        private void PrintProcCB_CheckedChanged(object sender, EventArgs e)
        {
            LogData.printProcess = PrintProcCB.Checked;
        }
    }
}
