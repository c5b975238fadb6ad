/*
 * Maps SQL function names to per-parameter completion rules read from XML. ReadFromXml turns each
 * fpaEntity element and its indexed parameter children into entries of
 * FunctionParameterAccelerationEntities. InitializeDictionary must then run to index them by name.
 * GetAccelerationEntityFor only consults that index, so it returns null for every name before that
 * call.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    public class FunctionParameterAccelerationDictionary : XmlReadableDictionary
    {
        public IList<FunctionParameterAccelerationEntity> FunctionParameterAccelerationEntities { get; private set; }

        public FunctionParameterAccelerationDictionary()
        {
            FunctionParameterAccelerationEntities = new List<FunctionParameterAccelerationEntity>();
        }

        /// <summary>
        /// Keys compare case-insensitively, so any casing of a function name finds the same entity.
        /// </summary>
        private readonly Dictionary<string, FunctionParameterAccelerationEntity> _fpaDictionary = new Dictionary<string, FunctionParameterAccelerationEntity>(System.StringComparer.OrdinalIgnoreCase); 

        public FunctionParameterAccelerationEntity GetAccelerationEntityFor(string functionName)
        {
            FunctionParameterAccelerationEntity accEntity;
            return !_fpaDictionary.TryGetValue(_getKey(functionName), out accEntity) ? null : accEntity;
        }

        /// <summary>
        /// Only the last element from SplitToSqlIdentifierParts forms the key, so names that differ
        /// only in earlier parts collide. Last throws if the split yields nothing.
        /// </summary>
        private static string _getKey(string functionName)
        {
            return functionName.SplitToSqlIdentifierParts().Last();
        }

        public void InitializeDictionary()
        {
            foreach (var entity in FunctionParameterAccelerationEntities)
            {
                // Indexer assignment means a later entity with the same key replaces an earlier
                // one instead of throwing.
                _fpaDictionary[_getKey(entity.FunctionName)] = entity;
            }
        }

        public static FunctionParameterAccelerationDictionary ReadFromXml(string xml)
        {
            var ccd = new FunctionParameterAccelerationDictionary();
            
            var listTypeDictionary = GetWordTypeDictionary<CodeCompletionListType>();

            var xroot = XElement.Parse(xml);

            var compEntities = xroot.GetChild("FPAEntities");
            if (compEntities == null)
                return ccd;

            var entities = compEntities.GetChildren("fpaEntity");

            foreach (var element in entities)
            {
                var functionName = element.GetChildAttributeValue("name");
                var parameters = new List<FunctionParameterAccelerationEntityParameter>();

                var paramSets = element.GetChild("Parameters");
                if (paramSets != null)
                {
                    var paramSet = paramSets.GetChildren("parameter");

                    foreach (var childParam in paramSet)
                    {
                        var paramIndex = 0;
                        // A parameter whose index attribute does not parse is skipped. paramIndex
                        // is reset for each parameter, so no value carries over from the previous
                        // one.
                        if (!childParam.ParseChildAttribute("index", XAttributeParsers.Int32(x => paramIndex = x)))
                            continue;

                        var completionTypes = GetCompletionTypes(childParam, listTypeDictionary);
                        var staticTypes = GetStaticTypes(childParam);
                        parameters.Add(new FunctionParameterAccelerationEntityParameter(paramIndex, completionTypes, staticTypes));
                    }
                }

                // A function with no Parameters element still gets an entity, with an empty
                // parameter list. A name that comes back null makes the entity constructor throw.
                ccd.FunctionParameterAccelerationEntities.Add(new FunctionParameterAccelerationEntity(functionName, parameters));
            }

            return ccd;
        }
    }
}
