#region Namespace Imports
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Resources;
using System.Security;
using System.Xml.Linq;
using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;

#endregion

namespace GarbeNix.LegiTest.Core.Assets
{
    /// <summary>
    /// Defines a test asset, which are reusable and stored outside of a test.
    /// </summary>
    public abstract class TestAsset : TestObject, ITestAsset
    {
        #region Fields

        /// <summary>
        /// Set only through OwningCollection, which also keeps Parent pointed at the collection's
        /// owning container.
        /// </summary>
        private ITestAssetCollection _owningCollection;

        internal const string AssetElementName = "TestAsset";

        // Attributes
        internal const string AssetGroupIdAttributeName = "groupId";

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new instance of the <see cref="TestAsset"/> class.
        /// </summary>
        /// <param name="name">The name of the asset.</param>
        /// <param name="uniqueTypeId">The unique type id of the asset.</param>
        /// <param name="assetGroupId">The unique asset group id of the asset.</param>
        /// <exception cref="ArgumentNullException">Thrown if the name is invalid.</exception>
        protected TestAsset(String name,
                            Guid uniqueTypeId,
                            Guid assetGroupId)
        {
            // Whitespace-only names are rejected as well as null or empty ones, because the name
            // later feeds file names, resource names and generated comments.
            if (String.IsNullOrWhiteSpace(name))
            {
                // The parameter reported is the serialized name attribute rather than the
                // constructor argument, so callers see the same key used in the XML metadata.
                throw new ArgumentNullException(NameAttributeName);
            }

            Name = name;
            UniqueTypeId = uniqueTypeId;
            AssetGroupId = assetGroupId;
            // A freshly constructed asset holds its own content. Only FromXElement clears this
            // flag, which tells the owning collection to fetch content from the content source.
            IsContentLoaded = true;
        }
        #endregion

        #region ITestAsset Implementations

        /// <summary>
        /// Gets the unique type identifier for the asset.
        /// </summary>
        /// <value>A <see cref="Guid"/>.</value>
        public Guid UniqueTypeId { get; }

        /// <summary>
        /// Gets the unique type name of the component
        /// </summary>
        public string UniqueTypeName => ElementManager.GetElementName(this);

        /// <summary>
        /// Reads the content of the test asset.
        /// </summary>
        /// <param name="stream">The stream the read into.</param>
        public void ReadContent(Stream stream)
        {
            // Truncated or malformed content is treated as "not loaded" instead of an error, so
            // the collection can fetch it again later. Any other failure still clears the flag and
            // propagates.
            try
            {
                ReadAssetContent(stream);
                // Set only after ReadAssetContent returns, so a partial read never leaves the
                // asset marked as loaded.
                IsContentLoaded = true;
            }
            catch (EndOfStreamException)
            {
                IsContentLoaded = false;
                return;
            }
            catch (InvalidDataException)
            {
                IsContentLoaded = false;
                return;
            }
            catch
            {
                IsContentLoaded = false;
                // The flag is cleared before rethrowing, so callers catching the exception do not
                // treat half-read content as valid.
                throw;
            }
        }

        /// <summary>
        /// Writes the content of the test asset to a stream.
        /// </summary>
        /// <param name="stream">The stream to write into.</param>
        public void WriteContent(Stream stream)
        {
            // This writes whatever content is in memory. Callers must make sure IsContentLoaded is
            // true first, as CopyTo does.
            WriteAssetContent(stream);
        }

        /// <summary>
        /// A flag that indicates if the asset contains its content.
        /// </summary>
        /// <value>A <see cref="bool"/>. A value of <c>true</c> indicates that the asset contains its content.</value>
        /// <remarks>This value is used to determine whether or not the storing asset collection must fetch the content from the source as well.
        /// Unless this value is set to false, the content must be fetched from the asset content source.</remarks>
        public bool IsContentLoaded { get; private set; }


        /// <summary>
        /// Gets the unique id for the asset group the asset belongs to.
        /// </summary>
        /// <value>A <see cref="Guid"/>. If the asset isn't a member of an asset group, the default <see cref="Guid"/> is returned.</value>
        public Guid AssetGroupId { get; }


