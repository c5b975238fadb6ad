/*
 * Shared base for table cells that fixes which content kinds a cell may hold, while subclasses
 * supply the object type and rendering.
 */
using System;
using System.Collections.Generic;
using App.Support;

namespace GarbeNix.DocumentGen
{
    public abstract class TableCell : DocumentObject
    {
        /// <summary>
        /// Wider than ListItem's set: lists, paragraphs, links, code segments and images are all
        /// allowed.
        /// </summary>
        static readonly ObjectTypeSet ValidChildTypes = new ObjectTypeSet()
            {
                DocumentObjectType.List,
                DocumentObjectType.Paragraph,
                DocumentObjectType.TopicLink,
                DocumentObjectType.CodeSegment,
                DocumentObjectType.Image
            };

        protected TableCell()
        {
            
        }

        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
            {
                throw new ArgumentNullException("document");
            }

            // Null throws first, and any kind outside the set gives false.
            return ValidChildTypes.Contains(document.ObjectType);
        }
    }
}
