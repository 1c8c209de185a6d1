/*
 * Window for editing LogData.fValuePairs, the number-to-text table the decoders use, and for
 * picking the debug type. Dictionary_LB shows one "key: text" row per entry at the same index the
 * entry has in the SortedList, so adding, deleting and editing work by that shared index. Save and
 * Load write and read the table as a BinaryFormatter list of pairs, and PairListBinder limits
 * which types Load may create. The combo box asks LogData.TrySetDBT for a change and snaps back
 * when the change is refused.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace ADwinC_DebugLog
{
    public class NumToStringLVForm : Form
    {
        private ListBox Dictionary_LB;
        private TextBox ReplaceText_TB;
        private Label ReplaceText_L;
        private TextBox Identifier_TB;
        private Label Identifier_L;
        private Button Add_B;
        private Button Delete_B;
        private Button Load_B;
        private Button Save_B;
        private SaveFileDialog SaveFileDialog;
        private OpenFileDialog OpenFileDialog;
        private Button Edit_B;
        private ComboBox DebugType_CB;
        private Label DebugType_L;

        private IContainer components = null;

        public NumToStringLVForm()
        {
            InitializeComponent();
            // Enum.GetValues lists the values in ascending order, so the list index equals the
            // enum's int value; index 2 is String.
            DebugType_CB.DataSource = Enum.GetValues(typeof(LogData.DebugType));
            DebugType_CB.SelectedIndex = (int)LogData.DebugType.String;
        }

        /// <summary>
        /// Only the three listed pair types resolve. Any other type name throws
        /// SerializationException, which Load_B_Click reports as a format error.
        /// </summary>
        private sealed class PairListBinder : System.Runtime.Serialization.SerializationBinder
        {
            private static readonly Type[] allowedTypes =
            {
                typeof(List<KeyValuePair<float, string>>),
                typeof(KeyValuePair<float, string>),
                typeof(KeyValuePair<float, string>[])
            };

            public override Type BindToType(string assemblyName, string typeName)
            {
                // With throwOnError false, an unknown name gives null and is rejected with the
                // same exception.
                Type type = Type.GetType(typeName + ", " + assemblyName, false);
                if (type == null || Array.IndexOf(allowedTypes, type) < 0)
                {
                    throw new System.Runtime.Serialization.SerializationException("Type not allowed: " + typeName);
                }
                return type;
            }
        }

        private void Confirm_B_Click(object sender, EventArgs e)
        {
            if (!TryInterpretInput(out var kvp)) { return; }
            AddPair(kvp);
        }

        private void Save_B_Click(object sender, EventArgs e)
        {
            DialogResult result = SaveFileDialog.ShowDialog();
            if (result == DialogResult.OK)
            {
                // The copy is in ascending key order and has the list type Load_B_Click casts to.
                List<KeyValuePair<float, string>> saveValues = new List<KeyValuePair<float, string>>();

                //kvps umspeichern um das aktuelle format zu nutzen
                foreach (var kvp in LogData.fValuePairs)
                {
                    saveValues.Add(kvp);
                }
                //Values in file schreiben
                using (var stream = System.IO.File.Create(SaveFileDialog.FileName))
                {
                    var formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                    formatter.Serialize(stream, saveValues);
                }
            }
        }

        private void Load_B_Click(object sender, EventArgs e)
        {
            DialogResult result = OpenFileDialog.ShowDialog();
            if (result == DialogResult.OK)
            {
                List<KeyValuePair<float, string>> saveValues;

                //von datei lesen
                using (var stream = System.IO.File.OpenRead(OpenFileDialog.FileName))
                {
                    var formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                    formatter.Binder = new PairListBinder();
                    try
                    {
                        saveValues = (List<KeyValuePair<float, string>>)formatter.Deserialize(stream);
                    }
                    catch (Exception )
                    {
                        MessageBox.Show(this, "The selected file does not have the correct format", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                }
                //interpretieren
                LogData.fValuePairs.Clear();
                Dictionary_LB.Items.Clear();

                //anzeigen
                foreach (var kvp in saveValues)
                {
                    LogData.fValuePairs.Add(kvp.Key, kvp.Value);
                    // Each row is inserted at its key's sorted index, so rows line up with the
                    // SortedList whatever the file order. Loading keys 5 then 2 puts 5 at row 0,
                    // then 2 at row 0 with 5 moving to row 1.
                    Dictionary_LB.Items.Insert(LogData.fValuePairs.IndexOfKey(kvp.Key), kvp.Key.ToString() + ": " + kvp.Value);
                }
                // A reload leaves no row selected, so Edit stays off until a row is picked.
                Edit_B.Enabled = false;
            }
        }

        private void Delete_B_Click(object sender, EventArgs e)
        {
            // With nothing selected, SelectedIndex is -1 and DeletePair changes nothing.
            DeletePair(Dictionary_LB.SelectedIndex);
        }

        private void Dictionary_LB_SelectedValueChanged(object sender, EventArgs e)
        {
            // The pair is parsed back from the row text rather than read from the SortedList.
            if (!TryGetKeyValuePair(Dictionary_LB.SelectedIndex, out var kvp))
            { 
                ReplaceText_TB.Text = "";
                Identifier_TB.Text = "";
                Edit_B.Enabled = false;
            }
            else
            {
                Edit_B.Enabled = true;
                Identifier_TB.Text = kvp.Key.ToString();
                ReplaceText_TB.Text = kvp.Value;
            }
        }

        private void NumToStringLVForm_Load(object sender, EventArgs e)
        {

        }

        private void Edit_B_Click(object sender, EventArgs e)
        {
            if (!TryInterpretInput(out var kvp)) { return; }
            // Example with rows for keys 1, 5 and 9, row 2 (key 9) selected and the key changed to
            // 3: key 3 is inserted at row 1, giving 1, 3, 5, 9; since 1 ≤ 2, row 3 is deleted, and
            // row 1 becomes the selection. If the new key already exists, only that key's text
            // changes and the old row stays.
            int selected = Dictionary_LB.SelectedIndex;
            if (!AddPair(kvp)) { return; }//Idx Änderung enthält schon eintrag -> wird nur geaendert
            // An entry inserted at or before the selected one moves it down by one.
            DeletePair(LogData.fValuePairs.IndexOfKey(kvp.Key) <= selected ? selected + 1 : selected);
            Dictionary_LB.SelectedIndex = LogData.fValuePairs.IndexOfKey(kvp.Key);//Anzeigen ändern wegen der Idx veränderung
        }

        /// <summary>
        /// Returns true only when a new row was inserted. For an existing key, the text is replaced
        /// in both the table and the row at its index.
        /// </summary>
        private bool AddPair(KeyValuePair<float, string> kvp)
        {
            if (LogData.fValuePairs.ContainsKey(kvp.Key))
            {
                LogData.fValuePairs[kvp.Key] = kvp.Value;
                Dictionary_LB.Items[LogData.fValuePairs.IndexOfKey(kvp.Key)] = kvp.Key.ToString() + ": " + kvp.Value;
                return false;
            }
            else
            {
                LogData.fValuePairs.Add(kvp.Key, kvp.Value);
                Dictionary_LB.Items.Insert(LogData.fValuePairs.IndexOfKey(kvp.Key), kvp.Key.ToString() + ": " + LogData.fValuePairs[kvp.Key]);
                return true;
            }
        }

        /// <summary>
        /// Removes the same index from the table and the list box, which keeps the two aligned.
        /// </summary>
        private bool DeletePair(int itemIdx)
        {
            if (!(itemIdx >= 0 && itemIdx <= Dictionary_LB.Items.Count) || !(itemIdx <= LogData.fValuePairs.Count))
            { return false; }
            LogData.fValuePairs.RemoveAt(itemIdx);
            Dictionary_LB.Items.RemoveAt(itemIdx);
            return true;
        }

        private bool TryGetKeyValuePair(int itemIdx, out KeyValuePair<float, string> kvp)
        {
            if (itemIdx < 0 || !(itemIdx < Dictionary_LB.Items.Count)) 
            { 
                kvp = default;
                return false; 
            }
            // Rows have the form "key: text". The pieces after the first are joined again with ":
            // ", so "3: a: b" yields key 3 and text "a: b".
            string[] values = Dictionary_LB.Items[itemIdx].ToString().Split(new string[] { ": " }, StringSplitOptions.None);

            if (!float.TryParse(values[0], out var key))
            {
                kvp = default;
                return false; 
            }

            StringBuilder message = new StringBuilder();
            for (int i = 1; i < values.Length; i++)
            {
                message.Append(values[i]);
                if (i < values.Length - 1) message.Append(": ");
            }
            kvp = new KeyValuePair<float, string>(key, message.ToString());
            return true; 
        }

        private bool TryInterpretInput(out KeyValuePair<float, string> kvp)
        {
            // Checks run in order: key present, key parses as a float in the current culture, text
            // not empty. The first failure shows a message and returns false.
            if (Identifier_TB.Text == "")
            {
                MessageBox.Show(this, "No identifier number specified", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                kvp = default;
                return false;
            }
            if (!float.TryParse(Identifier_TB.Text, out var key))
            {
                MessageBox.Show(this, "Identifier was no floating point number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                kvp = default;
                return false;
            }
            if (ReplaceText_TB.Text == "")
            {
                MessageBox.Show(this, "Replacement text is empty", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                kvp = default;
                return false;
            }
            kvp = new KeyValuePair<float, string>(key, ReplaceText_TB.Text);
            return true;
        }

        private void DebugType_CB_SelectionChangeCommitted(object sender, EventArgs e)
        {
            LogData.DebugType type = LogData.DebugType.String;
            // If parsing fails, TryParse sets type to its default, which is Byte, the first value.
            Enum.TryParse(DebugType_CB.SelectedValue.ToString(), out type);
            if (!LogData.TrySetDBT(type))
            {//falsches format ausgewählt -> darf nicht so sein
                // When a running process blocks the change, the box is set back to the type still
                // in force.
                DebugType_CB.SelectedIndex = (int)LogData.DBT;
            }
        }




        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. The Add button runs Confirm_B_Click, Edit starts disabled, and both
        /// file dialogs filter for *.adb files.
        /// </summary>
        private void InitializeComponent()
        {
            this.Dictionary_LB = new System.Windows.Forms.ListBox();
            this.ReplaceText_TB = new System.Windows.Forms.TextBox();
            this.ReplaceText_L = new System.Windows.Forms.Label();
            this.Identifier_TB = new System.Windows.Forms.TextBox();
            this.Identifier_L = new System.Windows.Forms.Label();
            this.Add_B = new System.Windows.Forms.Button();
            this.Delete_B = new System.Windows.Forms.Button();
            this.Load_B = new System.Windows.Forms.Button();
            this.Save_B = new System.Windows.Forms.Button();
            this.SaveFileDialog = new System.Windows.Forms.SaveFileDialog();
            this.OpenFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.Edit_B = new System.Windows.Forms.Button();
            this.DebugType_CB = new System.Windows.Forms.ComboBox();
            this.DebugType_L = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // Dictionary_LB
            // 
            this.Dictionary_LB.FormattingEnabled = true;
            this.Dictionary_LB.Location = new System.Drawing.Point(12, 12);
            this.Dictionary_LB.Name = "Dictionary_LB";
            this.Dictionary_LB.Size = new System.Drawing.Size(241, 186);
            this.Dictionary_LB.TabIndex = 0;
            this.Dictionary_LB.SelectedValueChanged += new System.EventHandler(this.Dictionary_LB_SelectedValueChanged);
            // 
            // ReplaceText_TB
            // 
            this.ReplaceText_TB.Location = new System.Drawing.Point(258, 77);
            this.ReplaceText_TB.Name = "ReplaceText_TB";
            this.ReplaceText_TB.Size = new System.Drawing.Size(188, 20);
            this.ReplaceText_TB.TabIndex = 1;
            // 
            // ReplaceText_L
            // 
            this.ReplaceText_L.AutoSize = true;
            this.ReplaceText_L.Location = new System.Drawing.Point(255, 61);
            this.ReplaceText_L.Name = "ReplaceText_L";
            this.ReplaceText_L.Size = new System.Drawing.Size(94, 13);
            this.ReplaceText_L.TabIndex = 2;
            this.ReplaceText_L.Text = "Replacement Text";
            // 
            // Identifier_TB
            // 
            this.Identifier_TB.Location = new System.Drawing.Point(258, 29);
            this.Identifier_TB.Name = "Identifier_TB";
            this.Identifier_TB.Size = new System.Drawing.Size(100, 20);
            this.Identifier_TB.TabIndex = 3;
            // 
            // Identifier_L
            // 
            this.Identifier_L.AutoSize = true;
            this.Identifier_L.Location = new System.Drawing.Point(255, 12);
            this.Identifier_L.Name = "Identifier_L";
            this.Identifier_L.Size = new System.Drawing.Size(87, 13);
            this.Identifier_L.TabIndex = 4;
            this.Identifier_L.Text = "Number Identifier";
            // 
            // Add_B
            // 
            this.Add_B.Location = new System.Drawing.Point(258, 132);
            this.Add_B.Name = "Add_B";
            this.Add_B.Size = new System.Drawing.Size(75, 23);
            this.Add_B.TabIndex = 5;
            this.Add_B.Text = "Add";
            this.Add_B.UseVisualStyleBackColor = true;
            this.Add_B.Click += new System.EventHandler(this.Confirm_B_Click);
            // 
            // Delete_B
            // 
            this.Delete_B.Location = new System.Drawing.Point(339, 132);
            this.Delete_B.Name = "Delete_B";
            this.Delete_B.Size = new System.Drawing.Size(75, 23);
            this.Delete_B.TabIndex = 5;
            this.Delete_B.Text = "Delete";
            this.Delete_B.UseVisualStyleBackColor = true;
            this.Delete_B.Click += new System.EventHandler(this.Delete_B_Click);
            // 
            // Load_B
            // 
            this.Load_B.Location = new System.Drawing.Point(258, 103);
            this.Load_B.Name = "Load_B";
            this.Load_B.Size = new System.Drawing.Size(75, 23);
            this.Load_B.TabIndex = 6;
            this.Load_B.Text = "Load";
            this.Load_B.UseVisualStyleBackColor = true;
            this.Load_B.Click += new System.EventHandler(this.Load_B_Click);
            // 
            // Save_B
            // 
            this.Save_B.Location = new System.Drawing.Point(339, 103);
            this.Save_B.Name = "Save_B";
            this.Save_B.Size = new System.Drawing.Size(75, 23);
            this.Save_B.TabIndex = 6;
            this.Save_B.Text = "Save";
            this.Save_B.UseVisualStyleBackColor = true;
            this.Save_B.Click += new System.EventHandler(this.Save_B_Click);
            // 
            // SaveFileDialog
            // 
            this.SaveFileDialog.FileName = "MyDebugStrings";
            this.SaveFileDialog.Filter = "ADwin Debug Binary File (*.adb) | *.adb";
            // 
            // OpenFileDialog
            // 
            this.OpenFileDialog.FileName = "openFileDialog1";
            this.OpenFileDialog.Filter = "ADwin Debug Binary File (*.adb) | *.adb";
            // 
            // Edit_B
            // 
            this.Edit_B.Enabled = false;
            this.Edit_B.Location = new System.Drawing.Point(258, 161);
            this.Edit_B.Name = "Edit_B";
            this.Edit_B.Size = new System.Drawing.Size(75, 23);
            this.Edit_B.TabIndex = 8;
            this.Edit_B.Text = "Edit";
            this.Edit_B.UseVisualStyleBackColor = true;
            this.Edit_B.Click += new System.EventHandler(this.Edit_B_Click);
            // 
            // DebugType_CB
            // 
            this.DebugType_CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.DebugType_CB.FormattingEnabled = true;
            this.DebugType_CB.Location = new System.Drawing.Point(365, 29);
            this.DebugType_CB.Name = "DebugType_CB";
            this.DebugType_CB.Size = new System.Drawing.Size(121, 21);
            this.DebugType_CB.TabIndex = 9;
            this.DebugType_CB.SelectionChangeCommitted += new System.EventHandler(this.DebugType_CB_SelectionChangeCommitted);
            // 
            // DebugType_L
            // 
            this.DebugType_L.AutoSize = true;
            this.DebugType_L.Location = new System.Drawing.Point(362, 13);
            this.DebugType_L.Name = "DebugType_L";
            this.DebugType_L.Size = new System.Drawing.Size(112, 13);
            this.DebugType_L.TabIndex = 10;
            this.DebugType_L.Text = "Debug Message Type";
            // 
            // NumToStringLVForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(520, 213);
            this.Controls.Add(this.DebugType_L);
            this.Controls.Add(this.DebugType_CB);
            this.Controls.Add(this.Edit_B);
            this.Controls.Add(this.Save_B);
            this.Controls.Add(this.Load_B);
            this.Controls.Add(this.Delete_B);
            this.Controls.Add(this.Add_B);
            this.Controls.Add(this.Identifier_L);
            this.Controls.Add(this.Identifier_TB);
            this.Controls.Add(this.ReplaceText_L);
            this.Controls.Add(this.ReplaceText_TB);
            this.Controls.Add(this.Dictionary_LB);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "NumToStringLVForm";
            this.Text = "Numbers To String";
            this.Load += new System.EventHandler(this.NumToStringLVForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
