/*
 * Holds a property expression as an IDTSName object, reporting the target property as its ID and
 * fixing its creation name when it is constructed.
 */
using Microsoft.SqlServer.Dts.Runtime;
#pragma warning disable 1591
namespace GarbeNix.Common.Providers.Ssis2017
{
    internal class PropertyExpression : IDTSName
    {
        private const string ExpressionCreationName = "Expression";

        internal PropertyExpression()
        {
            CreationName = ExpressionCreationName;
        }

        /// <summary>
        /// ID has no storage of its own, so setting Property also changes ID.
        /// </summary>
        public string ID => Property;
        public string Name { get; set; }
        public string Property { get; set; }
        public string Expression { get; set; }
        public string CreationName { get; private set; }
        public string Description { get; set; }
    }
}
