// Stand-in for LockClass.MemberLoginClass of the outside licence library LockClass (member login at start
// and from the main window). The licence server can't be reached, so every login fails with its message.
using System;

namespace LockClass
{
    public static class MemberLoginClass
    {
        public static Tuple<bool, string> MemberLoginUnnecessary()
        {
            return Tuple.Create(false, LicenceServer.NotReachable);
        }

        public static Tuple<bool, string> MemberLoginUnnecessaryDialog()
        {
            return Tuple.Create(false, LicenceServer.NotReachable);
        }
    }
}
