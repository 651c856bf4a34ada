namespace DOM
{
    /// <summary>
    /// Reference to an entity; its children are the replacement text.
    /// </summary>
    public interface IEntityReference : INode
    {
    }
}
