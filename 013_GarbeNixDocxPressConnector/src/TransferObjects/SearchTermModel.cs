/*
 * Plain holder for a search term's object name and object type.
 */
namespace GarbeNix.DocxPressConnector.TransferObjects
{
    public class SearchTermModel
    {
        public string ObjectName { get; set; }

        public string ObjectType { get; set; }
    }
}
