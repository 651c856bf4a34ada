/*
 * Declares a processing instruction node with a read-only target and settable data.
 */
namespace DOM
{
    public interface IProcessingInstruction : INode
    {
        string data { get; set; }
        string target { get; }
    }
}
