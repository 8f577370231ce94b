// Stand-in for LockClass.WELSAVIOLockClass of the outside licence library LockClass (the lock the main
// program asks at start). The licence server can't be reached, so the lock is never online.
namespace LockClass
{
    public static class WELSAVIOLockClass
    {
        public static bool IsOnLine()
        {
            return false;
        }
    }
}
