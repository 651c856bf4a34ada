namespace DOM
{
    /// <summary>
    /// Comment node; its text is held as character data.
    /// </summary>
    public interface IComment : CharacterData
    {
    }
}
