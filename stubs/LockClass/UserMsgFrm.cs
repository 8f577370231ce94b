// Stand-in for LockClass.UserMsgFrm of the outside licence library LockClass: the message window shown
// when a login fails. Here it says that the licence server is not available.
using System.Windows.Forms;

namespace LockClass
{
    public class UserMsgFrm : Form
    {
        public UserMsgFrm()
        {
            Text = "Licence";
            ClientSize = new System.Drawing.Size(320, 90);
            StartPosition = FormStartPosition.CenterParent;
            var label = new Label { Text = LicenceServer.NotReachable, Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(label);
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}
