/*
 * Declares a text node that can be split in two at an unsigned offset.
 */
namespace DOM
{
    public interface IText : CharacterData, INode
    {
        IText splitText(ulong offset);
    }
}
