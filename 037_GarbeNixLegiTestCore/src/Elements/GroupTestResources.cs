/*
 * Describes, as CodeDOM fragments, a static dictionary field on the generated test class that
 * holds resources made during group initialization. It also produces statements that create the
 * field, store entries and read entries back as typed locals.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Elements
{
    public class GroupTestResources : ITestResources
    {
        public const string Name = "groupTestResources";

        public static Type Type { get { return typeof(Dictionary<string, object>); } }
        public static CodeMemberField FieldDeclaration
        {
            get
            {
                // Marked static so the field can be filled once for the group and read from both
                // static and instance members.
                CodeMemberField @field = new CodeMemberField(Type, Name) { Attributes = MemberAttributes.Static };
                @field.Comments.Add(new CodeCommentStatement(Strings.GroupTestResources_FieldDeclaration_Test_resources_set_up_by_group_initialization__used_to_initialize_the_test_resources_before_each_test));
                return @field;
            }
        }
        /// <summary>
        /// A null target object emits the bare field name with no this. qualifier, which a static
        /// context requires.
        /// </summary>
        public static CodeFieldReferenceExpression FieldReference { get { return new CodeFieldReferenceExpression(null, Name); } }

        public static CodeObjectCreateExpression ObjectCreationExpression
        {
            get
            {
                // Keys are compared with OrdinalIgnoreCase, so "Conn" and "conn" address the same
                // entry.
                return new CodeObjectCreateExpression(
                    Type,
                    new CodePropertyReferenceExpression(
                        new CodeTypeReferenceExpression(typeof(StringComparer)),
                        "OrdinalIgnoreCase"));
            }
        }

        /// <summary>
        /// This statement must run in the generated code before any Store or GetAsType statement,
        /// or the indexer is used on a null field.
        /// </summary>
        public static CodeAssignStatement ObjectCreationStatement
        {
            get
            {
                return new CodeAssignStatement(FieldReference, ObjectCreationExpression);
            }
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
        /// Emits "T name = (T)groupTestResources[key];", which at run time throws
        /// KeyNotFoundException for an absent key and InvalidCastException for a value of another
        /// type.
        /// </summary>
        public CodeVariableDeclarationStatement GetAsType(string resourceKey, Type type, string variableName)
        {
            CodeCastExpression cast = new CodeCastExpression(type, Indexer(resourceKey));
            return new CodeVariableDeclarationStatement(type, variableName, cast);
        }
        public CodeExpression FieldReferenceExpression { get { return FieldReference; } }
    }
}
