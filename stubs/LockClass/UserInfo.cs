// Stand-in for LockClass.UserInfo of the outside licence library LockClass: the window with the logged-in
// user's details and a user (login) button. With the licence server out of reach there is no user, and
// the button's login is refused.
using System.Windows.Forms;

namespace LockClass
{
    public class UserInfo : Form
    {
        private readonly Label info;
        private readonly Button userButton;
        private bool visibleUserBtn = true;

        public UserInfo()
        {
            Text = "User";
            ClientSize = new System.Drawing.Size(320, 90);
            StartPosition = FormStartPosition.CenterParent;
            info = new Label { Text = "No user information. " + LicenceServer.NotReachable, Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter };
            userButton = new Button { Text = "Login", Dock = DockStyle.Bottom };
            userButton.Click += (s, e) => info.Text = MemberLoginClass.MemberLoginUnnecessaryDialog().Item2;
            Controls.Add(info);
            Controls.Add(userButton);
        }

        public bool VisibleUserBtn
        {
            get { return visibleUserBtn; }
            set { visibleUserBtn = value; userButton.Visible = value; }
        }
    }
}
