/*
 * States of a page parser, listed from waiting for a record start to parsing page links.
 */
namespace Garvibex.SchemaEngine.Container.SQLServer.Decryption
{
    enum PageParseState
    {
        WaitingForRecordStart,
        WaitingForObjectId,
        WaitingForImageVal,
        ParsingImageVal,
        ParsingPageLinks
    }
}
