/*
 * Lets the user pick one reader: once the form is shown it lists the serial and network devices
 * that Reader reports, and OK closes it only when the selection is a Device, which callers then
 * read from Device.
 */
using System;
using System.Windows.Forms;

namespace Quabera
{
    /// <summary>
    /// Dialog that searches for readers (serial ports and network) and lets the user choose one.
    /// </summary>
    public class DiscoveryForm : Form
    {
        private ListBox _list = new ListBox();
        private Device _device;

        public DiscoveryForm()
        {
            Text = "Scan for Devices";
            _list.Name = "List";
            _list.Dock = DockStyle.Fill;
            Button ok = new Button { Name = "OK", Text = "OK", Dock = DockStyle.Bottom };
            // Cancel closes the modal dialog through its DialogResult alone, while OK has none, so
            // OK_Click decides whether the dialog closes.
            Button cancel = new Button { Name = "Cancel", Text = "Cancel", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            ok.Click += new EventHandler(OK_Click);
            Controls.Add(_list);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public Device Device { get { return _device; } }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            _list.Items.AddRange(Reader.GetSerialPorts());
            _list.Items.AddRange(Reader.GetTcpIpPorts());
        }

        private void OK_Click(object sender, EventArgs e)
        {
            // If nothing is selected or the item is not a Device, _device becomes null and the
            // dialog stays open.
            _device = _list.SelectedItem as Device;
            if (_device != null)
            {
                DialogResult = DialogResult.OK;
            }
        }
    }
}
