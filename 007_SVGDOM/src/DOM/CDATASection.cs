namespace DOM
{
    /// <summary>
    /// CDATA section node; a text node whose content is not parsed as markup.
    /// </summary>
    public interface CDATASection : IText
    {
    }
}