        /// <summary>
        /// Gets or sets the collection the asset belongs to.
        /// </summary>
        /// <value>An <see cref="ITestAssetCollection"/> instance.</value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Required for owner setting.")]
        public ITestAssetCollection OwningCollection
        {
            get { return _owningCollection; }
            set
            {
                _owningCollection = value;
                // Assigning null detaches the asset and also clears Parent. Assigning a collection
                // reparents the asset to that collection's container.
                Parent = value?.OwningContainer;
            }
        }

        /// <summary>
        /// Reads the asset into a variable, and returns the appropriate code statements.
        /// </summary>
        /// <param name="variableName">The name that will be given to the variable when it is read into.</param>
        /// <returns>An enumerable of <see cref="CodeStatement"/> items.</returns>
        public virtual IEnumerable<CodeStatement> ReadToVariable(String variableName)
        {
            // The generated code starts with a comment naming the asset, so the read is easy to
            // find in the emitted test.
            yield return new CodeCommentStatement(string.Format(CultureInfo.CurrentCulture,
                                                                Strings.TestAsset_Read_asset__0_,
                                                                Name));



            // The resource lookup returns the storage type. ConvertFromStorageType wraps it so the
            // declared variable has RuntimeType. These two types must agree in every subclass.
            yield return new CodeVariableDeclarationStatement(RuntimeType, variableName, ConvertFromStorageType(AssetResources.Get(this)));
        }

        /// <summary>
        /// Gets the variable assignment expression for a given parameter; or null if there is no expression to assign.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is required for compiler compatibility.")]
        protected CodeAssignStatement GetParameterReassignmentExpression<T>(String variableName,
                                                                            Expression<Func<T>> property)
        {
            // The target property name is taken from the lambda. For example, () => Delimiter
            // assigns variableName.Delimiter.
            return GetParameterReassignmentExpression(variableName, property, PropertyHelper.GetPropertyName(property));
        }

        /// <summary>
        /// Gets the variable assignment expression for a given parameter; or null if there is no expression to assign.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is required for compiler compatibility.")]
        protected CodeAssignStatement GetParameterReassignmentExpression<T>(String variableName,
                                                                            Expression<Func<T>> property,
                                                                            string targetPropertyName)
        {
            // This builds the target variableName.targetPropertyName. It is passed to
            // GetParameterExpression so the right-hand side can refer to the current value.
            var target = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(variableName), targetPropertyName);
            return new CodeAssignStatement(target, GetParameterExpression(property, target));
        }

        /// <summary>
        /// Revalidates an asset and updates the validation results.
        /// </summary>
        /// <param name="parameterProvider">The <see cref="IParameterProvider"/> that will populate <see cref="TestObject.IsParameterized"/>.</param>
        public void Revalidate(IParameterProvider parameterProvider)
        {
            if (parameterProvider == null)
            {
                throw new ArgumentNullException(nameof(parameterProvider));
            }
            // IsParameterized is refreshed before validation runs, so Validate and anything
            // reading the validation result see the current parameter state.
            IsParameterized = parameterProvider.IsParameterized(UniqueId);
            SetValidationResult(Validate(parameterProvider));
        }

        /// <summary>
        /// Gets or sets a value indicating whether [lock content file].
        /// </summary>
        /// <value><c>true</c> if [lock content file]; otherwise, <c>false</c>.</value>
        public bool LockContentFile { get; set; }

