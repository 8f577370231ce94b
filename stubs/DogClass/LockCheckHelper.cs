// Stand-in for LockCheckHelper of the outside dongle library DogClass: the poll that watches whether the
// same account logs in elsewhere and then calls back. With no licence server there is no logged-in
// account to watch, so the poll reports that and never calls back.
using System;

namespace DogClass
{
    public static class LockCheckHelper
    {
        public static Action<string> LogTxt;

        public static void 开始检测同一帐号踢出(Action sameAccountFound)
        {
            LogTxt?.Invoke("No logged-in account: the licence server is not available, nothing to poll.");
        }
    }
}
