namespace GarbeNix.LegiTest.Ssis
{
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.Globalization;
    using Contracts.Generation;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.Common.Enums;

    /// <summary>
    /// Used to provide package information to SSIS actions.
    /// </summary>
    public class PackageHolder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PackageHolder"/> class.
        /// </summary>
        /// <param name="package">The package instance.</param>
        /// <param name="project">The project instance.</param>
        /// <param name="packageVersion">The package version.</param>
        public PackageHolder(object package, object project, SqlServerVersion packageVersion)
        {
            this.Package = package;
            this.PackageVersion = packageVersion;
            this.Project = project;
        }

        /// <summary>
        /// Gets the instance of the package.
        /// </summary>
        /// <value>
        /// The instance of the package.
        /// </value>
        public object Package { get; private set; }

        /// <summary>
        /// Gets the project.
        /// </summary>
        /// <value>
        /// The project.
        /// </value>
        public object Project { get; private set; }

        /// <summary>
        /// Gets the Sql Server supported package version.
        /// </summary>
        /// <value>
        /// The package version.
        /// </value>
        public SqlServerVersion PackageVersion { get; }

        /// <summary>
        /// Gets the appropriate action provider for this instance.
        /// </summary>
        /// <returns>Instance of <see cref="ISsisActionProvider"/></returns>
        public ISsisActionProvider GetActionProvider()
        {
            // The factory can return null for an unsupported version (Load checks for this). This
            // method returns that null without throwing.
            return ActionProviderFactory.GetActionProvider(PackageVersion);
        }

        /// <summary>
        /// Helper method for generation of loading of the package holder and acquisition of the action provider.
        /// </summary>
        /// <param name="context">The generation context.</param>
        /// <param name="packageResourceKeyName">Name of the package resource key.</param>
        /// <param name="packageVariableName">Name of the package variable.</param>
        /// <param name="actionProviderVariableName">Name of the action provider variable.</param>
        public static IEnumerable<CodeStatement> GetResourceWithActionProvider(IGenerationContext context, string packageResourceKeyName, string packageVariableName, string actionProviderVariableName)
        {
            // Order matters: the second statement reads the variable the first one declares. With
            // names "pkg" and "ap", the generated code declares pkg as a PackageHolder from the
            // resource, then declares ap as pkg.GetActionProvider().
            yield return context.TestResources.GetAsType(packageResourceKeyName, typeof(PackageHolder), packageVariableName);        
            yield return new CodeVariableDeclarationStatement(typeof(ISsisActionProvider), actionProviderVariableName, new CodeMethodInvokeExpression(new CodeVariableReferenceExpression(packageVariableName), "GetActionProvider"));
        }

        /// <summary>
        /// Creates a package holder instance to be used for SSIS actions.
        /// </summary>
        /// <param name="packageReference">The package reference.</param>
        /// <returns><see cref="PackageHolder">The package and associated project.</see></returns>
        /// <exception cref="System.ArgumentNullException">packageReference is null</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if no action provider supports the specified Sql Server version</exception>
        public static PackageHolder Load(FileSystemObject packageReference)
        {
            // Load is not an iterator, so a null reference throws immediately at the call.
            if (packageReference == null)
            {
                throw new ArgumentNullException("packageReference");
            }

            // The provider is chosen from the reference's own SqlServerVersion, and that provider
            // then builds the holder.
            var actionFactory = ActionProviderFactory.GetActionProvider(packageReference.SqlServerVersion);
            if (actionFactory == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Could not find action provider for Sql Server version '{0}'", packageReference.SqlServerVersion));
            }

            return actionFactory.Load(packageReference);
        }
    }
}
