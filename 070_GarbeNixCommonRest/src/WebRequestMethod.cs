/*
 * Lists five HTTP request verbs, numbered from zero starting with Get.
 */
namespace GarbeNix.Common.Rest
{
    public enum WebRequestMethod
    {
        Get = 0,
        Post = 1,
        Put = 2,
        Delete = 3,
        Patch = 4
    }
}
