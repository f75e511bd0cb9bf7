/*
 * Shows text in a fixed-size, read-only, scrollable monospaced box filling the window; Message
 * reads and writes that box's text directly, so the text can be set before or after the form is
 * shown.
 */
using System.Drawing;
using System.Windows.Forms;

namespace SelnoTix.Foundation.ASWebServices
{
    /// <summary>
    /// Shows the text of one AMEXSY message (or a message type's help) read-only.
    /// </summary>
    public class AMEXSYViewMessage : Form
    {
        public TextBox txtMessage;

        public AMEXSYViewMessage()
        {
            txtMessage = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 9f) };
            Controls.Add(txtMessage);
            ClientSize = new Size(560, 360);
            StartPosition = FormStartPosition.CenterParent;
            Text = "AMEXSY Message";
        }

        public string Message
        {
            get => txtMessage.Text;
            set => txtMessage.Text = value;
        }
    }
}
