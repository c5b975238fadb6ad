/*
 * Generates source code for a row class, and optionally a companion collection class, from the
 * column headings and types of a DataGridRows result, and writes it to a file as C# or Visual
 * Basic. WriteClassFile first turns every heading into a unique identifier and stores one
 * FieldDefinition per column, in column order. The three data-class builders (AddFieldMembers and
 * the two constructor generators) read that list by the same column index. CreateCollectionClass
 * builds the collection type on its own, and a CodeDomProvider renders the finished namespace. No
 * state is kept between calls; everything passes through arguments.
 */
using BatchRunner;
using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Reflection;
using static BatchRunner.GridResources;

namespace GarbeNix.Common.Sql.DataGrid
{
    /// <summary>
    /// A class to provide helper method for DataGridRows classes.
    /// </summary>
    public static class DataGridRowsCodeGeneration
    {
        /// <summary>
        /// Write out source code files for both the data class and manager collection object for the DataGridRows class object.
        /// </summary>
        /// <exception cref="ArgumentNullException">Thrown if codeGenerationOptions is null.</exception>
        /// <exception cref="ArgumentNullException">Thrown if grid is null.</exception>
        public static void WriteClassFile(string fileName, DataGridCodeGenerationOptions codeGenerationOptions, DataGridRows grid)
        {
            // Both arguments are checked before any work starts. The output file is opened only
            // after the whole CodeDOM tree is built, so an exception from the naming loop leaves
            // any existing file at fileName untouched.
            if (codeGenerationOptions == null)
            {
                throw new ArgumentNullException("codeGenerationOptions");
            }
            if (grid == null)
            {
                throw new ArgumentNullException("grid");
            }

            // Headings and types are paired by index, so gridTypes must hold an entry for every
            // heading index because gridTypes[i] is read for each i below. An empty heading list
            // gives a data class with no fields and a strong constructor with no parameters.
            IList<string> gridHeadings = grid.GridHeadings;
            IList<Type> gridTypes = grid.GridTypes;
            
            var language = codeGenerationOptions.Language;
            // className names the data class, and the collection class becomes className plus
            // Collection, e.g. Customer and CustomerCollection; the collection refers to the data
            // class by this name.
            var className = codeGenerationOptions.ClassName;
            var namespaceToUse = codeGenerationOptions.Namespace;
            // GenerateCollectionClass only controls whether the collection type is emitted; the
            // data class is written in every case.
            var generateCollectionClass = codeGenerationOptions.GenerateCollectionClass;
            
            // UseOrdinals decides how the generated reader constructor finds columns: by position,
            // as a literal column index, or by name through GetOrdinal. It also decides below
            // whether duplicate names are renamed or rejected.
            var useOrdinals = codeGenerationOptions.UseOrdinals;

            // fieldDefinitions gets exactly one entry per heading, in heading order, because each
            // loop pass either adds one entry or throws; later code indexes it by column index.
            // allPublicFieldNames holds the names already taken and drives the uniqueness checks.
            List<FieldDefinition> fieldDefinitions = new List<FieldDefinition>();
            List<string> allPublicFieldNames = new List<string>();

            // Names are settled in column order, so the first column with a given name keeps it
            // and only later columns are renamed or rejected.
            for (int i = 0; i < gridHeadings.Count; i++)
            {
                // Characters that are not valid in an identifier are replaced with underscores, and
                // an empty heading is given a name based on its column index.
                string publicFieldName = ToIdentifier(gridHeadings[i], i);

                // Duplicate detection compares names after the replacement, so "A B" and "A_B"
                // count as the same name. Without ordinals a repeated heading, such as a second
                // empty one, counts as a duplicate too.
                if (!allPublicFieldNames.Contains(publicFieldName) && (useOrdinals || gridHeadings.IndexOf(gridHeadings[i]) == i))
                {
                    // field with a name of heading[i] seems to be unique.

                    fieldDefinitions.Add(new FieldDefinition(
                        publicFieldName, 
                        i, 
                        gridTypes[i]));
                }
                else
                {
                    // a field with a name of heading[i] already exists in all public field names. We need to ensure
                    // a unique name for this field.

                    if (!useOrdinals)
                    {
                        // if use ordinals mode is off, columns are looked up by name, so columns sharing
                        // a name cannot be told apart. Our best chance is to throw an Invalid Operation
                        // Exception with a usefully denoted message

                        throw new InvalidOperationException(
                            String.Format(CultureInfo.CurrentCulture, DataGridRows_CannotCreateClassMultipleColumnsSameName, publicFieldName, i));
                    }

                    // Suffixes start at 2 so the first column keeps the bare name: three columns
                    // headed Id become Id, Id2 and Id3. Each candidate is checked only against
                    // names already taken, so with headings Id, Id, Id2 the third column finds Id2
                    // taken and becomes Id22.
                    int serial = 2;

                    // The loop ends because allPublicFieldNames is finite and each pass tries a
                    // larger serial that has not been tested yet.
                    while (true)
                    {
                        // The suffix is formatted with the invariant culture, which keeps the
                        // generated identifier independent of the current culture.
                        if (!allPublicFieldNames.Contains(publicFieldName + serial.ToString(CultureInfo.InvariantCulture)))
                        {
                            // generated field name is unique, update public field name value and exit serial
                            // gen loop

                            publicFieldName += serial.ToString(CultureInfo.InvariantCulture);
                            break;
                        }

                        serial++;
                    }

                    // The renamed field keeps its column index i, and in ordinal mode the
                    // generated reader code reads column i for it, so renaming changes only the
                    // identifier.
                    fieldDefinitions.Add(new FieldDefinition(
                        publicFieldName, 
                        i, 
                        gridTypes[i]));
                }
                
                // at this stage we can be sure that publicFieldName has a unique value in allPublicFieldNames.
                allPublicFieldNames.Add(publicFieldName);
            }
                        
            // The bare type name List used in the collection class resolves only through the
            // System.Collections.Generic import added here. System.Data.SqlClient is imported for
            // the SqlDataReader parameters.
            var exampleNamespace = new CodeNamespace(namespaceToUse);          
            exampleNamespace.Imports.Add(new CodeNamespaceImport("System"));
            exampleNamespace.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
            exampleNamespace.Imports.Add(new CodeNamespaceImport("System.Data.SqlClient"));

            // One empty argument array is shared by every generated call and object creation that
            // takes no arguments.
            CodeExpression[] emptyParameters = new CodeExpression[0];
            
            //create the collection class
            if (generateCollectionClass)
            {
                // The collection type is added to the namespace before the data class, so it comes
                // first in the written file.
                var dataCollectionClass = CreateCollectionClass(
                            language,
                            emptyParameters,
                            className);

                exampleNamespace.Types.Add(dataCollectionClass);
            }

            //create the data class
            CodeTypeDeclaration dataClass = new CodeTypeDeclaration(className);
            
            dataClass.IsClass = true;
            dataClass.TypeAttributes = TypeAttributes.Public;

            // Each generated type and member gets its doc comment as three resource lines: an
            // opening line, the text and a closing line. The true argument marks each line as a
            // documentation comment.
            dataClass.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataClass.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_This_class_stores_data_returned_from_the_database_, true));
            dataClass.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));

            //create all field members
            for (int i = 0; i < gridHeadings.Count; i++)
            {
                // AddFieldMembers reads fieldDefinitions[i]. That entry matches heading i because
                // the naming loop produced exactly one entry per heading, in order.
                AddFieldMembers(codeGenerationOptions, dataClass, fieldDefinitions, i);
            }

            //add the strong constructor and the sql data reader constructor
            dataClass.Members.Add(GenerateStrongDataClassConstructor(fieldDefinitions, gridHeadings));
            
            // The strong constructor is added before the reader constructor, which fixes their
            // order in the output. Both walk the same fieldDefinitions, so the strong
            // constructor's parameter order matches column order.
            dataClass.Members.Add(GenerateDataReaderDataClassConstructor(fieldDefinitions, useOrdinals, gridHeadings));

            // The data class is added last, after the optional collection class.
            exampleNamespace.Types.Add(dataClass);
            
            //write to a file
            using (StreamWriter writer = new StreamWriter(fileName, false, System.Text.Encoding.UTF8))
            {
                // The writer was opened with append set to false, so an existing file at fileName
                // is replaced and the text is written as UTF-8. These options only shape layout:
                // blank lines between members, four-space indents, and the C bracing style with
                // braces on their own lines.
                var options = new System.CodeDom.Compiler.CodeGeneratorOptions();
                options.BlankLinesBetweenMembers = true;
                options.IndentString = "    ";
                options.BracingStyle = "C";

                System.CodeDom.Compiler.CodeDomProvider provider = null;
                try
                {
                    // Any value other than CSharp selects Visual Basic, so the VB provider serves
                    // every other ClassLanguageSelection value.
                    if (language == ClassLanguageSelection.CSharp)
                    {
                        provider = new Microsoft.CSharp.CSharpCodeProvider();
                    }
                    else
                    {
                        provider = new Microsoft.VisualBasic.VBCodeProvider();
                    }

                    // One call renders the whole namespace, with its imports and both types,
                    // through the writer.
                    provider.GenerateCodeFromNamespace(exampleNamespace, writer, options);
                }
                finally
                {
                    // provider is still null only if its constructor threw. The check keeps the
                    // finally block from hiding that exception behind a NullReferenceException.
                    if (provider != null)
                    {
                        provider.Dispose();
                    }
                }
            }
        }

        /// <summary>
        /// Adds four members for column i: a private value field, a private bool null flag, a
        /// public property named after the column, and a public property with the IsNull suffix.
        /// The value and the flag are kept apart because a value-type field such as int cannot hold
        /// NULL; the reader constructor fills the flag from IsDBNull. When Mutable is off, both
        /// properties are get-only, so outside code can fill generated objects only through the
        /// constructors.
        /// </summary>
        private static void AddFieldMembers(DataGridCodeGenerationOptions codeGenerationOptions, CodeTypeDeclaration dataClass, IList<FieldDefinition> fieldDefinitions, int i)
        {
            // FieldDefinition supplies the private and null field names. Both constructors use the
            // same names again, so every generated reference points at the same two fields.
            FieldDefinition fieldDefinition = fieldDefinitions[i];

            string publicFieldName = fieldDefinition.PublicFieldName;
            string privateFieldName = fieldDefinition.PrivateFieldName;
            string nullFieldName = fieldDefinition.NullFieldName;
            Type fieldType = fieldDefinition.FieldType;

            //create the data storage member
            CodeMemberField dataPrivateField = new CodeMemberField();
            dataPrivateField.Attributes = MemberAttributes.Private;
            dataPrivateField.Name = privateFieldName;
            dataPrivateField.Type = new CodeTypeReference(fieldType);
            // The field comments are plain comments, not documentation comments, because no true
            // argument is passed.
            dataPrivateField.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_The_internal_storage_for_the_data_from_the__0__column_, publicFieldName)));
            dataClass.Members.Add(dataPrivateField);

            //create the data null storage member
            CodeMemberField dataPrivateNullField = new CodeMemberField();
            dataPrivateNullField.Attributes = MemberAttributes.Private;
            dataPrivateNullField.Name = nullFieldName;
            // The field initializer sets the flag to false before any constructor body runs.
            dataPrivateNullField.InitExpression = new CodePrimitiveExpression(false);
            dataPrivateNullField.Type = new CodeTypeReference(typeof(bool));
            dataPrivateNullField.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_The_internal_nullability_storage_for_the_data_from_the__0__column_, publicFieldName)));
            dataClass.Members.Add(dataPrivateNullField);

            //create properties

            //data item
            CodeMemberProperty dataProperty = new CodeMemberProperty();
            // Public together with Final yields a non-virtual public property.
            dataProperty.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataProperty.Type = new CodeTypeReference(fieldType);
            dataProperty.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataProperty.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Get_the_data_returned_from_the__0__column_, publicFieldName), true));
            dataProperty.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            // The property takes the public field name, which is also the strong constructor's
            // parameter name for this column.
            dataProperty.Name = publicFieldName;

            CodeMethodReturnStatement dataPropertyGetReturn = new CodeMethodReturnStatement();
            dataPropertyGetReturn.Expression = new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), privateFieldName);
            dataProperty.GetStatements.Add(dataPropertyGetReturn);

            // The setter only assigns the incoming value and does not touch the null flag.
            // Changing a value that was NULL leaves ...IsNull true until that flag is set too.
            if (codeGenerationOptions.Mutable)
            {
                CodeAssignStatement dataPropertySetValue = 
                    new CodeAssignStatement(
                        new CodeFieldReferenceExpression(
                            new CodeThisReferenceExpression(), 
                            privateFieldName),
                        new CodePropertySetValueReferenceExpression());
                dataProperty.SetStatements.Add(dataPropertySetValue);
            }

            dataClass.Members.Add(dataProperty);


            //data null item
            CodeMemberProperty isDataNullProperty = new CodeMemberProperty();
            isDataNullProperty.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            isDataNullProperty.Type = new CodeTypeReference(typeof(bool));
            isDataNullProperty.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            isDataNullProperty.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Returns_true_if_NULL_was_returned_from_the__0__column_, publicFieldName), true));
            isDataNullProperty.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            // The flag property is the public name plus IsNull, e.g. a column named Price gets
            // Price and PriceIsNull.
            isDataNullProperty.Name = publicFieldName + "IsNull";

            CodeMethodReturnStatement isDataNullPropertyGetReturn = new CodeMethodReturnStatement();
            isDataNullPropertyGetReturn.Expression = new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), nullFieldName);
            isDataNullProperty.GetStatements.Add(isDataNullPropertyGetReturn);

            // The flag gets its own setter under the same Mutable switch, so with Mutable off the
            // flag can be set only by the constructors.
            if (codeGenerationOptions.Mutable)
            {
                CodeAssignStatement dataIsNullPropertySetValue = 
                    new CodeAssignStatement(
                        new CodeFieldReferenceExpression(
                            new CodeThisReferenceExpression(), 
                            nullFieldName), 
                        new CodePropertySetValueReferenceExpression());
                
                isDataNullProperty.SetStatements.Add(dataIsNullPropertySetValue);
            }

            dataClass.Members.Add(isDataNullProperty);
        }

        /// <summary>
        /// Builds className plus Collection, a wrapper around a private List of className objects
        /// named rowList_; each generated member forwards to that list. It implements only the
        /// non-generic IEnumerable, so enumerating it yields items typed as object. Loading from a
        /// SqlDataReader relies on the data class having a constructor that takes one
        /// SqlDataReader, which GenerateDataReaderDataClassConstructor supplies.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "It's complex.")]
        private static CodeTypeDeclaration CreateCollectionClass(ClassLanguageSelection language, CodeExpression[] emptyParameters, string className)
        {
            //create the manager collection class
            CodeTypeDeclaration dataCollectionClass = new CodeTypeDeclaration(className + "Collection");

            dataCollectionClass.IsClass = true;
            dataCollectionClass.TypeAttributes = TypeAttributes.Public;

            dataCollectionClass.BaseTypes.Add(new CodeTypeReference(typeof(IEnumerable)));
            
            dataCollectionClass.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataCollectionClass.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_This_class_offers_the_functionality_of_a_collection_of__0__objects_, className), true));
            dataCollectionClass.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));

            //add inner list object
            CodeMemberField dataInnerListField = new CodeMemberField();
            dataInnerListField.Attributes = MemberAttributes.Private;
            dataInnerListField.Name = "rowList_";
            // The reference pairs the bare name List with className as its type argument, which
            // renders as List<className> in C# and List(Of className) in Visual Basic.
            dataInnerListField.Type = new CodeTypeReference("List", new CodeTypeReference(className));
            dataInnerListField.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_The_list_of_rows___0__objects__, className)));
            // The list is created by the field initializer, so both collection constructors start
            // from an empty list.
            dataInnerListField.InitExpression = new CodeObjectCreateExpression(dataInnerListField.Type, emptyParameters);

            dataCollectionClass.Members.Add(dataInnerListField);
            
            //create GetEnumerator() method
            CodeMemberMethod getEnumerator = new CodeMemberMethod();
            getEnumerator.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            getEnumerator.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_Return_the_enumerator_from_the_internal_list_, true));
            getEnumerator.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            getEnumerator.Attributes = MemberAttributes.Public | MemberAttributes.Final;

            getEnumerator.Name = "GetEnumerator";
            getEnumerator.ReturnType = new CodeTypeReference(typeof(IEnumerator));
            // ImplementationTypes ties this method to IEnumerable.GetEnumerator, which the Visual
            // Basic output expresses as an Implements clause.
            getEnumerator.ImplementationTypes.Add(new CodeTypeReference(typeof(IEnumerable)));

            CodeMethodReturnStatement getEnumeratorReturn = new CodeMethodReturnStatement();
            getEnumeratorReturn.Expression =
                new CodeMethodInvokeExpression(new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"), "GetEnumerator", emptyParameters);
            
            getEnumerator.Statements.Add(getEnumeratorReturn);

            dataCollectionClass.Members.Add(getEnumerator);
            
            //create the item indexer or ListObject
            if (language == ClassLanguageSelection.CSharp)
            {
                CodeMemberProperty dataIndexer = new CodeMemberProperty();
                dataIndexer.Attributes = MemberAttributes.Public | MemberAttributes.Final;
                dataIndexer.Type = new CodeTypeReference(className);

                dataIndexer.Parameters.Add(new CodeParameterDeclarationExpression(typeof(Int32), "Index"));

                dataIndexer.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
                dataIndexer.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Get_a__0__object_by_index_, className), true));
                dataIndexer.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
                dataIndexer.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_IndexToReturn, className), true));
                
                CodeMethodReturnStatement dataIndexerGetReturn = new CodeMethodReturnStatement();
                dataIndexerGetReturn.Expression =
                    new CodeIndexerExpression(
                        new CodeFieldReferenceExpression(
                            new CodeThisReferenceExpression(), 
                            "rowList_"), 
                        new CodeArgumentReferenceExpression("Index"));
                
                dataIndexer.Name = "Item";

                dataIndexer.GetStatements.Add(dataIndexerGetReturn);

                dataCollectionClass.Members.Add(dataIndexer);
            }

            CodeMemberProperty rowCount = new CodeMemberProperty();
            rowCount.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            // Count reads the inner list's Count, so it always reflects the rows currently held.
            rowCount.Type = new CodeTypeReference(typeof(Int32));

            rowCount.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            rowCount.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Get_the_count_of__0__objects_stored_in_the_collection_, className), true));
            rowCount.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            
            rowCount.Name = "Count";

            CodeMethodReturnStatement rowCountReturn = new CodeMethodReturnStatement();
            rowCountReturn.Expression = new CodePropertyReferenceExpression(new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"), "Count");
            rowCount.GetStatements.Add(rowCountReturn);

            dataCollectionClass.Members.Add(rowCount);
            
            //create ListObject property
            CodeMemberProperty listObject = new CodeMemberProperty();
            listObject.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            // ListObject returns the internal list itself, not a copy, so changes made through it
            // show up in the collection and the other way round.
            listObject.Type = new CodeTypeReference("List", new CodeTypeReference(className));

            listObject.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            listObject.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Get_a_reference_to_the_internal_list_of__0__objects_, className), true));
            listObject.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));

            listObject.Name = "ListObject";

            CodeMethodReturnStatement listObjectReturn = new CodeMethodReturnStatement();
            listObjectReturn.Expression = new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_");
            listObject.GetStatements.Add(listObjectReturn);

            dataCollectionClass.Members.Add(listObject);
            
            //create indexOf method
            CodeMemberMethod dataIndexOf = new CodeMemberMethod();
            
            dataIndexOf.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataIndexOf.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Return_the_index_of_a__0__object_within_the_internal_list_, className), true));
            dataIndexOf.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataIndexOf.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_GetIndex, className), true));

            dataIndexOf.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataIndexOf.Name = "IndexOf";
            dataIndexOf.ReturnType = new CodeTypeReference(typeof(Int32));
            dataIndexOf.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(className), "RowObject"));

            // IndexOf and Contains use List's default equality for className. That is reference
            // equality, since the generated class does not override Equals, so only the same
            // instance is found, not an equal-valued row.
            CodeMethodReturnStatement dataIndexOfReturn = new CodeMethodReturnStatement(
                new CodeMethodInvokeExpression(
                    new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"),
                    "IndexOf",
                    new CodeArgumentReferenceExpression("RowObject")));

            dataIndexOf.Statements.Add(dataIndexOfReturn);

            dataCollectionClass.Members.Add(dataIndexOf);
            
            //create RemoveAt method
            CodeMemberMethod dataRemoveAt = new CodeMemberMethod();

            dataRemoveAt.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataRemoveAt.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Remove_the__0__object_from_the_internal_list_at_the_specified_index_, className), true));
            dataRemoveAt.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataRemoveAt.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_IndexToRemove, className), true));

            dataRemoveAt.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataRemoveAt.Name = "RemoveAt";
            dataRemoveAt.ReturnType = new CodeTypeReference(typeof(void));
            dataRemoveAt.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(typeof(Int32)), "Index"));

            // Statements.Add wraps each call expression in an expression statement. The generated
            // RemoveAt passes List's own exceptions through, e.g. an index outside 0 to Count-1
            // throws ArgumentOutOfRangeException.
            CodeMethodInvokeExpression dataRemoveAtInvoke =
                new CodeMethodInvokeExpression(
                    new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"),
                    "RemoveAt",
                    new CodeArgumentReferenceExpression("Index"));
            
            dataRemoveAt.Statements.Add(dataRemoveAtInvoke);
            
            dataCollectionClass.Members.Add(dataRemoveAt);
            
            //create Add method
            CodeMemberMethod dataAdd = new CodeMemberMethod();

            dataAdd.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataAdd.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Add_a__0__object_to_the_internal_list_, className), true));
            dataAdd.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataAdd.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_RowObjectToAdd, className), true));

            dataAdd.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataAdd.Name = "Add";
            dataAdd.ReturnType = new CodeTypeReference(typeof(void));
            dataAdd.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(className), "RowObject"));

            // Add appends at the end of the list, and the list accepts the same row object more
            // than once.
            CodeMethodInvokeExpression dataAddInvoke =
                new CodeMethodInvokeExpression(
                    new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"),
                    "Add",
                    new CodeArgumentReferenceExpression("RowObject"));

            dataAdd.Statements.Add(dataAddInvoke);

            dataCollectionClass.Members.Add(dataAdd);
            
            //create Clear method
            CodeMemberMethod dataClear = new CodeMemberMethod();

            dataClear.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataClear.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_Clear_the_internal_list_, true));
            dataClear.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));


            dataClear.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataClear.Name = "Clear";
            dataClear.ReturnType = new CodeTypeReference(typeof(void));

            // Clear empties the list but leaves the row objects themselves untouched.
            CodeMethodInvokeExpression dataClearInvoke =
                new CodeMethodInvokeExpression(
                    new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"),
                    "Clear",
                    emptyParameters);
            
            dataClear.Statements.Add(dataClearInvoke);
           
            dataCollectionClass.Members.Add(dataClear);
            
            //create Contains method
            CodeMemberMethod dataContains = new CodeMemberMethod();

            dataContains.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataContains.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Determine_if_a_specified__0__object_instance_exists_within_the_collection_, className), true));
            dataContains.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataContains.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_ObjectToFind, className), true));

            dataContains.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataContains.Name = "Contains";
            dataContains.ReturnType = new CodeTypeReference(typeof(bool));
            dataContains.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(className), "RowObject"));

            CodeMethodReturnStatement dataContainsReturn = new CodeMethodReturnStatement(
                new CodeMethodInvokeExpression(
                    new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"),
                    "Contains",
                    new CodeArgumentReferenceExpression("RowObject")));

            dataContains.Statements.Add(dataContainsReturn);
            
            dataCollectionClass.Members.Add(dataContains);
            
            //create Insert method
            CodeMemberMethod dataInsert = new CodeMemberMethod();

            dataInsert.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataInsert.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Insert_a__0__object_into_the_internal_list_at_the_specified_index_, className), true));
            dataInsert.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataInsert.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_InsertableIndex, className), true));
            dataInsert.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_ObjectToInsert, className), true));

            dataInsert.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataInsert.Name = "Insert";
            dataInsert.ReturnType = new CodeTypeReference(typeof(void));
            dataInsert.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(typeof(Int32)), "Index"));
            dataInsert.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(className), "RowObject"));
            
            // Insert passes both arguments straight to List.Insert, which accepts an index from 0
            // to Count; an index equal to Count appends.
            CodeMethodInvokeExpression dataInsertInvoke = new CodeMethodInvokeExpression(
                new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"),
                "Insert",
                new CodeArgumentReferenceExpression("Index"),
                new CodeArgumentReferenceExpression("RowObject"));

            dataInsert.Statements.Add(dataInsertInvoke);

            dataCollectionClass.Members.Add(dataInsert);
            
            //create empty constructor
            CodeConstructor dataCollectionConstructor = new CodeConstructor();
            dataCollectionConstructor.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataCollectionConstructor.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_Empty_constructor_for_this_class_, true));
            dataCollectionConstructor.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataCollectionConstructor.Attributes = MemberAttributes.Public | MemberAttributes.Final;

            dataCollectionClass.Members.Add(dataCollectionConstructor);

            //create SqlDataReader constructor that calls FromDataReader method
            CodeConstructor dataCollectionConstructorFromReader = new CodeConstructor();

            dataCollectionConstructorFromReader.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataCollectionConstructorFromReader.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_SqlDataReader_constructor_for_this_class__Using_this_constructor_will_read_the_entire_contents_of_the_SqlDataReader_in_order_to_initialize_the_internal_list_, true));
            dataCollectionConstructorFromReader.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataCollectionConstructorFromReader.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_ObjectToReadFrom, true));

            dataCollectionConstructorFromReader.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataCollectionConstructorFromReader.Parameters.Add(new CodeParameterDeclarationExpression(typeof(SqlDataReader), "DataReader"));

            // The reader constructor delegates to FromDataReader, so both load rows the same way.
            // FromDataReader does not clear the list, so calling it on an existing collection
            // appends the reader's rows.
            CodeMethodInvokeExpression dataCollectionConstructorInvokeFromDataReader = new CodeMethodInvokeExpression(
                new CodeThisReferenceExpression(),
                "FromDataReader",
                new CodeExpression[]{ new CodeArgumentReferenceExpression("DataReader") });

            dataCollectionConstructorFromReader.Statements.Add(dataCollectionConstructorInvokeFromDataReader);
            
            dataCollectionClass.Members.Add(dataCollectionConstructorFromReader);

            //create FromDataReader method
            CodeMemberMethod dataFromDataReader = new CodeMemberMethod();

            dataFromDataReader.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataFromDataReader.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Read_the_entire_contents_of_DataReader__and_add__0__objects_to_the_internal_list_, className), true));
            dataFromDataReader.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataFromDataReader.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_ObjectToReadFrom, true));

            dataFromDataReader.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            dataFromDataReader.Name = "FromDataReader";
            dataFromDataReader.ReturnType = new CodeTypeReference(typeof(void));
            dataFromDataReader.Parameters.Add(new CodeParameterDeclarationExpression(typeof(SqlDataReader), "DataReader"));

            // Each row becomes new className(DataReader), which runs the data class's reader
            // constructor on the reader's current row.
            CodeExpressionStatement addNewEntry = 
                new CodeExpressionStatement(
                    new CodeMethodInvokeExpression(
                        new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "rowList_"),
                        "Add",
                        new CodeObjectCreateExpression(className, new CodeArgumentReferenceExpression("DataReader"))));

            // Empty init and increment snippets make this render in C# as for (;
            // DataReader.Read(); ). The loop runs once per remaining row until Read returns false,
            // so an exhausted or empty reader adds nothing.
            CodeIterationStatement dataFromDataReaderIterate = new CodeIterationStatement(
                new CodeExpressionStatement(new CodeSnippetExpression(String.Empty)), 
                new CodeMethodInvokeExpression(
                    new CodeArgumentReferenceExpression("DataReader"), 
                    "Read"),
                    new CodeExpressionStatement(new CodeSnippetExpression(String.Empty)), 
                    addNewEntry);
            
            dataFromDataReader.Statements.Add(dataFromDataReaderIterate);
            
            dataCollectionClass.Members.Add(dataFromDataReader);
            return dataCollectionClass;
        }

        /// <summary>
        /// Builds the data class constructor that copies the reader's current row into the fields;
        /// it never calls Read itself. For each column it emits an IsDBNull test. On NULL it only
        /// sets the flag to true; otherwise it clears the flag and reads the value, using a
        /// length-then-copy sequence for Byte[] columns and a typed getter for every other type.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Complex method - coupling is to objects in common namespace")]
        private static CodeConstructor GenerateDataReaderDataClassConstructor(IList<FieldDefinition> fieldDefinitions, bool useOrdinals, IList<string> gridHeadings)
        {
            CodeConstructor dataReaderConstructor = new CodeConstructor();
            dataReaderConstructor.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataReaderConstructor.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_Data_reader_constructor_for_this_class__This_constructor_will_read_all_column_values_from_the_SqlDataReader_passed_in_as_an_argument_, true));
            dataReaderConstructor.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataReaderConstructor.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_, true));

            dataReaderConstructor.Attributes = MemberAttributes.Public | MemberAttributes.Final;

            dataReaderConstructor.Parameters.Add(new CodeParameterDeclarationExpression(typeof(SqlDataReader), "DataReader"));

            // By-name mode declares one int fieldIndex for all columns. It is reassigned just
            // before each column's statements, so every column reads through its own ordinal.
            if (!useOrdinals)
            {
                dataReaderConstructor.Statements.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_fieldIndex_variable_for_storage_of_returned_ordinals));
                dataReaderConstructor.Statements.Add(new CodeVariableDeclarationStatement(typeof(int), "fieldIndex"));
            }

            // The loop runs over the headings, but fieldDefinitions has the same count, because
            // WriteClassFile adds one entry per heading.
            for (int i = 0; i < gridHeadings.Count; i++)
            {
                FieldDefinition fieldDefinition = fieldDefinitions[i];

                string publicFieldName = fieldDefinition.PublicFieldName;
                string privateFieldName = fieldDefinition.PrivateFieldName;
                string nullFieldName = fieldDefinition.NullFieldName;
                Type fieldType = fieldDefinition.FieldType;

                CodeExpression fieldIndexExpression;

                if (useOrdinals)
                {
                    // In ordinal mode the column position is written into the generated code as a
                    // literal. The generated class therefore expects the reader to return the
                    // columns in the same order as the grid.
                    fieldIndexExpression = new CodePrimitiveExpression(i);
                }
                else
                {
                    dataReaderConstructor.Statements.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Find_the_fieldIndex_of_the_field___0__, gridHeadings[i])));
                    // GetOrdinal receives the heading text, not the cleaned identifier, because
                    // the reader knows the column by its heading. For example, a heading Order
                    // Date is looked up as "Order Date" and stored in Order_Date.
                    dataReaderConstructor.Statements.Add(
                        new CodeAssignStatement(
                            new CodeVariableReferenceExpression("fieldIndex"),
                            new CodeMethodInvokeExpression(
                                new CodeArgumentReferenceExpression("DataReader"),
                                "GetOrdinal",
                                new CodePrimitiveExpression(gridHeadings[i]))));

                    // fieldIndexExpression is reused in every generated call for this column, so
                    // the name lookup runs once per column.
                    fieldIndexExpression = new CodeVariableReferenceExpression("fieldIndex");
                }


                // else_statements collects what runs only when the value is not NULL; these
                // statements are appended to the false branch below.
                CodeStatementCollection else_statements = new CodeStatementCollection();

                // typeof(byte[]).Name is Byte[], so this test matches byte array columns and no
                // other type.
                if (fieldType.Name == "Byte[]")
                {
                    // handle binary types special
                    CodeCommentStatement dataConstructorGetLengthStatement = new CodeCommentStatement(DataGridRowsCodeGeneration_Special_handling_for_Byte___column_types___first_get_the_length);
                    // GetBytes with a null buffer returns the field length in bytes without
                    // copying, and that length sizes the buffer. fieldLength is declared inside
                    // the not-NULL branch, so each Byte[] column gets its own block-scoped
                    // variable and several binary columns do not clash.
                    CodeVariableDeclarationStatement dataConstructorFieldLengthStatement =
                        new CodeVariableDeclarationStatement(
                            new CodeTypeReference(typeof(long)),
                            "fieldLength",
                            new CodeMethodInvokeExpression(
                                new CodeArgumentReferenceExpression("DataReader"),
                                "GetBytes",
                                fieldIndexExpression,
                                new CodePrimitiveExpression(0),
                                new CodePrimitiveExpression(null),
                                new CodePrimitiveExpression(0),
                                new CodePrimitiveExpression(0)));

                    CodeCommentStatement dataConstructorSetByteArrayBuffer = 
                        new CodeCommentStatement(
                            String.Format(
                                CultureInfo.CurrentCulture,
                                DataGridRowsCodeGeneration_Now_set_the_local_member__0__to_be_a_byte___array_of_the_relevant_length,
                                privateFieldName));

                    // The buffer is allocated to exactly fieldLength bytes, e.g. a 16-byte value
                    // gives new byte[16].
                    CodeAssignStatement dataConstructorSetByteArray =
                        new CodeAssignStatement(
                            new CodeFieldReferenceExpression(
                                new CodeThisReferenceExpression(),
                                privateFieldName),
                            new CodeArrayCreateExpression(
                                typeof(byte[]),
                                new CodeVariableReferenceExpression("fieldLength")));

                    CodeCommentStatement dataConstructorGetByteArrayValues = 
                        new CodeCommentStatement(DataGridRowsCodeGeneration_Retrieve_the_bytes_from_the_data_reader_into_the_newly_declared_buffer);

                    // The second GetBytes copies fieldLength bytes from field offset 0 into the
                    // buffer at offset 0. The length is cast to int because that parameter is an
                    // int, and the returned count of bytes read overwrites fieldLength.
                    CodeAssignStatement dataConstructorGetBytes =
                        new CodeAssignStatement(
                            new CodeVariableReferenceExpression("fieldLength"),
                            new CodeMethodInvokeExpression(
                                new CodeArgumentReferenceExpression("DataReader"),
                                "GetBytes",
                                fieldIndexExpression,
                                new CodePrimitiveExpression(0),
                                new CodeFieldReferenceExpression(
                                    new CodeThisReferenceExpression(),
                                    privateFieldName),
                                new CodePrimitiveExpression(0),
                                new CodeCastExpression(
                                    new CodeTypeReference(typeof(int)),
                                    new CodeVariableReferenceExpression("fieldLength"))));

                    // One empty snippet statement is added twice to print blank lines between the
                    // three steps; it produces no code.
                    CodeSnippetStatement dataConstructorSetByteArrayLineFeedStatement = new CodeSnippetStatement(String.Empty);

                    // The order matters: the length must be known before the array is created, and
                    // the array must exist before bytes are copied into it.
                    else_statements.AddRange(
                       new CodeStatement[]
                       {
                           dataConstructorGetLengthStatement,
                           dataConstructorFieldLengthStatement,
                           dataConstructorSetByteArrayLineFeedStatement,

                           dataConstructorSetByteArrayBuffer,
                           dataConstructorSetByteArray,
                           dataConstructorSetByteArrayLineFeedStatement,

                           dataConstructorGetByteArrayValues,
                           dataConstructorGetBytes
                       });
                }
                else
                {
                    // handle non binary
                    CodeAssignStatement dataConstructorSetField = 
                        new CodeAssignStatement(
                            new CodeFieldReferenceExpression(
                                new CodeThisReferenceExpression(),
                                privateFieldName),
                            new CodeMethodInvokeExpression(
                                new CodeArgumentReferenceExpression("DataReader"),
                                GetReaderMethodName(fieldType),
                                fieldIndexExpression));

                    // Every other type uses one typed getter chosen by GetReaderMethodName, e.g.
                    // an Int32 column becomes DataReader.GetInt32(index).
                    else_statements.Add(dataConstructorSetField);
                }

                CodeAssignStatement dataConstructorSetNullFieldFalse = 
                    new CodeAssignStatement(
                        new CodeFieldReferenceExpression(
                            new CodeThisReferenceExpression(),
                            nullFieldName),
                        new CodePrimitiveExpression(false));

                CodeAssignStatement dataConstructorSetNullFieldTrue = 
                    new CodeAssignStatement(
                        new CodeFieldReferenceExpression(
                            new CodeThisReferenceExpression(),
                            nullFieldName),
                        new CodePrimitiveExpression(true));

                // IsDBNull is checked before any getter runs, because SqlDataReader's typed
                // getters throw on a NULL value.
                CodeMethodInvokeExpression dataConstructorGetIsNullCondition =
                    new CodeMethodInvokeExpression(
                        new CodeArgumentReferenceExpression("DataReader"),
                        "IsDBNull",
                        fieldIndexExpression);

                CodeCommentStatement isNullCommentStatement = new CodeCommentStatement(DataGridRowsCodeGeneration_Field_value_is_NULL__set_null_member_to_true_);
                CodeCommentStatement isNotNullCommentStatement = new CodeCommentStatement(DataGridRowsCodeGeneration_Field_value_is_not_NULL__set_null_member_to_false_and_get_value_of_column_);

                // The true branch only sets the flag, so a NULL column leaves the value field at
                // its default: 0 for int, or null for string and byte[].
                CodeConditionStatement ifValueIsNull =
                    new CodeConditionStatement(
                        dataConstructorGetIsNullCondition,
                        new CodeStatement[]
                        {
                            isNullCommentStatement,
                            dataConstructorSetNullFieldTrue
                        },
                        new CodeStatement[]
                        {     
                            isNotNullCommentStatement,
                            dataConstructorSetNullFieldFalse
                        });

                // The value reading is appended after the flag assignment, so the not-NULL branch
                // clears the flag first and then reads the value.
                ifValueIsNull.FalseStatements.AddRange(else_statements);
                
                dataReaderConstructor.Statements.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Store_the_value_of__0__in_local_storage_, publicFieldName)));
                dataReaderConstructor.Statements.Add(ifValueIsNull);
            }

            return dataReaderConstructor;
        }

        /// <summary>
        /// Builds a constructor that takes one parameter per column, in column order, named by the
        /// public field name and typed by the column type. It stores each argument and sets every
        /// null flag to false, so this constructor cannot mark a column NULL. With Mutable on, the
        /// IsNull setters can change the flags afterwards.
        /// </summary>
        private static CodeConstructor GenerateStrongDataClassConstructor(IList<FieldDefinition> fieldDefinitions, ICollection<string> gridHeadings)
        {
            //Initialize strong data class constructor that accepts arguments for each field member
            CodeConstructor dataConstructorStrong = new CodeConstructor();

            dataConstructorStrong.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration__summary_, true));
            dataConstructorStrong.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration_Strong_constructor_for_this_class__Use_the_constructor_when_you_have_values_in_code_already_, true));
            dataConstructorStrong.Comments.Add(new CodeCommentStatement(DataGridRowsCodeGeneration___summary_, true));
            dataConstructorStrong.Attributes = MemberAttributes.Public | MemberAttributes.Final;


            for (int i = 0; i < gridHeadings.Count; i++)
            {
                FieldDefinition fieldDefinition = fieldDefinitions[i];

                string publicFieldName = fieldDefinition.PublicFieldName;
                string privateFieldName = fieldDefinition.PrivateFieldName;
                string nullFieldName = fieldDefinition.NullFieldName;
                Type fieldType = fieldDefinition.FieldType;

                // One parameter doc line is added per column after the summary, in the same order
                // as the parameters.
                dataConstructorStrong.Comments.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_ValueRead, publicFieldName), true));
                // Parameter names are the public field names, which the naming loop made unique,
                // so no two parameters share a name.
                dataConstructorStrong.Parameters.Add(new CodeParameterDeclarationExpression(fieldType, publicFieldName));

                CodeAssignStatement dataConstructorSetField =
                    new CodeAssignStatement(
                        new CodeFieldReferenceExpression(
                            new CodeThisReferenceExpression(), 
                            privateFieldName), 
                        new CodeArgumentReferenceExpression(publicFieldName));

                CodeAssignStatement dataConstructorSetNullField = 
                    new CodeAssignStatement(
                        new CodeFieldReferenceExpression(
                            new CodeThisReferenceExpression(), 
                            nullFieldName), 
                            new CodePrimitiveExpression(false));

                dataConstructorStrong.Statements.Add(new CodeCommentStatement(String.Format(CultureInfo.CurrentCulture, DataGridRowsCodeGeneration_Store_the_value_of__0__in_local_storage_, publicFieldName)));
                dataConstructorStrong.Statements.Add(dataConstructorSetField);
                dataConstructorStrong.Statements.Add(dataConstructorSetNullField);
            }


            return dataConstructorStrong;
        }

        /// <summary>
        /// Maps a column type to the SqlDataReader getter by joining Get with the type's CLR name,
        /// e.g. Int32 gives GetInt32 and DateTime gives GetDateTime. Two types need exceptions:
        /// float's CLR name is Single but the reader method is GetFloat, and object maps to
        /// GetValue, which returns the column untyped. The generated call compiles only if
        /// SqlDataReader has a getter with the resulting name.
        /// </summary>
        private static string GetReaderMethodName(Type fieldType)
        {
            if (fieldType == typeof(float))
            {
                return "GetFloat";
            }
            if (fieldType == typeof(object))
            {
                return "GetValue";
            }
            return "Get" + fieldType.Name;
        }

        /// <summary>
        /// Replaces every character that is not a letter, digit or underscore with an underscore,
        /// then prefixes an underscore if the result starts with a digit. For example, "2nd Qty"
        /// becomes _2nd_Qty, and a null heading is treated like an empty one. Different headings
        /// can map to one name, e.g. "a-b" and "a.b" both give a_b; WriteClassFile resolves such
        /// clashes.
        /// </summary>
        private static string ToIdentifier(string heading, int index)
        {
            char[] chars = (heading ?? String.Empty).ToCharArray();
            for (int c = 0; c < chars.Length; c++)
            {
                if (!char.IsLetterOrDigit(chars[c]) && chars[c] != '_')
                {
                    chars[c] = '_';
                }
            }
            string name = new string(chars);
            // Only an empty heading reaches this branch. A heading made entirely of symbols, such
            // as "%%", keeps its length and becomes underscores, here __.
            if (name.Length == 0)
            {
                return "UnnamedField" + index.ToString(CultureInfo.InvariantCulture);
            }
            // This branch is needed because identifiers in C# and Visual Basic cannot begin with a
            // digit; "2024" becomes _2024.
            if (char.IsDigit(name[0]))
            {
                return "_" + name;
            }
            return name;
        }
    }
}
