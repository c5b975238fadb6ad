/*
 * Kinds of node in the SSAS item tree; SsasItemIconConverter has no icon for IntermediateNode.
 */
namespace GarbeNix.LegiTest.Ssas.Enums
{
    public enum SsasItemType
    {
        Cube,
        Database,
        Dimension,
        IntermediateNode,
        Table,
    }
}
