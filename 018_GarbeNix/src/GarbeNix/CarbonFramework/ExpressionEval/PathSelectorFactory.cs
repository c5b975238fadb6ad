/*
 * Compiles a path expression string into a function that, given a starting ICarbonObject, lazily
 * yields the objects the path selects. PathGrammarParser parses the string into an Irony parse
 * tree. Nested PathExpressionList nodes are flattened into one list of elements. The first element
 * becomes a root selector and is removed from the list, and the remaining elements are folded left
 * to right into one composed sequence-to-sequence function. Path elements filter by object name
 * and optional conditions, and separators step to children, descendants or ancestors. Conditions
 * may recurse back into the compiler for nested paths, and enumerating an ICarbonObject is relied
 * on to yield its children.
 */
namespace GarbeNix.CarbonFramework.ExpressionEval
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Text.RegularExpressions;
    using Irony.Parsing;

    public static class PathSelectorFactory
    {
        /// <summary>
        /// Public entry point. A null or empty path selects just the starting object; any other
        /// text is parsed and compiled once, so the returned delegate can be reused for many
        /// starting objects.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Required.")]
        public static Func<ICarbonObject, IEnumerable<ICarbonObject>> Create([Localizable(false)] string pathContent)
        {
            if (String.IsNullOrEmpty(pathContent))
            {
                return item => new[] { item };
            }

            return Create(PathGrammarParser.Parse(pathContent));
        }

        /// <summary>
        /// Builds the selector in two stages: a root selector chosen from the first element, then a
        /// chain of per-element steps applied to its output. BuildRootSelector must run before the
        /// loop because it removes the leading separator (and sometimes a following "." element)
        /// from the list, so the loop never handles them twice.
        /// </summary>
        private static Func<ICarbonObject, IEnumerable<ICarbonObject>> Create(ParseTreeNode pathExpressionNode)
        {
            Func<IEnumerable<ICarbonObject>, IEnumerable<ICarbonObject>> aggregatedSelector =
                enumerable => enumerable;

            // ToList is needed because BuildRootSelector removes entries from this list.
            var elements = EnumerateNodes(new[] { pathExpressionNode }).ToList();
            Func<ICarbonObject, IEnumerable<ICarbonObject>> rootSelector = BuildRootSelector(elements);

            for (int elementIndex = 0; elementIndex < elements.Count; elementIndex++)
            {
                ParseTreeNode element = elements[elementIndex];
                // Copied into a loop-local variable so each closure captures the selector as it
                // stood before this element. Referencing aggregatedSelector directly would make
                // the new lambda call itself once reassigned, recursing without end.
                Func<IEnumerable<ICarbonObject>, IEnumerable<ICarbonObject>> previousSelector = aggregatedSelector;
                switch (element.Term.Name)
                {
                    case "PathElement":
                        {
                            var pathSelector = GetPathSelector(element);
                            aggregatedSelector = enumerable => pathSelector(previousSelector(enumerable));
                        }

                        break;
                    case "SeparatorGroup":
                        // Separator strings not matched below leave the selector unchanged.
                        switch (element.ChildNodes[0].Token.ValueString)
                        {
                            case "/":
                                // A "/" directly before ".." is skipped so ".." applies to the
                                // current nodes rather than their children: "a/.." yields the
                                // parents of the "a" matches. A trailing "/" still steps to
                                // children.
                                if (elementIndex >= elements.Count-1 || !IsParentNavigator(elements[elementIndex + 1]))
                                {
                                    aggregatedSelector = enumerable => previousSelector(enumerable).SelectMany<ICarbonObject, ICarbonObject>(item => item);
                                }

                                break;

                            case "//":
                                // Skip(1) drops the first item GetAllDescendents yields for each
                                // node, so "//" here differs from the leading "//" root selector,
                                // which keeps it.
                                aggregatedSelector = enumerable => previousSelector(enumerable).SelectMany(item => item.GetAllDescendents().Skip(1));
                                break;

                            case "^":
                                aggregatedSelector = enumerable => SelectAncestors(previousSelector(enumerable));
                                break;
                        }

                        break;
                }
            }

            return objectRoot => aggregatedSelector(rootSelector(objectRoot));
        }

        /// <summary>
        /// True for a PathElement whose first child term is named "."; used only to fold a "/."
        /// prefix into the root selector.
        /// </summary>
        private static bool IsCurrentNodeSelector(ParseTreeNode node)
        {
            return node.ChildNodes.Count > 0
                && node.Term.Name == "PathElement"
                && node.ChildNodes[0].Term.Name == ".";
        }

        /// <summary>
        /// Compares the first child's token text, or its term name when it has no token, against
        /// "..".
        /// </summary>
        private static bool IsParentNavigator(ParseTreeNode parseTreeNode)
        {
            return IsPathElement(parseTreeNode) && parseTreeNode.ChildNodes.Count > 0 && parseTreeNode.ChildNodes[0].GetFinalAncestralValue() == "..";
        }

        private static bool IsPathElement(ParseTreeNode parseTreeNode)
        {
            return parseTreeNode.Term != null && parseTreeNode.Term.Name == "PathElement";
        }

        /// <summary>
        /// Any node term other than "Conditional" is treated as negated, so callers must pass a
        /// Conditional or NegatedConditional node. The condition itself comes from the node's first
        /// child.
        /// </summary>
        private static Func<ICarbonObject, bool> GetConditional(ParseTreeNode parseTreeNode)
        {
            var condition = GetConditionExpression(parseTreeNode.ChildNodes[0]);
            if (parseTreeNode.Term.Name == "Conditional")
            {
                return condition;
            }

            return item => !condition(item);
        }

        /// <summary>
        /// A nested path list becomes an existence test, a binary node becomes an and/or
        /// combination, and anything else is taken as a three-child comparison.
        /// </summary>
        private static Func<ICarbonObject, bool> GetConditionExpression(ParseTreeNode parseTreeNode)
        {
            string nodeName = parseTreeNode.Term.Name;
            switch (nodeName)
            {
                case "PathExpressionList": return GetAggregateExpression(parseTreeNode);
                case "BinaryExpression": return GetBinaryExpression(parseTreeNode);
            }

            return GetBasicCondition(parseTreeNode);
        }

        /// <summary>
        /// Expects children laid out as left operand, operator token, right operand. Both operands
        /// resolve per item to a string or null, and a null left value makes every operator return
        /// false. With "!=", a non-null left and a null right compare as not equal and return true.
        /// Operators other than the four listed fall through to regular-expression matching.
        /// </summary>
        private static Func<ICarbonObject, bool> GetBasicCondition(ParseTreeNode parseTreeNode)
        {
            Func<ICarbonObject, string> left = GetLeftOperand(parseTreeNode.ChildNodes[0]);
            // The right operand is resolved with the same helper as the left, so either side may
            // be a literal, a property reference or an object reference.
            Func<ICarbonObject, string> right = GetLeftOperand(parseTreeNode.ChildNodes[2]);
            string op = parseTreeNode.ChildNodes[1].Token.ValueString;
            switch (op)
            {
                case "==":
                    return item =>
                    {
                        string leftValue = left(item);
                        string rightValue = right(item);
                        return leftValue != null && String.Equals(leftValue, rightValue, StringComparison.Ordinal);
                    };
                case "!=":
                    return item =>
                    {
                        string leftValue = left(item);
                        string rightValue = right(item);
                        return leftValue != null && !String.Equals(leftValue, rightValue, StringComparison.Ordinal);
                    };
                case ".contains(":
                    return item =>
                    {
                        string leftValue = left(item);
                        string rightValue = right(item);
                        // When the right operand resolves to null, IndexOf and StartsWith throw
                        // ArgumentNullException. Both sides are checked for null.
                        return leftValue != null && rightValue != null && !(leftValue.IndexOf(rightValue, StringComparison.OrdinalIgnoreCase) < 0);
                    };
                case ".startswith(":
                    return item =>
                    {
                        string leftValue = left(item);
                        string rightValue = right(item);
                        return leftValue != null && rightValue != null && leftValue.StartsWith(rightValue, StringComparison.OrdinalIgnoreCase);
                    };
            }

            // A literal right operand yields its text as a fixed pattern compiled once; a
            // reference yields null, and the pattern is then read from each item at evaluation
            // time.
            string pattern = GetLeftOperatorRetrievalMethod(parseTreeNode.ChildNodes[2]);
            if (pattern != null)
            {
                return BuildHardCodedRegularExpr(pattern, left);
            }

            return BuildBidirectionalRegularExpr(left, right);
        }

        /// <summary>
        /// Literal operands ignore the item and always return the token text.
        /// </summary>
        private static Func<ICarbonObject, string> GetLeftOperand(ParseTreeNode parseTreeNode)
        {
            switch (parseTreeNode.Term.Name)
            {
                case "PropertyValueReference": return GetValueExpression(parseTreeNode);
                case "ObjectValueReference": return GetObjectValueExpression(parseTreeNode.ChildNodes[0]);
                default: return (item) => parseTreeNode.Token.ValueString;
            }
        }

        /// <summary>
        /// Only the exact token "name()" selects ObjectName; any other token selects ObjectType.
        /// </summary>
        private static Func<ICarbonObject, string> GetObjectValueExpression(ParseTreeNode functionNode)
        {
            if (functionNode.Token.ValueString == "name()")
            {
                return item => item.ObjectName;
            }

            return item => item.ObjectType;
        }

        /// <summary>
        /// The nested path is compiled once and run with the tested item as its starting object.
        /// Any stops at the first match, so the lazy selector is enumerated only as far as needed.
        /// </summary>
        private static Func<ICarbonObject, bool> GetAggregateExpression(ParseTreeNode parseTreeNode)
        {
            var subConditional = Create(parseTreeNode);
            return item => subConditional(item).Any();
        }

        private static Func<ICarbonObject, string> GetValueExpression(ParseTreeNode valueNode)
        {
            // The token's first character is dropped, and the remainder is the property name
            // looked up on each item.
            string valueContent = valueNode.ChildNodes[0].Token.ValueString.Substring(1);
            if (valueNode.ChildNodes.Count > 1)
            {
                // ".name()" reads the property key and ".type()" its type name; any other suffix,
                // or no suffix, reads the value.
                switch (valueNode.ChildNodes[1].Token.ValueString)
                {
                    case ".name()":
                        return item => GetProperty(item, valueContent, prop => prop.PropertyKey);
                    case ".type()":
                        return item => GetProperty(item, valueContent, prop => prop.TypeName);
                    default:
                        return item => GetProperty(item, valueContent, prop => prop.Value);
                }
            }

            return item => GetProperty(item, valueContent, prop => prop.Value);
        }

        /// <summary>
        /// Returns null when the item has no property of that name, which the comparison operators
        /// treat as a non-match for the left side.
        /// </summary>
        private static string GetProperty(ICarbonObject item, string propertyName, Func<ICarbonProperty, string> valueSelector)
        {
            ICarbonProperty property;
            if (!item.Properties.TryGetProperty(propertyName, out property))
            {
                return null;
            }

            return valueSelector(property);
        }

        /// <summary>
        /// Both sides go through GetConditional, so each may itself be negated. Any operator other
        /// than "&amp;&amp;" is treated as or, and C# short-circuiting skips the right side when
        /// the left decides the result.
        /// </summary>
        private static Func<ICarbonObject, bool> GetBinaryExpression(ParseTreeNode parseTreeNode)
        {
            var leftPointer = GetConditional(parseTreeNode.ChildNodes[0]);
            var rightPointer = GetConditional(parseTreeNode.ChildNodes[2]);
            if (parseTreeNode.ChildNodes[1].Token.ValueString == "&&")
            {
                return (ICarbonObject item) => leftPointer(item) && rightPointer(item);
            }
            else
            {
                return (ICarbonObject item) => leftPointer(item) || rightPointer(item);
            }
        }

        /// <summary>
        /// Terminal nodes give their token text, and non-terminal nodes, which have no token, give
        /// their term name instead.
        /// </summary>
        private static string GetFinalAncestralValue(this ParseTreeNode parseTreeNode)
        {
            if (parseTreeNode.Token == null)
            {
                return parseTreeNode.Term.Name;
            }

            return parseTreeNode.Token.ValueString;
        }

        /// <summary>
        /// A PathElement with no children gets an empty name, which falls to the default case and
        /// keeps only objects whose ObjectName equals the empty string. A Conditional or
        /// NegatedConditional child, found at any position, filters after the name match.
        /// </summary>
        private static Func<IEnumerable<ICarbonObject>, IEnumerable<ICarbonObject>> GetPathSelector(ParseTreeNode pathElement)
        {
            string name = pathElement.ChildNodes.Count > 0
                ? pathElement.ChildNodes[0].GetFinalAncestralValue()
                : String.Empty;
            var nameSelector = GetPathSelector(name);
            ParseTreeNode conditionalNode = pathElement.ChildNodes.FirstOrDefault(
                node => node.Term.Name == "Conditional" || node.Term.Name == "NegatedConditional");
            if (conditionalNode != null)
            {
                var condition = GetConditional(conditionalNode);
                return enumerable => nameSelector(enumerable).Where(condition);
            }

            return nameSelector;
        }

        private static Func<IEnumerable<ICarbonObject>, IEnumerable<ICarbonObject>> GetPathSelector(string pathSeparator)
        {
            switch (pathSeparator)
            {
                case ".":
                    return enumerable => enumerable;
                case "..":
                    // Objects without a parent contribute nothing, so ".." on a root yields an
                    // empty sequence.
                    return enumerable => enumerable.SelectMany(x => x.Parent != null ? new ICarbonObject[] { x.Parent } : Enumerable.Empty<ICarbonObject>());
                case "*":
                    return enumerable => enumerable;
                default:
                    // The name comparison uses string equality, so it is exact and case-sensitive.
                    return enumerable => enumerable.Where(x => x.ObjectName == pathSeparator);                
            }
        }

        /// <summary>
        /// Returns the literal text of a right operand, or null when it is a property or object
        /// reference whose value is only known per item.
        /// </summary>
        private static string GetLeftOperatorRetrievalMethod(ParseTreeNode node)
        {
            switch (node.Term.Name)
            {
                case "PropertyValueReference":
                case "ObjectValueReference":
                    return null;
            }

            return node.Token.ValueString;
        }

        /// <summary>
        /// The pattern is compiled once, at path compile time, and matching ignores case. Null
        /// target values never match.
        /// </summary>
        private static Func<ICarbonObject, bool> BuildHardCodedRegularExpr(string pattern, Func<ICarbonObject, string> targetValueGetter)
        {
            var regEx = new Regex(pattern, RegexOptions.IgnoreCase | RegexOptions.Compiled);
            return   (item) => 
                {
                    string value = targetValueGetter(item);
                    return value != null && regEx.IsMatch(value);
                };
        }

        /// <summary>
        /// A new Regex is built from the item's own value on every evaluation. A null pattern
        /// returns false before construction, while an invalid pattern makes the Regex constructor
        /// throw ArgumentException during evaluation.
        /// </summary>
        private static Func<ICarbonObject, bool> BuildBidirectionalRegularExpr(Func<ICarbonObject, string> flexibleValueGetter, Func<ICarbonObject, string> variableValueGetter)
        {
            return(item) =>
            {
                var value = flexibleValueGetter(item);
                var pattern = variableValueGetter(item);
                if (pattern == null)
                {
                    return false;
                }

                var regEx = new Regex(pattern, RegexOptions.IgnoreCase);
                return value != null && regEx.IsMatch(value);
            };
        }

        /// <summary>
        /// Recursively expands PathExpressionList nodes into their children in document order.
        /// Other nodes, including those with a null Term, are yielded as they are.
        /// </summary>
        private static IEnumerable<ParseTreeNode> EnumerateNodes(IEnumerable<ParseTreeNode> mightHaveAggregateNodes)
        {
            foreach (ParseTreeNode node in mightHaveAggregateNodes)
            {
                if (node.Term != null && node.Term.Name == "PathExpressionList")
                {
                    foreach (var aggregateNode in EnumerateNodes(node.ChildNodes))
                    {
                        yield return aggregateNode;
                    }
                }
                else
                {
                    yield return node;
                }
            }
        }

        /// <summary>
        /// For each item, walks up the parent chain, yielding every child of each ancestor and then
        /// the topmost ancestor itself, since it is no one's child. For C under B under A: B's
        /// children (including C), then A's children (including B), then A. An item with no parent
        /// yields nothing, and several input items can produce duplicates.
        /// </summary>
        private static IEnumerable<ICarbonObject> SelectAncestors(IEnumerable<ICarbonObject> items)
        {
            foreach (ICarbonObject item in items)
            {
                for (ICarbonObject ancestor = item.Parent; ancestor != null; ancestor = ancestor.Parent)
                {
                    foreach (ICarbonObject child in ancestor)
                    {
                        yield return child;
                    }

                    if (ancestor.Parent == null)
                    {
                        yield return ancestor;
                    }
                }
            }
        }

        /// <summary>
        /// Without a recognised first element the path starts at the item itself. A leading name
        /// element starts at the item's children instead, because returning the item as the
        /// sequence enumerates its children, so "a" matches children named "a".
        /// </summary>
        private static Func<ICarbonObject, IEnumerable<ICarbonObject>> BuildRootSelector(IList<ParseTreeNode> elements)
        {
            Func<ICarbonObject, IEnumerable<ICarbonObject>> rootNodeExpression =
                item => new[] { item };
            var pathNode = elements.FirstOrDefault();
            if (pathNode != null)
            {
                string nodeType = pathNode.Term.Name;
                switch (nodeType)
                {
                    case "SeparatorGroup":
                        rootNodeExpression = BuildSeparatorGroupRootSelector(elements, pathNode, rootNodeExpression);
                        break;

                    case "PathElement":
                        if (pathNode.ChildNodes.Count > 0
                           && (pathNode.ChildNodes[0].Term.Name == "PathElement" || pathNode.ChildNodes[0].Term.Name == "String"))
                        {
                            rootNodeExpression = item => item;
                        }

                        break;
                }
            }

            return rootNodeExpression;
        }

        /// <summary>
        /// Removes the leading separator from elements in every case, including unmatched separator
        /// strings, which keep the passed-in singleton root.
        /// </summary>
        private static Func<ICarbonObject, IEnumerable<ICarbonObject>> BuildSeparatorGroupRootSelector(
            IList<ParseTreeNode> elements, ParseTreeNode pathNode, Func<ICarbonObject, IEnumerable<ICarbonObject>> rootNodeExpression)
        {
            switch (pathNode.ChildNodes[0].Token.ValueString)
            {
                case "/":
                    if (elements.Count > 1)
                    {
                        // "/." starts at the tree root filtered by the "." element's conditions.
                        // The "." element is removed here, before RemoveAt(0) below, so both
                        // indexes still refer to the intended entries.
                        if (IsCurrentNodeSelector(elements[1]))
                        {
                            // Skip over a current node.
                            var currentNodeSelector = GetPathSelector(elements[1]);
                            rootNodeExpression = item => currentNodeSelector(new ICarbonObject[] { item.FindRoot() });
                            elements.RemoveAt(1);
                            break;
                        }
                    }

                    // Plain "/" yields the tree root's children, or nothing when FindRoot returns
                    // null.
                    rootNodeExpression = item =>
                        {
                            IEnumerable<ICarbonObject> root = item.FindRoot();
                            return root ?? Enumerable.Empty<ICarbonObject>();
                        };
                    break;

                case "^":
                    rootNodeExpression = item => SelectAncestors(new[] { item });
                    break;

                case "//":
                    rootNodeExpression = item =>
                        {
                            var root = item.FindRoot();
                            if (root == null)
                            {
                                return Enumerable.Empty<ICarbonObject>();
                            }

                            // Unlike "//" inside the path, the first item GetAllDescendents yields
                            // for the root is not skipped here.
                            return root.GetAllDescendents();
                        };
                    break;
            }

            elements.RemoveAt(0);
            return rootNodeExpression;
        }
    }
}
