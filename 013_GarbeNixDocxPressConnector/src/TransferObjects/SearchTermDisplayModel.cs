/*
 * Builds read-only display text for a search term, indenting the name and type by three spaces per
 * nesting level and flagging which of the two are present.
 */
using System;

namespace GarbeNix.DocxPressConnector.TransferObjects
{
    public class SearchTermDisplayModel
    {
        public SearchTermDisplayModel(SearchTermModel model, int level)
        {
            if (model == null)
            {
                throw new ArgumentNullException("model");
            }

            // Zero or negative levels get no indent; level 2 prefixes six spaces.
            var indent = level > 0 ? new String(' ', level * 3) : String.Empty;

            // Empty parts stay empty instead of becoming bare indentation, so the matching Has
            // flag stays false.
            this.ObjectName = !String.IsNullOrEmpty(model.ObjectName) ? indent + model.ObjectName : String.Empty;
            this.ObjectType = !String.IsNullOrEmpty(model.ObjectType) ? indent + model.ObjectType : String.Empty;

            this.HasObjectName = !String.IsNullOrEmpty(this.ObjectName);
            this.HasObjectType = !String.IsNullOrEmpty(this.ObjectType);
        }

        public String ObjectName { get; }

        public Boolean HasObjectName { get; }

        public String ObjectType { get; }

        public Boolean HasObjectType { get; }
    }
}
