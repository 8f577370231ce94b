// Stand-in for LockClass.SpecialtyProductEnum of the outside licence library LockClass: the specialties a
// licence can cover. The real list can't be had; these are the drawing disciplines the program reads.
namespace LockClass
{
    public enum SpecialtyProductEnum
    {
        Structure = 1,
        Architecture = 2,
        Plumbing = 3,
        HVAC = 4,
        Electrical = 5
    }
}
