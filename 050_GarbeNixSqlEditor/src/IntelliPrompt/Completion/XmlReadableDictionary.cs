using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
	public abstract class XmlReadableDictionary
	{
		#region _Public Static Methods_ (2)
		/// <summary>
		/// Gets the static list entities specified for this entry.
		/// </summary>
		///<param name="entityElement">The xml element containing the static values.</param>
		/// <returns>The specified static list entities.</returns>
		protected static IList<StaticCodeCompletionListEntity> GetStaticTypes(XElement entityElement)
		{
			// A missing StaticValues element gives an empty list, not null.
			var child = entityElement.GetChild("StaticValues");
			var staticCompletionEntities = new List<StaticCodeCompletionListEntity>();

			if(child != null)
			{
				foreach(var ele in child.GetChildren("staticListEntity"))
				{
					// Missing attributes are passed on as whatever GetChildAttributeValue returns;
					// no entry is skipped.
					var listText = ele.GetChildAttributeValue("listText");
					var insertText = ele.GetChildAttributeValue("insertedText");
					var afterText = ele.GetChildAttributeValue("afterCursorText");

					staticCompletionEntities.Add(new StaticCodeCompletionListEntity(listText, insertText, afterText));
				}
			}

			return staticCompletionEntities;
		}

		/// <summary>
		/// Gets the types that should be used for this specified entry and
		/// checks that the predefined types exist.
		/// </summary>
		/// <param name="entityElement">The entity element to retrieve the types for.</param>
		/// <returns>The specified types.</returns>
		protected static IList<CodeCompletionListType> GetCompletionTypes(XElement entityElement, IDictionary<string, CodeCompletionListType> codeCompletionTypes)
		{
			var child = entityElement.GetChild("CompletionTypes");
			var resultTypes = new List<CodeCompletionListType>();
			if (child != null)
			{
                // Type names not found in the dictionary, or left empty, are dropped silently, so
                // unknown names in the XML never raise an error.
                resultTypes.AddRange(child.GetChildren("type")
                    .Select(completionType => GetWordType(completionType.Value, codeCompletionTypes))
                    .Where(wordType => wordType.HasValue).Select(wordType => wordType.Value));
			}
			return resultTypes;
		}

		#endregion _Public Static Methods_

		#region _Protected Static Methods_ (4)

		/// <summary>
		/// Gets the word type dictionary for the specified enum type. Lookups in the
		/// dictionary ignore the case of the enumeration names.
		/// </summary>
		/// <typeparam name="T">The enum type to get the dictionary for.</typeparam>
		/// <returns>A dictionary to look up the type.</returns>
		protected static Dictionary<string, T> GetWordTypeDictionary<T>()
			where T : struct
		{
			// Names are compared case-insensitively, so "table" and "Table" both resolve to the
			// same value.
			var ret = new Dictionary<string, T>(StringComparer.OrdinalIgnoreCase);
            // Values without a name, such as combined flag values, are skipped; aliases that share
            // a value all map to it.
            foreach (var wordType in Enum.GetValues(typeof(T)).OfType<T>().Where(wordType => Enum.GetName(typeof(T), wordType) != null))
            {
                ret[Enum.GetName(typeof(T), wordType)] = wordType;
            }
			return ret;
		}

		/// <summary>
		/// Gets the token word type corresponding with the specified string.
		/// </summary>
		/// <param name="value">The word to convert.</param>
		/// <param name="tokenWordTypes">The dictionary of values to use for conversion.</param>
		/// <typeparam name="T">The word type</typeparam>
		/// <returns>The specified word type.</returns>
		protected static T? GetWordType<T>(string value, IDictionary<string, T> tokenWordTypes)
			where T : struct
		{
			if(tokenWordTypes == null)
				throw new ArgumentNullException("tokenWordTypes");

			T retVal;
			// Returns null for a null, empty or unknown word instead of throwing; only a null
			// dictionary throws.
			if(!string.IsNullOrEmpty(value) && tokenWordTypes.TryGetValue(value, out retVal))
				return retVal;

			return null;
		}


		#endregion _Protected Static Methods_
	}

}
