/*
 * A text predicate with three settings: which part of a SysEntry to test (the matchee), how to
 * compare it (plain text or regular expression), and whether case matters. PredicateMatches picks
 * one or more strings from the entry or from its parent and hands each to StringMatch, which
 * applies the match type using ComparisonStyle or the matching RegexOptions. Parent strings are
 * used only when ParentObjectMajorId is nonzero and the parent's class is ObjectOrColumn; the
 * parent is then fetched again through the entry's Container. Definitions come from
 * IDefinableObject.Definition when the object implements it, and otherwise from its generated
 * Create scripts. All four settings are stored as XML attributes and read back by ReadXmlInternal.
 */
#region

using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;

#endregion

namespace Garvibex.SchemaEngine.Filtering
{
  /// <summary>
  /// Filter predicate which performs text matching
  /// </summary>
  [Serializable]
  [XmlRoot("TextFilterPredicate")]
  public class TextFilterPredicate : FilterPredicate
  {
    private FilterTextMatchee _matchee;
    private FilterTextMatchType _matchType;
    /// <summary>
    /// False selects ordinal ignore-case comparison. It also stays false when the XML has no
    /// caseSensitive attribute.
    /// </summary>
    private bool _caseSensitive = false;
    private string _text;

    /// <summary>
    /// Default constructor
    /// </summary>
    public TextFilterPredicate()
    {
    }

    /// <summary>
    /// Initializes the instance
    /// </summary>
    /// <param name="matchee">Element to evaluate</param>
    /// <param name="matchType">Type of match to perform</param>
    /// <param name="caseSensitive">Perform case-sensitive matching</param>
    /// <param name="text">Text to match</param>
    public TextFilterPredicate(FilterTextMatchee matchee, FilterTextMatchType matchType, bool caseSensitive, string text)
    {
      _matchee = matchee;
      _matchType = matchType;
      _caseSensitive = caseSensitive;
      _text = text;
    }

    /// <summary>
    /// Initializes the instance
    /// </summary>
    /// <param name="matchee">Element to evaluate</param>
    /// <param name="matchType">Type of match to perform</param>
    /// <param name="matchSource">Match source</param>
    /// <param name="caseSensitive">Perform case-sensitive matching</param>
    /// <param name="text">Text to match</param>
    public TextFilterPredicate(FilterTextMatchee matchee, FilterTextMatchType matchType, FilterMatchSource matchSource, bool caseSensitive, string text) : base(matchSource)
    {
      // Passing matchSource to the base sets which side of a SchemaDifference is tested; the other
      // constructors keep the base default.
      _matchee = matchee;
      _matchType = matchType;
      _caseSensitive = caseSensitive;
      _text = text;
    }

    /// <summary>
    /// Gets textual description of the matching
    /// </summary>
    [Localizable(false)]
    [XmlIgnore]
    protected override string LogicalDescriptionInternal
    {
      get
      {
        // For example, Contains on ObjectName, not case-sensitive, with text "tmp", gives
        // "Contains:ObjectName:False:tmp".
        return string.Concat(_matchType, ":", _matchee, ":", _caseSensitive.ToString(CultureInfo.InvariantCulture), ":", _text);
      }
    }

    /// <summary>
    /// Gets or sets the element to evaluate in matching
    /// </summary>
    public FilterTextMatchee Matchee
    {
      get
      {
        return _matchee;
      }
      set
      {
        _matchee = value;
        OnUpdated();
      }
    }

    /// <summary>
    /// Gets or sets the type of match to perform
    /// </summary>
    public FilterTextMatchType MatchType
    {
      get
      {
        return _matchType;
      }
      set
      {
        _matchType = value;
        OnUpdated();
      }
    }

    /// <summary>
    /// Gets or sets if the matching should be case-sensitive
    /// </summary>
    public bool CaseSensitive
    {
      get
      {
        return _caseSensitive;
      }
      set
      {
        _caseSensitive = value;
        OnUpdated();
      }
    }

    /// <summary>
    /// Gets or sets the text to compare
    /// </summary>
    public string Text
    {
      get
      {
        return _text;
      }
      set
      {
        _text = value;
        OnUpdated();
      }
    }

