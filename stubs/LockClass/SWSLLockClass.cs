// Stand-in for LockClass.SWSLLockClass of the outside licence library LockClass (cloud licence:
// login, online state, specialty check, user info). The licence server can't be reached: login fails,
// the lock is not online, no specialty is licensed and there is no user info.
using System;

namespace LockClass
{
    public delegate void LockExitingEventHandler(object sender);

    public static class SWSLLockClass
    {
        // Raised when the lock is closed by a logout.
        public static event LockExitingEventHandler LockExitingEvent;

        public static bool UserLogin(bool showDialog)
        {
            return false;
        }

        public static bool IsOnLine()
        {
            return false;
        }

        public static void UserLoginOut()
        {
            // No session was ever opened, so there is nothing to end at the server; the lock is closed.
            LockExitingEvent?.Invoke(null);
        }

        public static Tuple<bool, string> IsCheckMajor(SpecialtyProductEnum major)
        {
            return Tuple.Create(false, major + ": " + LicenceServer.NotReachable);
        }

        public static class LockBLL
        {
            public static object GetUserInfo()
            {
                return null;
            }
        }
    }
}
