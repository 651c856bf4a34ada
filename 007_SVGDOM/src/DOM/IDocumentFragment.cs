namespace DOM
{
    /// <summary>
    /// Lightweight document holding a group of nodes that are inserted together.
    /// </summary>
    public interface IDocumentFragment : INode
    {
    }
}
