/*
 * Chooses the concrete EntityDeclaration subclass for each declaration found in a script. A
 * variable's type name is resolved through the schema broker. A resolved table type yields a
 * TableTypeVariableEntity; anything else, including an unresolved type or a missing broker, yields
 * a ScalarVariableEntity. Column lists parsed from the script become a temporary-table or
 * table-variable entity, depending on a leading "#".
 */
using GarbeNix.Common.Sql;

namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    using System.Collections.Generic;
    using ActiproSoftware.Text;
    using GarbeNix.SqlEditor.SchemaHandling;

    internal static class EntityDeclarationFactory
    {
        /// <summary>
        /// Creates subclass instances of EntityDeclaration for variables (scalar or table type).
        /// </summary>
        public static EntityDeclaration CreateEntity(string name, string typeName, int declarationLine, TextRange declarationRange, ISchemaBroker languageBroker)
        {
            if (languageBroker != null)
            {
                // The raw type text from the script is looked up. The result may be null or a
                // non-SysType entry.
                var typeEntry = languageBroker.GetTypeEntryForIdentifier(typeName);

                var sysTypeEntry = typeEntry as Garvibex.SchemaEngine.SchemaElements.Concrete.SysType;
                if (sysTypeEntry != null)
                {
                    if (sysTypeEntry.IsTableType)
                    {
                        return new TableTypeVariableEntity(name, declarationLine, declarationRange, typeName, typeEntry);
                    }
                    else
                    {
                        return new ScalarVariableEntity(name, declarationLine, declarationRange, typeName, typeEntry);
                    }
                }

                // A type entry that is not a SysType is still passed on, so the scalar entity can
                // show its natural name.
                return new ScalarVariableEntity(name, declarationLine, declarationRange, typeName, typeEntry);
            }

            return new ScalarVariableEntity(name, declarationLine, declarationRange, typeName, null);
        }

        public static TabularEntity CreateEntity(string name, int declarationLine, TextRange declarationRange, IEnumerable<EntityColumn> columns)
        {
            // The "#" test is made after RemoveEnclosingDelimiters, so a delimited name is judged
            // by its inner text. For example, #orders gives a TempTableEntity and @orders a
            // TableVariableEntity.
            bool isTempTable = name.RemoveEnclosingDelimiters().StartsWith("#", System.StringComparison.Ordinal);
            if (isTempTable)
            {
                return new TempTableEntity(name, declarationLine, declarationRange, columns);
            }
            else
            {
                return new TableVariableEntity(name, declarationLine, declarationRange, columns);
            }
        }

        /// <summary>
        /// Creates cursor entity
        /// </summary>
        public static CursorEntity CreateCursorEntity(string name, int declarationLine, TextRange declarationRange)
        {
            return new CursorEntity(name, declarationLine, declarationRange);
        }
    }
}
