/*
 * Builds slash-separated object paths from carbon object trees and resolves such paths back into
 * objects. GetObjectPath walks from an object up through its parents, turning each name into a
 * "/name" segment and then reversing the list so the path reads from the top down. Each name goes
 * through GetEncapsulatedObjectName, which quotes it when RequiresEncapsulation finds a character
 * flagged in the shared lookup table or any character outside ASCII. The static constructor fills
 * that table once, before any method can read it. FindObjectsByPath goes the other way: it hands
 * the path to PathSelectorFactory and applies the resulting selector to the starting node.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using CarbonComparison;
using GarbeNix.CarbonFramework.ExpressionEval;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides mechanisms for resolving carbon object hierarchies with object paths.
    /// </summary>
    public static class ObjectPathResolver
    {
        #region fields

        /// <summary>
        /// Indexed by ASCII code; a true entry means a name holding that character must be quoted.
        /// </summary>
        private static readonly bool[] EncapsulationCharacters;

        #endregion

        #region constructors

        /// <summary>
        /// Static constructor.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Makes a very ugly initialization in this case.")]
        static ObjectPathResolver()
        {
            // Only the 128 ASCII codes need entries, because RequiresEncapsulation handles every
            // higher character before it indexes this array.
            EncapsulationCharacters = new bool[128];

            // Entries start out false, so only the ranges and single codes set below force
            // quoting, and the order in which they are set does not matter.
            for (var i = 0x00; i <= 0x22; ++i)
                EncapsulationCharacters[i] = true;

            for (var i = 0x27; i <= 0x2A; ++i)
                EncapsulationCharacters[i] = true;

            EncapsulationCharacters[0x2C] = true;
            EncapsulationCharacters[0x2E] = true;
            EncapsulationCharacters[0x2F] = true;
            EncapsulationCharacters[0x3B] = true;
            EncapsulationCharacters[0x40] = true;

            for (var i = 0x5B; i <= 0x5E; ++i)
                EncapsulationCharacters[i] = true;

            EncapsulationCharacters[0x60] = true;

            for (var i = 0x7B; i <= 0x7E; ++i)
                EncapsulationCharacters[i] = true;
        }

        #endregion

        #region static methods

        /// <summary>
        /// Resolves the hierarchical object path starting at <paramref name="startingNode"/>.
        /// </summary>
        /// <param name="startingNode">The object to start the path at.</param>
        /// <param name="path">The path to resolve.</param>
        /// <returns>The list of resolved path objects.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ByPath", Justification = "Not appropriate here.")]
        public static IEnumerable<ICarbonObject> FindObjectsByPath(ICarbonObject startingNode, [Localizable(false)] string path)
        {
            if (startingNode == null)
                throw new ArgumentNullException("startingNode");

            if (path == null)
                throw new ArgumentNullException("path");

            // The path is parsed into a selector delegate, and that delegate is run against the
            // starting node to produce the result.
            return PathSelectorFactory.Create(path)
                                      .Invoke(startingNode);
        }

        #endregion

        #region static methods

        /// <summary>
        /// Gets an encapsulated object path element.
        /// </summary>
        /// <param name="objectName">Name of the object.</param>
        /// <returns>The encapsulated object path element.</returns>
        public static string GetEncapsulatedObjectName(string objectName)
        {
            // Null or empty names come back unchanged. Otherwise, a name that needs quoting has
            // each embedded double quote doubled and is then wrapped in quotes, so a"b would
            // become "a""b".
            return (!String.IsNullOrEmpty(objectName) && RequiresEncapsulation(objectName)) ? "\"" + objectName.Replace("\"", "\"\"") + "\"" : objectName;
        }

        /// <summary>
        /// Gets the object path for the specified object.
        /// </summary>
        /// <param name="object">The object.</param>
        /// <returns>The object path of the object.</returns>
        public static string GetObjectPath(ICarbonObjectNameTree @object)
        {
            if (@object == null)
                throw new ArgumentNullException("object");

            // A parentless object is the root and gets the fixed path "/.".
            if (@object.ObjectParent == null)
                return "/.";

            return ((Func<ICarbonObjectNameTree, string>)((ICarbonObjectNameTree o) =>
            {
                var co = o as ICarbonObject;

                // Carbon objects follow Parent links and append their unique-name selector, when
                // it is not empty, to each encapsulated name. Other tree nodes follow ObjectParent
                // and use only the name.
                if (co != null)
                    return ((Func<ICarbonObject, string>)((ICarbonObject leaf) =>
                    {
                        var carbonObject  = leaf.Parent;
                        var parts         = new List<string>()
                        {
                            "/" + ((Func<ICarbonObject, string>)((ICarbonObject pathObject) =>
                            {
                                var s = ObjectUniqueNameExtensions.GetUniqueNameSelector(pathObject);

                                return !String.IsNullOrEmpty(s)
                                     ? GetEncapsulatedObjectName(pathObject.ObjectName) + s
                                     : GetEncapsulatedObjectName(pathObject.ObjectName);

                            }))(leaf)
                        };

                        // The loop stops at the first object whose parent is null, so the root
                        // never adds a segment. For root R, child A and grandchild B, the list
                        // becomes ["/B", "/A"] and, once reversed, yields "/A/B".
                        for (; carbonObject != null && carbonObject.Parent != null; carbonObject = carbonObject.Parent)
                            parts.Add("/" + ((Func<ICarbonObject, string>)((ICarbonObject pathObject) =>
                            {
                                var s = ObjectUniqueNameExtensions.GetUniqueNameSelector(pathObject);

                                return !String.IsNullOrEmpty(s)
                                     ? GetEncapsulatedObjectName(pathObject.ObjectName) + s
                                     : GetEncapsulatedObjectName(pathObject.ObjectName);

                            }))(carbonObject));

                        if (parts.Count == 0)
                            return String.Empty;

                        // Segments were collected from the leaf upward, so reversing them puts the
                        // root-most segment first before they are concatenated.
                        parts.Reverse();
                        return parts.Aggregate((a, b) => a + b);

                    }))(co);

                var currentObject = o.ObjectParent;
                var elements      = new List<string>()
                {
                    "/" +  GetEncapsulatedObjectName(o.ObjectName)
                };

                // This mirrors the carbon-object loop: the topmost ancestor, whose ObjectParent is
                // null, is left out of the path.
                for (; currentObject != null && currentObject.ObjectParent != null; currentObject = currentObject.ObjectParent)
                    elements.Add("/" + GetEncapsulatedObjectName(currentObject.ObjectName));

                if (elements.Count == 0)
                    return String.Empty;

                elements.Reverse();
                return elements.Aggregate((a, b) => a + b);

            }))(@object);
        }

        #endregion

        #region methods

        private static bool RequiresEncapsulation(string pathElement)
        {
            var ct = EncapsulationCharacters;

            foreach (var c in pathElement)
            {
                // This check must come before the table lookup, because any character code of 128
                // or above would index past the end of the 128-entry array.
                if (c >= 128)
                    return true;

                if (ct[c])
                    return true;
            }

            return false;
        }

        #endregion
    }
}