        /// <summary>
        /// Moves an asset to a new collection
        /// </summary>
        /// <param name="targetContainer">The target collection to move the asset to.</param>
        /// <returns>Returns the moved asset.</returns>
        /// <exception cref="ArgumentNullException">Thrown if the target container is invalid.</exception>
        /// <exception cref="InvalidOperationException">Thrown if the asset doesn't have an existing owner collection</exception>
        public ITestAsset MoveTo(ITestAssetCollection targetContainer)
        {
            if (targetContainer == null)
            {
                throw new ArgumentNullException(nameof(targetContainer));
            }

            if (OwningCollection == null)
            {
                throw new InvalidOperationException("Cannot move a test asset that doesn't belong to an asset collection");
            }

            // The content file is flagged as locked for the whole move. The flag is cleared only
            // at the end, after both file relocations succeed.
            LockContentFile = true;
            // The file name is resolved while the asset still belongs to the old collection,
            // because it depends on the owning collection.
            var oldFileName = OwningCollection.GetAssetFileName(this);

            // The file is copied only when the asset paths differ. The comparison ignores case, so
            // paths that differ only by letter case count as the same folder.
            if (!string.Equals(OwningCollection.AssetPath, targetContainer.AssetPath, StringComparison.OrdinalIgnoreCase))
            {
                var newFileName = targetContainer.GetAssetFileName(this);
                // Copy then delete, with overwrite, replaces any existing file of that name in the
                // target. If the copy fails, the original is kept.
                File.Copy(oldFileName, newFileName, true);
                File.Delete(oldFileName);
                oldFileName = newFileName;
            }

            // The name is captured before renaming, so a rename forced by the target collection
            // can be detected below.
            var oldName = Name;
            OwningCollection.Remove(this);

            // The asset is renamed to avoid a clash in the target before it is added. The asset
            // file name depends on the name, so the file may need to move again.
            this.AssignUniqueName<ITestAsset>(targetContainer);
            targetContainer.Add(this);

            // The name check ignores case. A rename that only changes letter case leaves the file
            // where it is.
            if (!string.Equals(Name, oldName, StringComparison.OrdinalIgnoreCase))
            {
                // The asset has already been added, so this resolves against the target under the
                // new name. oldFileName already points into the target folder if the first copy
                // ran.
                var newAssetFileName = targetContainer.GetAssetFileName(this);
                File.Copy(oldFileName, newAssetFileName, true);
                File.Delete(oldFileName);
            }

            LockContentFile = false;
            return this;
        }

        /// <summary>
        /// Copies an asset to a new container
        /// </summary>
        /// <param name="targetContainer">The target collection.</param>
        /// <param name="mappingDictionary">The mapping dictionary.</param>
        /// <exception cref="ArgumentNullException">Thrown if the target collection is null</exception>
        /// <exception cref="InvalidOperationException">Thrown if the source collection is null</exception>
        public ITestAsset CopyTo(ITestAssetCollection targetContainer, IDictionary<Guid, Guid> mappingDictionary)
        {
            if (targetContainer == null)
            {
                throw new ArgumentNullException(nameof(targetContainer));
            }

            if (OwningCollection == null)
            {
                throw new InvalidOperationException("Cannot copy a test asset that doesn't belong to an asset collection");
            }

            // The copy is a new instance of the same concrete type. Its metadata is copied below,
            // and its content is copied through a temporary file.
            var copiedAsset = ElementManager.CreateAsset(UniqueTypeId);
            LockContentFile = true;
            // FromXElement leaves the copy marked as not loaded until ReadContent below succeeds.
            copiedAsset.FromXElement(ToXElement());
            // Content goes through a temporary file because WriteContent and ReadContent only work
            // on streams. Writing and reading use separate, exclusive streams so the write is
            // flushed before the read begins.
            var tempFileName = Path.GetTempFileName();

            try
            {
                using (var fileStream = new FileStream(tempFileName, FileMode.Create, FileAccess.Write, FileShare.None))
                {
                    // Content that has not been loaded is fetched from the source collection
                    // first. Otherwise WriteContent would write empty or stale data.
                    if (!IsContentLoaded)
                    {
                        OwningCollection.ReadContentFor(this);
                    }

                    WriteContent(fileStream);
                }

                using (var fileStream = new FileStream(tempFileName, FileMode.Open, FileAccess.Read, FileShare.None))
                {
                    // If the content is truncated or invalid, the copy stays marked as not loaded
                    // instead of throwing.
                    copiedAsset.ReadContent(fileStream);
                }
            }
            finally
            {
                try
                {
                    // Failing to delete the temporary file is ignored, so it cannot hide the
                    // result of the copy or an earlier exception.
                    File.Delete(tempFileName);
                }
                catch (IOException)
                {
                    //  I will live on.
                }
            }

            // New ids are assigned only after the content is copied. The dictionary records
            // old-to-new ids so references can be remapped.
            copiedAsset.ChangeUniqueId(mappingDictionary);

            // The copy is added before its content is written, because the target collection
            // resolves content file names by membership.
            targetContainer.Add(copiedAsset);
            targetContainer.WriteContentFor(copiedAsset);
            LockContentFile = false;
            return copiedAsset;
        }


