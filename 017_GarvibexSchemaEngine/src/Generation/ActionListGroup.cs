/*
 * A list of action items that also carries one shared script generation type.
 */
using System.Collections.Generic;
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.Generation
{
    public class ActionListGroup : List<ActionListItem>
    {
        public ScriptGenerationType GenerationType { get; set; }
    }
}
