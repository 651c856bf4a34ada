/*
 * Declares a list of nodes read by unsigned index and length, with no mutation methods.
 */
namespace DOM
{
    public interface INodeList
    {
        INode item(ulong index);

        ulong length { get; }
    }
}
