/*
 * Packed formats start at 1, so the default value 0 names none.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    public enum PackedDataFormatEnum
    {
        Delimited = 1,
        Json = 2,
        Xml = 3
    }
}
