/*
 * Declares editable text data for a node. Offsets and counts are unsigned 64-bit, so a negative
 * position cannot be passed.
 */
namespace DOM
{
    public interface CharacterData : INode
    {
        string data { get; set; }
        ulong length { get; }
        void appendData(string arg);
        void deleteData(ulong offset, ulong count);
        void insertData(ulong offset, string arg);
        void replaceData(ulong offset, ulong count, string arg);
        string substringData(ulong offset, ulong count);
    }
}
