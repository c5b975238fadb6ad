/*
 * Holds an ordered list of completion rules read from XML and picks the completion list types for
 * a typing context. ReadFromXml builds one CodeCompletionEntity per ccEntity element, in document
 * order. GetMatchFor then walks them in that same order and skips rules whose parent-type
 * constraint differs. It returns the first rule whose matcher accepts the source text, together
 * with that rule's static values.
 */
using System.Collections.Generic;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    public class CodeCompletionDictionary : XmlReadableDictionary
    {
        public IList<CodeCompletionEntity> CompletionEntities { get; }

        public CodeCompletionDictionary()
        {
            CompletionEntities = new List<CodeCompletionEntity>();
        }

        /// <summary>
        /// The first match wins, so rule order in the XML sets priority. Both the returned list and
        /// staticValues are the matched entity's own lists, not copies. When nothing matches, both
        /// are null.
        /// </summary>
        public IList<CodeCompletionListType> GetMatchFor(string regexMatchingSource, TokenWordType parentType, out IList<StaticCodeCompletionListEntity> staticValues)
        {
            foreach (var ce in CompletionEntities)
            {
                // A rule with no constraint applies under any parent type.
                if (ce.ParentTypeConstraint != null)
                {
                    if(ce.ParentTypeConstraint.Value != parentType)
                        continue;
                }

                if (ce.Matches(regexMatchingSource))
                {
                    staticValues = ce.StaticValues;
                    return ce.CompletionTypes;
                }
            }
            staticValues = null;
            return null;
        }

        /// <summary>
        /// A missing CompletionEntities element gives an empty dictionary rather than an error.
        /// XElement.Parse throws on malformed XML. A ccEntity whose regex value comes back null or
        /// empty makes the entity constructor throw, which ends the whole read.
        /// </summary>
        public static CodeCompletionDictionary ReadFromXml(string xml)
        {
            var ccd = new CodeCompletionDictionary();

            var wordTypeDictionary = GetWordTypeDictionary<TokenWordType>();
            var listTypeDictionary = GetWordTypeDictionary<CodeCompletionListType>();

            var xroot = XElement.Parse(xml);

            var compEntities = xroot.GetChild("CompletionEntities");
            if (compEntities == null)
                return ccd;

            var entities = compEntities.GetChildren("ccEntity");
            
            foreach (var element in entities)
            {
                var regex = element.GetChildAttributeValue("regex");
                var pConstraint = GetWordType<TokenWordType>(element.GetChildAttributeValue("parentTypeConstraint"), wordTypeDictionary);
                var completionTypes = GetCompletionTypes(element, listTypeDictionary);
                var staticTypes = GetStaticTypes(element);
                ccd.CompletionEntities.Add(new CodeCompletionEntity(regex, pConstraint, completionTypes, staticTypes));
            }

            return ccd;
        }
    }
}
