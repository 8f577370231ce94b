// SplitterEx.cs opens with "using RaldaZa.Lang;" but takes no type from it; this declaration gives
// that namespace a place in the assembly so the using line resolves.
namespace RaldaZa.Lang
{
}
