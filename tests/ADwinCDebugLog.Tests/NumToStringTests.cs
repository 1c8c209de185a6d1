/*
 * Drives the dialog that edits the number-to-text table. Each test opens the dialog on the UI
 * thread, types into the identifier and text boxes and clicks buttons by name, and answers any
 * message box or file dialog with Answer. It then checks the list box against LogData's
 * fValuePairs and DBT.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ADwin.Driver;
using ADwinC_DebugLog;
using Xunit;

namespace ADwinCDebugLog.Tests
{
    public class NumToStringTests : Fixture
    {
        private static void WithDialog(Action<NumToStringLVForm> body)
        {
            OnUi(() =>
            {
                var f = new NumToStringLVForm();
                f.Show();
                // Close runs in finally so a failed assertion does not leave the dialog open on
                // the shared UI thread.
                try { body(f); }
                finally { f.Close(); }
            });
        }

        private static void Enter(Form f, string id, string text, string button)
        {
            Find<TextBox>(f, "Identifier_TB").Text = id;
            Find<TextBox>(f, "ReplaceText_TB").Text = text;
            Find<Button>(f, button).PerformClick();
        }

        private static string[] Listed(Form f)
        {
            return Find<ListBox>(f, "Dictionary_LB").Items.Cast<object>().Select(o => o.ToString()).ToArray();
        }

        [Fact]
        public void TableIsEditedSavedAndLoaded()
        {
            string file = Path.Combine(Dir, "table.adb");
            WithDialog(f =>
            {
                var type = Find<ComboBox>(f, "DebugType_CB");
                type.SelectedIndex = 0;
                // Setting SelectedIndex from code does not raise SelectionChangeCommitted, so the
                // handler is called directly; index 0 selects Byte.
                Call(f, "DebugType_CB_SelectionChangeCommitted");
                Assert.Equal(LogData.DebugType.Byte, LogData.DBT);

                var list = Find<ListBox>(f, "Dictionary_LB");
                Enter(f, "5", "five", "Add_B");
                Enter(f, "3", "three", "Add_B");
                // The list is sorted by identifier, whatever order the entries were added in.
                Assert.Equal(new[] { "3: three", "5: five" }, Listed(f));
                list.SelectedIndex = 1;
                Assert.Equal("5", Find<TextBox>(f, "Identifier_TB").Text);
                // Selecting an entry fills the boxes with it; Edit then replaces identifier 5 with
                // 1, and the table's float keys follow.
                Enter(f, "1", "one", "Edit_B");
                Assert.Equal(new[] { "1: one", "3: three" }, Listed(f));
                Assert.Equal(new[] { 1f, 3f }, LogData.fValuePairs.Keys);

                Field<SaveFileDialog>(f, "SaveFileDialog").FileName = file;
                Answer(true);
                Find<Button>(f, "Save_B").PerformClick();
                list.SelectedIndex = 0;
                Find<Button>(f, "Delete_B").PerformClick();
                Assert.Equal(new[] { "3: three" }, Listed(f));

                Field<OpenFileDialog>(f, "OpenFileDialog").FileName = file;
                Answer(true);
                Find<Button>(f, "Load_B").PerformClick();
                Assert.Equal(new[] { "1: one", "3: three" }, Listed(f));
                Assert.Equal("one", LogData.fValuePairs[1]);
            });
        }

        [Fact]
        public void InputErrorsWrongFileAndRunningProcessLeaveAllAsItWas()
        {
            string wrong = Path.Combine(Dir, "wrong.adb");
            File.WriteAllText(wrong, "no table");
            Device(1, true);
            Data248(1, 1);
            WithDialog(f =>
            {
                Enter(f, "3", "three", "Add_B");
                // Three message boxes follow, one for each rejected entry: empty identifier, an
                // identifier that is not a number, and empty text.
                Answer(true, true, true);
                Enter(f, "", "x", "Add_B");
                Enter(f, "x", "x", "Add_B");
                Enter(f, "4", "", "Add_B");
                // An identifier that is listed changes that entry's text.
                Enter(f, "3", "drei", "Add_B");
                Field<OpenFileDialog>(f, "OpenFileDialog").FileName = wrong;
                // The first answer accepts the open dialog and the second closes the format error;
                // only message boxes add to Said, so Said holds four texts.
                Answer(true, true);
                Find<Button>(f, "Load_B").PerformClick();
                Assert.Equal(new[] { "No identifier number specified", "Identifier was no floating point number",
                    "Replacement text is empty", "The selected file does not have the correct format" }, Said);
                Assert.Equal(new[] { "3: drei" }, Listed(f));

                // While a process runs the message type stays.
                LogData.adwin = new ADwinSystem { DeviceNumber = 1 };
                LogData.ReadLog();
                // Reading device 1's running state marks a process as running, so the type change
                // is refused and the combo box returns to the String entry at index 2.
                LogData.InterpretHeader();
                var type = Find<ComboBox>(f, "DebugType_CB");
                type.SelectedIndex = 1;
                Call(f, "DebugType_CB_SelectionChangeCommitted");
                Assert.Equal(LogData.DebugType.String, LogData.DBT);
                Assert.Equal(2, type.SelectedIndex);
            });
        }
    }
}
