/*
 * Names the code kinds CSharp and JScript, plus None.
 */
namespace SVGDOM
{
    internal enum CodeType
    {
        CSharp,
        JScript,
        None
    }

}
