/*
 * Keeps a private static flag; Initialize has an empty body.
 */
namespace RaldaZa.NetExtension
{
    internal class ErrorHandle
    {
        private static bool enabled;

        internal static void Initialize()
        {
        }
    }
}