        /// <summary>
        /// Finds elements dependent on this test asset
        /// </summary>
        /// <returns>A collection of test elements dependent on this asset.</returns>
        public IEnumerable<ITestElement> FindDependentElements()
        {
            // An asset without a collection has no dependents. Otherwise, every eligible element
            // whose used asset ids include this asset's UniqueId is returned.
            return OwningCollection == null
                       ? Enumerable.Empty<ITestElement>()
                       : OwningCollection.GetEligibleElements().
                                          Where(x => x.GetUsedAssetUniqueIds().Contains(UniqueId));
        }

        #endregion

        #region Code Gathering Support

        /// <summary>
        /// Gets a unique name for the resource in the assembly.
        /// </summary>
        /// <value>A <see cref="String"/> that represents the resource name of the asset.</value>
        public string ResourceName => string.Format(CultureInfo.InvariantCulture,
                                                    Strings.TestAsset_TestResource__0___1_,
                                                    GarbeNix.LegiTest.Core.Helper.NameCleaner.GetCleanName(Name),
                                                    UniqueId.ToString("N"));

        /// <summary>
        /// Writes the asset represented as a <see cref="ResourceWriter"/> for association with an assembly.
        /// </summary>
        /// <param name="writer">The <see cref="ResourceWriter"/> to write to.</param>
        public abstract void WriteResource(IResourceWriter writer);

        /// <summary>
        /// Gets the storage type of the asset as a <see cref="Type"/>
        /// </summary>
        /// <returns>A <see cref="Type"/> that represents the storage type of the asset content.</returns>
        /// <remarks>
        /// <para>
        /// This property is used to map the test asset to a resource file and to map the resource into a code expression.
        /// </para>
        /// <para>
        /// Typically, this type should be one of:
        /// <list type="bullet">
        ///   <item>
        ///     <term>String</term>
        ///     <description>Signifies that the contents are stored as text in a .txt file.</description>
        ///   </item>
        ///   <item>
        ///     <term>Icon</term>
        ///     <description>Signifies that the contents are stored in an icon file, such as .ico.</description>
        ///   </item>
        ///   <item>
        ///     <term>Bitmap</term>
        ///     <description>Signifies that the contents are stored in a bitmap file, such as .png.</description>
        ///   </item>
        ///   <item>
        ///     <term>Byte[]</term>
        ///     <description>Signifies that the contents are stored as a binary stream, such as a .dat file.</description>
        ///   </item>
        /// </list>
        /// </para>
        /// </remarks>
        public abstract Type StorageType { get; }

        /// <summary>
        /// Gets the runtime type of the data provided by the asset as a <see cref="Type"/>
        /// </summary>
        /// <returns>A <see cref="Type"/> that represents the runtime type of the asset content.</returns>
        /// <remarks>
        /// <para>
        /// This property is used to map the data provided by the test asset in the runtime code that gets produced.
        /// </para>
        /// <para>
        /// Typically, this type should be one of:
        /// <list type="bullet">
        ///   <item>
        ///     <term><see cref="String"/></term>
        ///     <description>Signifies that the contents are presented as text.</description>
        ///   </item>
        ///   <item>
        ///     <term><see cref="Icon"/></term>
        ///     <description>Signifies that the contents are stored as an icon, such as ico.</description>
        ///   </item>
        ///   <item>
        ///     <term><see cref="Bitmap"/></term>
        ///     <description>Signifies that the contents are presented as a bitmap, such as png.</description>
        ///   </item>
        ///   <item>
        ///     <term>Byte[]</term>
        ///     <description>Signifies that the contents are presented as a binary stream, such as a dat file.</description>
        ///   </item>
        /// </list>
        /// </para>
        /// </remarks>
        public abstract Type RuntimeType { get; }

