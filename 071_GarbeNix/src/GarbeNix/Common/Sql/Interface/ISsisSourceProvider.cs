using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Sql.Interface
{
    /// <summary>
    /// Defines the information and retrieval methods an instance of the DtsSourceProvider should provide.
    /// </summary>
    public interface ISsisSourceProvider
    {
        /// <summary>
        /// Returns the listing of SSIS source versions which are valid for this particular source.
        /// </summary>
        IList<SqlServerVersion> AllowedVersions { get; }

        /// <summary>
        /// Returns an anonymous delegate or method which will invoke the edit filter UI for the specified component.
        /// </summary>
        Action EditFilter { get; }

        /// <summary>
        /// Returns true if the containing host user interface should offer to connect to a SSIS Catalog.
        /// </summary>
        bool IsCatalogAvailable { get; }

        /// <summary>
        /// Defines a set of packages for which decryption is necessary when attempting to open the source.
        /// </summary>
        ISet<string> PackagesToCheckProtectionLevel { get; }

        /// <summary>
        /// Returns true if the containing object should encrypt all password fields, or false otherwise.
        /// </summary>
        bool RequiresEncryptSensitivePasswords { get; }

        ///<summary>
        /// Assigns the proper <see cref="SqlServerVersion" /> strong-type object to the referenced <paramref name="fileSystemObject" />.
        ///</summary>
        ///<param name="fileSystemObject">The <see cref="FileSystemObject" /> to check for proper SqlServerVersion assignment</param>
        ///<param name="assignProtectionLevels">
        ///A Boolean value representing whether or not to assign package protection level formatted names via <see cref="FileSystemObject.FormattedName" />.
        ///True if the protection levels are to be applied, false otherwise.
        ///</param>
        void AssignSqlServerVersion(FileSystemObject fileSystemObject, bool assignProtectionLevels);

        /// <summary>
        /// Returns the validation state of the password of the requested <see cref="FileSystemObject" />.
        /// </summary>
        /// <param name="fileSystemObject">The <see cref="FileSystemObject" /> on which to check the password validation state. </param>
        PasswordValidationState CheckPasswordFor(FileSystemObject fileSystemObject);

        /// <summary>
        /// Retrieves an object of the underlying source provider type which has the specified path.
        /// </summary>
        /// <param name="project">The Ssis project to search.</param>
        /// <param name="dtsObject">The object from which to navigate to the requested object.</param>
        /// <param name="objectPath">The path to the object to attempt to retrieve.</param>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "object", Justification = "Is appropriate.")]
        object GetObject(object project, object dtsObject, string objectPath);

        ///<summary>
        ///Retrieves the value of a property of the specified object.
        ///</summary>
        ///<param name="project">The Ssis project to search.</param>
        ///<param name="dtsObject">The object from which to navigate to the requested property.</param>
        ///<param name="propertyPath">The name and path of the property in the specified object.</param>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "object", Justification = "Is appropriate.")]
        object GetProperty(object project, object dtsObject, string propertyPath);

        /// <summary>
        /// Loads a collection of <see cref="string" /> representing the names of every object in a Ssis Catalog instance.
        /// </summary>
        /// <param name="connectionString">A database connection string to the catalog to check.</param>
        IEnumerable<string> LoadCatalogItems(string connectionString);

        /// <summary>
        /// Retrieves the specified file object system children; typically this method is used to load SSIS package entities from various sources.
        /// </summary>
        /// <param name="fileSystemObject">The <see cref="FileSystemObject" /> who's children are to be loaded.</param>
        void LoadChildren(FileSystemObject fileSystemObject);

        /// <summary>
        /// Retrieves the specified file object system children very quickly; the caveat being the resulting <see cref="FileSystemObject.FileContents" /> not being populated.
        /// </summary>
        /// <param name="fileSystemObject">The <see cref="FileSystemObject" /> who's children are to be loaded.</param>
        void LoadChildrenWithVersionAndProtectionLevel(FileSystemObject fileSystemObject);

        /// <summary>
        /// Loads the DtsPackage object from file system object.
        /// </summary>
        /// <param name="fileSystemObject"> The <see cref="FileSystemObject" /> who's file/entity object this method will attempt to retrieve a DtsPackage for.</param>
        object LoadPackage(FileSystemObject fileSystemObject);

        /// <summary>
        /// Loads the DtsPackage object from file system object.
        /// </summary>
        /// <param name="fileSystemObject"> The <see cref="FileSystemObject" /> who's file/entity object this method will attempt to retrieve a DtsPackage for.</param>
        /// <param name="associatedProject">A buffer to receive the parent project object, or null.</param>
        [SuppressMessage("Microsoft.Design", "CA1007:UseGenericsWhereAppropriate", Justification = "The users of this interface most likely won't have a reference to the type, they just need to pass the object along.")]
        object LoadPackage(FileSystemObject fileSystemObject, out object associatedProject);

        /// <summary>
        /// Sets the the specified path of the requested value with the provided value.
        /// </summary>
        /// <param name="project">The project to search.</param>
        /// <param name="dtsObject">The object from which to navigate in setting the specified property.</param>
        /// <param name="propertyPath">The name and path of the property in the specified object.</param>
        /// <param name="value"> The new value to set to the property.</param>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "object", Justification = "Is appropriate.")]
        void SetProperty(object project, object dtsObject, string propertyPath, object value);
    }
}
