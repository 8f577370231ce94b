/*
 * Contract for a type that returns a new T from DeepClone.
 */
namespace RaldaZa.NetExtension
{
    public interface IDeepClone<T>
    {
        T DeepClone();
    }
}
