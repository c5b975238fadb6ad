using System;
using System.Reflection;

using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.CodeGeneration
{
    /// <summary>
    /// Describes a referenced assembly
    /// </summary>
    public class ReferencedAssembly : IReferencedAssembly
    {
        #region private Fields


        /// <summary>
        /// The name of the referened assembly
        /// </summary>
        /// <remarks>
        /// This is the full name minus the version and public key token
        /// </remarks>
        private string _name;

        /// <summary>
        /// The full name of the referenced assembly
        /// </summary>
        /// <remarks>
        /// This is the full name without the public key token
        /// </remarks>
        private string _fullName;
        /// <summary>
        /// The referenced assembly version
        /// </summary>
        private Version _version;
        /// <summary>
        /// The path to the referenced assembly
        /// </summary>
        private string _location;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ReferencedAssembly"/> class.
        /// </summary>
        /// <param name="assembly">The assembly being referenced.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when <paramref name="assembly"/> is null.</exception>
        public ReferencedAssembly(Assembly assembly)
        {
            // The null check has to come first, because every line after it reads from the
            // assembly.
            if (assembly == null) throw new ArgumentNullException("assembly");

            // Name is only the simple name from the AssemblyName, so Version and FullName keep the
            // identity details that Name leaves out.
            Name = assembly.GetName().Name;
            // FullName is taken unchanged from Assembly.FullName, so it can still contain the
            // version, culture and public key token.
            FullName = assembly.FullName;
            Version = assembly.GetName().Version;
            // Location may be empty for an assembly loaded from bytes, and this constructor,
            // unlike the other one, accepts that.
            Location = assembly.Location;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ReferencedAssembly"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="fullName">The full name.</param>
        /// <param name="version">The version.</param>
        /// <param name="location">The location.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when <paramref name="name"/> is null.</exception>
        /// <exception cref="System.ArgumentNullException">Thrown when <paramref name="fullName"/> is null.</exception>
        /// <exception cref="System.ArgumentNullException">Thrown when <paramref name="version"/> is null.</exception>
        /// <exception cref="System.ArgumentNullException">Thrown when <paramref name="location"/> is null.</exception>
        public ReferencedAssembly(
            string name, 
            string fullName, 
            Version version, 
            string location
            )
        {
            // IsNullOrEmpty also rejects an empty string, but an empty argument still raises
            // ArgumentNullException rather than ArgumentException.
            if (string.IsNullOrEmpty(name)) throw new ArgumentNullException("name");
            if (string.IsNullOrEmpty(fullName)) throw new ArgumentNullException("fullName");
            // Version has no empty form, so a null check is enough here.
            if (version == null) throw new ArgumentNullException("version");
            if (string.IsNullOrEmpty(location)) throw new ArgumentNullException("location");

            // Assignment happens only after all four checks pass, so a failed check never leaves a
            // partly filled instance.
            Name = name;
            FullName = fullName;
            Version = version;
            Location = location;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the The name of the referenced assembly.
        /// </summary>
        /// <value>The name of the assembly and not the full name</value>
        public string Name
        {
            get { return _name; }
            // The setters are private, so the values fixed in a constructor cannot change
            // afterwards.
            private set { _name = value; }
        }

        /// <summary>
        /// Gets the full name of the reference assembly.
        /// </summary>
        /// <value>
        /// The full name, except the public key token
        /// </value>
        public string FullName
        {
            get { return _fullName; }
            private set { _fullName = value; }
        }

        /// <summary>
        /// Gets the version of the reference assembly.
        /// </summary>
        /// <value>
        /// The version.
        /// </value>
        public Version Version
        {
            get { return _version; }
            private set { _version = value; }
        }

        /// <summary>
        /// Gets the location of the referenced assembly.
        /// </summary>
        /// <value>
        /// The location.
        /// </value>
        public string Location
        {
            get { return _location; }
            private set { _location = value; }
        }

        #endregion
    }
}