        /// <summary>
        /// Reads the asset content from a stream
        /// </summary>
        /// <param name="stream">The <see cref="Stream"/> to read from.</param>
        protected abstract void ReadAssetContent(Stream stream);

        /// <summary>
        /// Writes the asset content to a stream
        /// </summary>
        /// <param name="stream">The <see cref="Stream"/> to write to.</param>
        protected abstract void WriteAssetContent(Stream stream);

        /// <summary>
        /// Reads the meta data from the designated XElement that's stored in the file.
        /// </summary>
        /// <param name="element">The <see cref="XElement"/> to read the meta data from.</param>
        protected abstract void ReadAssetMetadata(XElement element);

        /// <summary>
        /// Writes the meta data to a designated XElement that is stored in the file.
        /// </summary>
        /// <param name="element">The <see cref="XElement"/> to write the meta data to.</param>
        protected abstract void WriteAssetMetadata(XElement element);

        /// <summary>Gets the parameterizable property names for the test asset</summary>
        /// <value>An <see cref="IEnumerable{T}"/> of <see cref="String"/> items.</value>
        public abstract IEnumerable<String> ParameterizablePropertyNames { get; }

        /// <summary>
        /// Validate the content of the asset
        /// </summary>
        /// <param name="parameterProvider">The <see cref="IParameterProvider"/> instance</param>
        protected abstract IValidationResult Validate(IParameterProvider parameterProvider);

        /// <summary>
        /// Converts an expression from the storage type to the runtime type.
        /// </summary>
        /// <param name="storageRetriever">The code expression for retrieving the data from the storage container in code.  E.g. a resource file.</param>
        /// <returns>A <see cref="CodeExpression"/> that represents the conversion from the storage type to the runtime type.</returns>
        protected abstract CodeExpression ConvertFromStorageType(CodeExpression storageRetriever);

        #region Content File Support

        /// <summary>
        /// Gets the asset package element to write.
        /// </summary>
        /// <returns>A <see cref="XElement"/> that represents the metadata for an asset in the content package file.</returns>
        /// <remarks>This XElement is used to stored metadata (such as the testing resource), with the actual asset, which is stored in the content.  This way, we know the type of asset.</remarks>
        public XElement ToXElement()
        {
            // The type id is written first, so a reader can choose the concrete asset type before
            // the subclass reads its own metadata.
            var retElement = new XElement(AssetElementName,
                                          XAttributeProducers.ToXAttribute(UniqueTypeId, "uniqueTypeId"),
                                          XAttributeProducers.ToXAttribute(AssetGroupId, AssetGroupIdAttributeName));
            AddToXElement(retElement);
            // Subclass metadata is written after the common attributes, in the same order
            // FromXElement reads them back.
            WriteAssetMetadata(retElement);
            return retElement;
        }
        /// <summary>
        /// Reads data from the passed <see cref="XElement"/>
        /// </summary>
        /// <param name="element"><see cref="XElement"/>Element to read data from</param>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "uniqueId", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "TestAsset", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "uniqueTypeId", Justification = "Is correct.")]
        public void FromXElement(XElement element)
        {
            ReadFromXElement(element);
            ReadAssetMetadata(element);
            // Metadata alone does not bring the content, so the owning collection must still load
            // it from the source.
            IsContentLoaded = false;
        }

        /// <summary>
        /// Gets the <see cref="TestObjectType"/> for the object.
        /// </summary>
        /// <value>The <see cref="TestObjectType"/>.</value>
        public sealed override TestObjectType TestObjectType => TestObjectType.Asset;

        /// <summary>
        /// Gets the name of the component type, which is the display string shown in the editor.
        /// </summary>
        public sealed override string ComponentTypeName => Strings.TestAsset_ComponentTypeName_Asset;

        #endregion

        #endregion

        /// <summary>
        /// Shows the asset name wherever the asset is turned into a string.
        /// </summary>
        public override String ToString() => Name;
    }
}
