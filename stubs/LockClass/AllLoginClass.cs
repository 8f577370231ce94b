// Stand-in for LockClass.AllLoginClass of the outside licence library LockClass: the names and ids of the
// specialties offered at login. Listing them grants nothing; the check is SWSLLockClass.IsCheckMajor.
using System;

namespace LockClass
{
    public static class AllLoginClass
    {
        public static void GetNameValues(ref string[] items, ref string[] itemids)
        {
            var values = (SpecialtyProductEnum[])Enum.GetValues(typeof(SpecialtyProductEnum));
            items = new string[values.Length];
            itemids = new string[values.Length];
            for (int i = 0; i < values.Length; i++)
            {
                items[i] = values[i].ToString();
                itemids[i] = ((int)values[i]).ToString();
            }
        }
    }
}
