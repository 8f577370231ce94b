/*
 * Contract for a type that takes its data from another T.
 */
namespace RaldaZa.NetExtension
{
    public interface ICopyFrom<T>
    {
        void CopyFrom(T otherData);
    }
}
