/*
 * Describes, as CodeDOM fragments, an instance dictionary field on the generated test class that
 * carries resources between test steps. It provides statements to create the field empty or as a
 * copy of another dictionary, to store entries and to read them back as typed locals. Keys are
 * compared case-insensitively in both creation forms.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Elements
{
    public class TestResources : ITestResources
    {
        public const string Name = "_testResources";

        public static Type Type { get { return typeof(Dictionary<string, object>); } }
        public static CodeMemberField FieldDeclaration
        {
            get
            {
                // No static attribute is set, so each test class instance gets its own field,
                // unlike the group-level field.
                CodeMemberField @field = new CodeMemberField(Type, Name);
                @field.Comments.Add(new CodeCommentStatement(Strings.TestResources_FieldDeclaration_Test_resources_used_for_passing_resources_between_steps));
                return @field;
            }
        }
        /// <summary>
        /// The this. target means the generated statements compile only inside instance members.
        /// </summary>
        public static CodeFieldReferenceExpression FieldReference { get { return new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), Name); } }

        public static CodeObjectCreateExpression ObjectCreationExpression
        {
            get
            {
                return new CodeObjectCreateExpression(
                        Type,
                        new CodePropertyReferenceExpression(
                            new CodeTypeReferenceExpression(typeof(StringComparer)),
                            "OrdinalIgnoreCase"));
            }
        }

        public static CodeAssignStatement ObjectCreationStatement
        {
            get
            {
                return new CodeAssignStatement(FieldReference, ObjectCreationExpression);
            }
        }

        /// <summary>
        /// Emits new Dictionary&lt;string, object&gt;(source, StringComparer.OrdinalIgnoreCase),
        /// which copies the source entries, for example the group resources, so later stores leave
        /// the source untouched. It throws ArgumentException if the source holds two keys that
        /// differ only in case.
        /// </summary>
        public static CodeObjectCreateExpression ObjectCreationAndInitializationExpression(CodeExpression initializationExpression)
        {
            return new CodeObjectCreateExpression(
                Type,
                initializationExpression,
                new CodePropertyReferenceExpression(
                    new CodeTypeReferenceExpression(typeof(StringComparer)),
                    "OrdinalIgnoreCase"));
        }

        /// <summary>
        /// Assigning a fresh copy, rather than a reference to the source, gives each test its own
        /// starting set.
        /// </summary>
        public static CodeAssignStatement ObjectCreationAndInitializationStatement(CodeExpression initializationExpression)
        {
            return new CodeAssignStatement(FieldReference, ObjectCreationAndInitializationExpression(initializationExpression));
        }

        public CodeStatement Store(string resourceKey, CodeExpression sourceExpression)
        {
            return new CodeAssignStatement(Indexer(resourceKey), sourceExpression);
        }

        public CodeIndexerExpression Indexer(string resourceKey)
        {
            return new CodeIndexerExpression(FieldReference, new CodePrimitiveExpression(resourceKey));
        }

        /// <summary>
        /// Emits "T name = (T)this._testResources[key];"; when the generated code runs, an absent
        /// key throws KeyNotFoundException and a value of another type throws InvalidCastException.
        /// </summary>
        public CodeVariableDeclarationStatement GetAsType(string resourceKey, Type type, string variableName)
        {
            CodeCastExpression cast = new CodeCastExpression(type, Indexer(resourceKey));
            return new CodeVariableDeclarationStatement(type, variableName, cast);
        }
        public CodeExpression FieldReferenceExpression { get { return FieldReference; } }
    }
}
