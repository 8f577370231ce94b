// Stand-in for DogClass.SSLockClass of the outside dongle library DogClass (hardware lock). No dongle can
// be attached here, so every check fails: only 1 means success to the callers, and 1 is never returned.
namespace DogClass
{
    public static class SSLockClass
    {
        // Result of every call: the dongle is absent.
        private const int DogAbsent = 0;

        public static int OpenCommonMod()
        {
            return DogAbsent;
        }

        public static int CheckValidRegInfoNew(string lockId, int mode)
        {
            return DogAbsent;
        }

        public static int CheckValidRegInfo(string lockId, int mode)
        {
            return DogAbsent;
        }

        public static int CheckValidRegInfo(int lockId)
        {
            return DogAbsent;
        }

        public static bool CheckDogExist()
        {
            return false;
        }
    }
}
