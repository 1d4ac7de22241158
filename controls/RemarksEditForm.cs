/*
 * A dialog with one text box for a remark and a multi-line text box for an explanation, read and
 * written through the Remarks and Explain properties. OK and Cancel only set the dialog result;
 * the caller reads the properties afterward.
 */
using System.Drawing;
using System.Windows.Forms;

namespace PLCAP
{
    /// <summary>
    /// The dialog in which an Admin edits a register's remark and explanation.
    /// </summary>
    public class RemarksEditForm : Form
    {
        private readonly TextBox RemarksBox = new TextBox { Width = 360 };
        private readonly TextBox ExplainBox = new TextBox { Width = 360, Height = 80, Multiline = true };

        public RemarksEditForm()
        {
            // Because DialogResult is set on each button, a click closes a dialog shown with
            // ShowDialog and reports OK or Cancel without any click handler.
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
            panel.Controls.AddRange(new Control[] { new Label { Text = "備註" }, RemarksBox, new Label { Text = "說明" }, ExplainBox, ok, cancel });
            Controls.Add(panel);
            // Enter triggers OK and Escape triggers Cancel.
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(380, 250);
        }

        /// <summary>
        /// Passes straight through to the text box, so a value set before showing appears prefilled
        /// and edits are read back after closing.
        /// </summary>
        public string Remarks
        {
            get { return RemarksBox.Text; }
            set { RemarksBox.Text = value; }
        }

        public string Explain
        {
            get { return ExplainBox.Text; }
            set { ExplainBox.Text = value; }
        }
    }
}