    /// <summary>
    /// Executes matching on the specified entry
    /// </summary>
    /// <param name="entry">Database entry to evaluate</param>
    /// <returns>True, if predicate passes; otherwise, false</returns>
    public override bool PredicateMatches(SysEntry entry)
    {
      // Matchee values without a case here drop through to the final return false.
      switch (_matchee)
      {
        case FilterTextMatchee.ObjectName:
          return StringMatch(entry.ObjectName);
        case FilterTextMatchee.ParentObjectName:
        {
          // A zero parent id means no parent lookup, and the result is false. The parent is
          // fetched from the Container by class and major id; if that returns null, the result is
          // also false.
          if (entry.ParentObjectMajorId != 0)
          {
            if (entry.ParentObject.ObjectClass == Enumerations.DatabaseObjectClass.ObjectOrColumn)
            {
              var parent = entry.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn,
                entry.ParentObjectMajorId);

              if (parent != null)
              {
                return StringMatch(parent.ObjectName);
              }
            }
          }

          return false;
        }
        case FilterTextMatchee.ObjectNameOrParentObjectName:
        {
          // The entry's own name is tried first, and the parent only when it fails. With a negated
          // match type, this means the entry passes if either name fails the positive test; for
          // example, IsNot "Orders" passes an object named "IX_Orders" at once.
          if (StringMatch(entry.ObjectName))
          {
            return true;
          }

          if (entry.ParentObjectMajorId != 0)
          {
            if (entry.ParentObject.ObjectClass == Enumerations.DatabaseObjectClass.ObjectOrColumn)
            {
              var parent = entry.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn,
                entry.ParentObjectMajorId);

              if (parent != null)
              {
                return StringMatch(parent.ObjectName);
              }
            }
          }

          return false;
        }
        case FilterTextMatchee.ObjectDefinition:
          // A definable entry is judged on its Definition alone, and no scripts are generated for
          // it.
          if (entry is IDefinableObject)
          {
            var definable = entry as IDefinableObject;
            return StringMatch(definable.Definition);
          }

