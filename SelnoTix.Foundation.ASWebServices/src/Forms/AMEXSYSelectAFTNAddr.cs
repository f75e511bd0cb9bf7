/*
 * Keeps the address text box and the group checklist in step: checking or unchecking a group adds
 * or removes its address in the text, and assigning AddressGroupList checks each group whose
 * address the text already holds. Set txtTo.Text before AddressGroupList, since the initial checks
 * are read from the text at that moment.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SelnoTix.Foundation.ASWebServices.Helpers;

namespace SelnoTix.Foundation.ASWebServices
{
    /// <summary>
    /// Picks the AFTN addresses a message goes to: the addresses of txtTo (separated by blanks) and the
    /// address groups, where checking a group adds its address and unchecking takes it out.
    /// </summary>
    public class AMEXSYSelectAFTNAddr : Form
    {
        public TextBox txtTo;
        public CheckedListBox lstGroups;
        private List<AFTNAddressGroup> m_Groups = new List<AFTNAddressGroup>();

        public AMEXSYSelectAFTNAddr()
        {
            txtTo = new TextBox { Multiline = true, Dock = DockStyle.Top, Height = 60 };
            lstGroups = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            // The Fill list is added first because docking lays out the last-added controls first,
            // so the list gets only the space the button row and text box leave.
            Controls.Add(lstGroups);
            Controls.Add(txtTo);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(420, 320);
            Text = "Select AFTN addresses";
            // ItemCheck fires before the state changes, so the handler reads e.NewValue rather
            // than the item's current check.
            lstGroups.ItemCheck += (s, e) => SetAddress(((AFTNAddressGroup)lstGroups.Items[e.Index]).FromEndPoint, e.NewValue == CheckState.Checked);
        }

        public List<AFTNAddressGroup> AddressGroupList
        {
            get => m_Groups;
            set
            {
                m_Groups = value ?? new List<AFTNAddressGroup>();
                lstGroups.Items.Clear();
                foreach (var group in m_Groups)
                    lstGroups.Items.Add(group, Addresses().Contains(group.FromEndPoint, StringComparer.OrdinalIgnoreCase));
            }
        }

        private List<string> Addresses() => txtTo.Text.Split(new[] { ' ', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries).ToList();

        /// <summary>
        /// Removes every case-insensitive copy before adding, so duplicates collapse and a checked
        /// address moves to the end; e.g. "AAA bbb BBB" with BBB checked becomes "AAA BBB", and any
        /// line breaks become single spaces.
        /// </summary>
        private void SetAddress(string address, bool present)
        {
            var addresses = Addresses();
            addresses.RemoveAll(a => string.Equals(a, address, StringComparison.OrdinalIgnoreCase));
            if (present)
                addresses.Add(address);
            txtTo.Text = string.Join(" ", addresses);
        }
    }
}
