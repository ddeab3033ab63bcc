// Stand-in for the Scripting runtime COM library (Scripting.Dictionary): the host contracts in 007 name the type
// only as a parameter type and call none of its members, so it is a plain type without members.
namespace Scripting
{
    public interface Dictionary { }
}
