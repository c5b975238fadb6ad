/*
 * Numeric page type codes. Values 5 to 7 have no member, and a cast unlisted code is an undefined
 * value, not Unknown.
 */
namespace Garvibex.SchemaEngine.Container.SQLServer.Decryption
 {
     public enum PageType
     {
         Unknown = 0,
         Data = 1,
         Index = 2,
         Text = 3,
         TextChain = 4,
         Gam = 8,
         Sgam = 9,
         Iam = 10,
         Pfs = 11
     }
 }
