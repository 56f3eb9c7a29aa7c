using System.Drawing;
using System.Windows.Forms;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// The window shown while KFilterCOMClass runs a filter for a COM caller; the runner takes it
    /// as the parent of its dialogs.
    /// </summary>
    public class UKFSSTComForm : Form
    {
        public UKFSSTComForm()
        {
            Text = "Kalman filter";
            ClientSize = new Size(320, 60);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(new Label { Text = "Running the Kalman filter...", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
        }
    }
}