          // Other entries generate Create scripts with new default GenerationOptions and pass if
          // any one script matches. An empty script list gives false.
          return
            entry.Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create, new GenerationOptions()).Scripts
              .Any(StringMatch);
        case FilterTextMatchee.ParentObjectDefinition:
          if (entry.ParentObjectMajorId != 0)
          {
            if (entry.ParentObject.ObjectClass == Enumerations.DatabaseObjectClass.ObjectOrColumn)
            {
              var parent = entry.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn,
                entry.ParentObjectMajorId);

              if (parent != null)
              {
                // The resolved parent gets the same choice as the entry: its Definition if it is
                // definable, otherwise its Create scripts.
                if (parent is IDefinableObject)
                {
                  var definable = parent as IDefinableObject;
                  return StringMatch(definable.Definition);
                }

                return
                  parent.Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create, new GenerationOptions())
                    .Scripts
                    .Any(StringMatch);
              }
            }
          }

          return false;
        case FilterTextMatchee.ObjectDefinitionOrParentObjectDefinition:
          // A definable entry is matched on its definition first; the entry's own Create scripts
          // are then searched for every entry, before the parent check.
          if (entry is IDefinableObject)
          {
            var definable = entry as IDefinableObject;
            if (StringMatch(definable.Definition))
            {
              return true;
            }
          }

          // Scripts are searched even for a definable entry whose Definition has already failed.
          if (
            entry.Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create, new GenerationOptions())
              .Scripts
              .Any(StringMatch))
          {
            return true;
          }

          // Once the parent is resolved, its result is returned directly, whether it passes or
          // not.
          if (entry.ParentObjectMajorId != 0)
          {
            if (entry.ParentObject.ObjectClass == Enumerations.DatabaseObjectClass.ObjectOrColumn)
            {
              var parent = entry.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn,
                entry.ParentObjectMajorId);

              if (parent != null)
              {
                if (parent is IDefinableObject)
                {
                  var definable = parent as IDefinableObject;
                  return StringMatch(definable.Definition);
                }

                return
                  parent.Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create, new GenerationOptions())
                    .Scripts
                    .Any(StringMatch);
              }
            }
          }

          return false;
        case FilterTextMatchee.ObjectSchemaName:
          return StringMatch(entry.ObjectSchemaName);
        case FilterTextMatchee.ObjectOwnerName:
          return StringMatch(entry.ObjectOwnerName);
        case FilterTextMatchee.ObjectQualifiedName:
          // The plain qualified name is compared, not ObjectName.
          return StringMatch(entry.PlainObjectQualifiedName);
        case FilterTextMatchee.ParentObjectQualifiedName:
        {
          if (entry.ParentObjectMajorId != 0)
          {
            if (entry.ParentObject.ObjectClass == Enumerations.DatabaseObjectClass.ObjectOrColumn)
            {
              var parent = entry.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn,
                entry.ParentObjectMajorId);
              // The && stops at a null parent, so StringMatch never receives a name from a missing
              // parent.
              return parent != null && StringMatch(parent.PlainObjectQualifiedName);
            }
          }

          return false;
        }
        case FilterTextMatchee.ObjectOrParentObjectQualifiedName:
        {
          // The entry's own qualified name is tried first; the parent lookup follows only when it
          // fails.
          if (StringMatch(entry.PlainObjectQualifiedName))
          {
            return true;
          }

          if (entry.ParentObjectMajorId != 0)
          {
            if (entry.ParentObject.ObjectClass == Enumerations.DatabaseObjectClass.ObjectOrColumn)
            {
              var parent = entry.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn,
                entry.ParentObjectMajorId);

              return parent != null && StringMatch(parent.PlainObjectQualifiedName);
            }
          }

          return false;
        }
      }

      return false;
    }

    /// <summary>
    /// Computed on each read, so changing CaseSensitive affects the next match without any other
    /// step.
    /// </summary>
    private StringComparison ComparisonStyle
    {
      get
      {
        return _caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
      }
    }

    /// <summary>
    /// Applies _matchType to a single candidate string. For example, MatchesRegularExpression with
    /// pattern "^tmp_", not case-sensitive, passes "TMP_Load", because IgnoreCase is set.
    /// </summary>
    private bool StringMatch(string matcheeText)
    {
      switch (_matchType)
      {
        case FilterTextMatchType.Contains:
          return matcheeText.IndexOf(_text, ComparisonStyle) >= 0;
        case FilterTextMatchType.DoesNotContain:
          return matcheeText.IndexOf(_text, ComparisonStyle) < 0;
        case FilterTextMatchType.Is:
          return matcheeText.Equals(_text, ComparisonStyle);
        case FilterTextMatchType.IsNot:
          return !(matcheeText.Equals(_text, ComparisonStyle));
        case FilterTextMatchType.BeginsWith:
          return matcheeText.StartsWith(_text, ComparisonStyle);
        case FilterTextMatchType.DoesNotBeginWith:
          return !(matcheeText.StartsWith(_text, ComparisonStyle));
        case FilterTextMatchType.EndsWith:
          return matcheeText.EndsWith(_text, ComparisonStyle);
        case FilterTextMatchType.DoesNotEndWith:
          return !(matcheeText.EndsWith(_text, ComparisonStyle));
        case FilterTextMatchType.MatchesRegularExpression:
          // The regex options follow the same case setting as ComparisonStyle, so plain-text and
          // regex matching agree on case.
          return Regex.IsMatch(matcheeText, _text, _caseSensitive ? RegexOptions.None : RegexOptions.IgnoreCase);
        case FilterTextMatchType.DoesNotMatchRegularExpression:
          return !Regex.IsMatch(matcheeText, _text, _caseSensitive ? RegexOptions.None : RegexOptions.IgnoreCase);
      }

      // Match types without a case above return false.
      return false;
    }


    /// <summary>
    /// Writes XML
    /// </summary>
    /// <param name="writer">XML writer</param>
    protected override void WriteXmlInternal(XmlWriter writer)
    {
      // ReadXmlInternal does not read this version attribute back.
      writer.WriteAttributeString("version", 1.ToString(CultureInfo.InvariantCulture));

      // Writes "True" or "False", which bool.Parse reads back.
      writer.WriteAttributeString("caseSensitive", _caseSensitive.ToString(CultureInfo.InvariantCulture));

      writer.WriteAttributeString("matchee", _matchee.ToString());

      writer.WriteAttributeString("matchType", _matchType.ToString());

      writer.WriteAttributeString("text", _text);
    }

    /// <summary>
    /// Read XML
    /// </summary>
    /// <param name="reader">XML reader</param>
    protected override void ReadXmlInternal(XmlReader reader)
    {
      if (reader != null)
      {
        string caseSensitive = reader["caseSensitive"];
        if (!String.IsNullOrEmpty(caseSensitive))
        {
          // bool.Parse ignores case, so "true" and "True" both work. Any other value throws
          // FormatException.
          _caseSensitive = bool.Parse(caseSensitive);
        }

        string matchee = reader["matchee"];
        if (!String.IsNullOrEmpty(matchee))
        {
          // Enum.Parse throws ArgumentException for a name that FilterTextMatchee does not define.
          _matchee = (FilterTextMatchee) Enum.Parse(typeof (FilterTextMatchee), matchee);
        }

        string matchType = reader["matchType"];
        if (!String.IsNullOrEmpty(matchType))
        {
          _matchType = (FilterTextMatchType) Enum.Parse(typeof (FilterTextMatchType), matchType);
        }

        // When the attribute is absent, the indexer returns null, which replaces any earlier text.
        _text = reader["text"];

        // Skip leaves the reader after this element, so the next read starts at the following
        // sibling.
        reader.Skip();
      }
    }
  }
}
