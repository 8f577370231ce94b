// Stand-in for the outside licence library LockClass: the licence server it talks to can't be reached
// here, so every answer below is the one the library gives when the server refuses. No key, setting or
// date changes that.
namespace LockClass
{
    internal static class LicenceServer
    {
        internal const string NotReachable = "The licence server is not available: no licence.";
    }
}
