/*
 * Abstract base for SSIS package reference assets. It holds the selected package location, a byte
 * snapshot of the package structure and the UTC time of the last refresh, and saves and loads both
 * through the asset's XML metadata. ReadPackageMetadata and ReadConnections pass the package to
 * the action provider through GetPackage, which applies suite parameter values to a copy of the
 * location. Validate reports a missing package or a version mismatch and rebuilds the quick-fix
 * list with a migration to each other version's asset type that has a registered gatherer. A quick
 * fix runs MigratePackageReference, which swaps this asset in its container for a new asset of the
 * target type that keeps the same UniqueId and settings.
 */
namespace GarbeNix.LegiTest.Ssis
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Xml.Linq;

    using CarbonFramework;
    using Common.Enums;
    using Common.Helper;
    using Common.Wrappers;
    using LegiTest.Contracts.Core;
    using LegiTest.Core;
    using LegiTest.Core.Composition;
    using LegiTest.Core.Elements;
    using LegiTest.Core.Helper;
    using LegiTest.Core.Properties;
    using LegiTest.Core.Schema;
    using UI.Sql.Enums;

    /// <summary>
    /// Each subclass supplies its default name, its own type id and an action provider, while all
    /// of them share AssetGroupTypeId as their group.
    /// </summary>
    public abstract class PackageReferenceAsset : SsisReferenceAsset, IPackageStructureProvider, IConnectionProvider
    {
        /// <summary>
        /// Group id passed to the base constructor by every package reference asset, whatever its
        /// version.
        /// </summary>
        public static readonly Guid AssetGroupTypeId = new Guid("86C8E739-9C25-47E8-8C2C-2B4BEA68AB56");
        /// <summary>
        /// One type id per SSIS version. Validate compares UniqueTypeId against these to pick which
        /// migrations to offer, and MigratePackageReference passes one of them to
        /// ElementManager.CreateAsset.
        /// </summary>
        public static readonly Guid Ssis2008PackageReferenceAssetUniqueId = new Guid("DB0DB416-84B0-4408-A900-0AABC09A21BC");
        public static readonly Guid Ssis2012PackageReferenceAssetUniqueId = new Guid("5C37FD13-7046-4242-BB10-6A5F1A8AA554");
        public static readonly Guid Ssis2014PackageReferenceAssetUniqueId = new Guid("FCC6D07D-4C5C-4B00-A08D-C82A0DA36781");
        public static readonly Guid Ssis2016PackageReferenceAssetUniqueId = new Guid("26E81368-4878-41E7-9E87-989F43655F92");
        public static readonly Guid Ssis2017PackageReferenceAssetUniqueId = new Guid("6C5ACA7F-E4AC-4C90-B9A6-2B4882ED1005");

        /// <summary>
        /// Raw form of Structure, written to and read from metadata as base64. Null means no
        /// structure has been read or loaded yet.
        /// </summary>
        private byte[] _structureStore;

        protected PackageReferenceAsset(string defaultName, Guid uniqueAssetTypeId, ISsisActionProvider actionProvider)
            : base(defaultName, uniqueAssetTypeId, AssetGroupTypeId, actionProvider)
        {
        }

        /// <summary>
        /// The getter builds an SsisItem from the stored bytes on every read, and the private
        /// setter stores value.ToArray(), so callers get the structure only through these
        /// conversions. Assigning null clears the store.
        /// </summary>
        public SsisItem Structure
        {
            get { return _structureStore != null ? SsisItem.FromArray(_structureStore) : null; } 
            private set { _structureStore = value == null ? null : value.ToArray(); }
        }

        /// <summary>
        /// Set to DateTime.UtcNow by both ReadPackageMetadata overloads and restored from metadata;
        /// null until one of these happens.
        /// </summary>
        public DateTime? LastRefreshed { get; private set; }

        /// <summary>
        /// Uses the parameterless overload, so nothing is read and LastRefreshed is left unchanged
        /// when Location is null.
        /// </summary>
        public void RefreshMetadata()
        {
            ReadPackageMetadata();
        }

        /// <summary>
        /// The base data is read first, then the optional Structure child and the LastRefreshed
        /// attribute.
        /// </summary>
        protected override void ReadAssetMetadata(XElement element)
        {
            if (element == null) throw new ArgumentNullException("element");
            base.ReadAssetMetadata(element);
            // If there is no Structure element, _structureStore keeps its current value and is not
            // cleared. Text that is not valid base64 makes Convert.FromBase64String throw a
            // FormatException.
            var structure = element.Elements("Structure").FirstOrDefault();
            if (structure != null)
                _structureStore = Convert.FromBase64String(structure.Value);
            element.ParseChildAttribute("LastRefreshed", XAttributeParsers.DateTime(x => LastRefreshed = x));
        }

        /// <summary>
        /// Mirrors ReadAssetMetadata: the Structure element and the LastRefreshed attribute are
        /// written only when set, so a later read leaves them absent.
        /// </summary>
        protected override void WriteAssetMetadata(XElement element)
        {
            base.WriteAssetMetadata(element);
            if (_structureStore != null)
                element.Add(new XElement("Structure", Convert.ToBase64String(_structureStore)));
            if (LastRefreshed != null)
                element.Add(new XAttribute("LastRefreshed", LastRefreshed.Value));
        }

        /// <summary>
        /// Errors and quick fixes are produced inside the ValidationResultFactory callback. Errors
        /// go into the result, and quick fixes are stored in the asset's QuickFixes collection.
        /// </summary>
        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
                {
                    var packageObject = Location;
                    // With no location there is nothing to check, so the callback adds one error
                    // and returns before QuickFixes.Clear. Any quick fixes from an earlier run
                    // stay in place.
                    if (packageObject == null)
                    {
                        errors.Add(Strings.PackageReferenceAsset_Validate_No_package_selected);
                        return;
                    }
                    // Unknown and password-encrypted versions are not checked against the provider version, so
                    // packages whose version could not be read always pass this
                    // test.
                    if (packageObject.SqlServerVersion != SqlServerVersion.Unknown
                             && packageObject.SqlServerVersion != SqlServerVersion.UnknownDueToPasswordEncryption
                             && packageObject.SqlServerVersion != ActionProvider.Version)
                        errors.Add(Strings.PackageReferenceAsset_Validate_The_selected_package_is_not_from_the_correct_version_of_SQL_Server_);

                    // Each gatherer is used only as a presence test: a non-null result means that
                    // version's asset type is available as a migration target.
                    var gatherer2008 = ElementManager.GetAssetGatherer(Ssis2008PackageReferenceAssetUniqueId);
                    var gatherer2012 = ElementManager.GetAssetGatherer(Ssis2012PackageReferenceAssetUniqueId);
                    var gatherer2014 = ElementManager.GetAssetGatherer(Ssis2014PackageReferenceAssetUniqueId);
                    var gatherer2016 = ElementManager.GetAssetGatherer(Ssis2016PackageReferenceAssetUniqueId);
                    var gatherer2017 = ElementManager.GetAssetGatherer(Ssis2017PackageReferenceAssetUniqueId);

                    // Cleared before the list is rebuilt so repeated validation does not pile up
                    // duplicate fixes.
                    QuickFixes.Clear();
                    // The 2008 asset is offered upgrades only, one for each available later
                    // version.
                    if (UniqueTypeId.Equals(Ssis2008PackageReferenceAssetUniqueId))
                    {
                        if (gatherer2012 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2012", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2012_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2012PackageReferenceAssetUniqueId)));

                        if (gatherer2014 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2014", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2014_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2014PackageReferenceAssetUniqueId)));

                        if (gatherer2016 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2016", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2016_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2016PackageReferenceAssetUniqueId)));

                        if (gatherer2017 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2017", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2017_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2017PackageReferenceAssetUniqueId)));
                    }
                    else if (UniqueTypeId.Equals(Ssis2012PackageReferenceAssetUniqueId))
                    {
                        // A catalog-sourced reference is never offered a move to 2008, which
                        // matches the exception MigratePackageReference throws for that case.
                        if (gatherer2008 != null && Source != SsisLocationType.Catalog)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2008", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2008_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2008PackageReferenceAssetUniqueId)));

                        if (gatherer2014 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2014", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2014_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2014PackageReferenceAssetUniqueId)));

                        if (gatherer2016 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2016", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2016_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2016PackageReferenceAssetUniqueId)));

                        if (gatherer2017 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2017", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2017_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2017PackageReferenceAssetUniqueId)));
                    }
                    else if (UniqueTypeId.Equals(Ssis2014PackageReferenceAssetUniqueId))
                    {
                        // Example: a catalog-sourced 2014 asset with all five gatherers registered
                        // gets three fixes here (2012, 2016 and 2017), because 2008 is excluded by
                        // the catalog test.
                        if (gatherer2008 != null && Source != SsisLocationType.Catalog)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2008", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2008_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2008PackageReferenceAssetUniqueId)));

                        if (gatherer2012 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2012", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2012_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2012PackageReferenceAssetUniqueId)));

                        if (gatherer2016 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2016", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2016_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2016PackageReferenceAssetUniqueId)));

                        if (gatherer2017 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2017", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2017_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2017PackageReferenceAssetUniqueId)));
                    }
                    // UniqueTypeId equals at most one of the five ids, so only one of these blocks
                    // adds fixes.
                    if (UniqueTypeId.Equals(Ssis2016PackageReferenceAssetUniqueId))
                    {
                        if (gatherer2008 != null && Source != SsisLocationType.Catalog)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2008", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2008_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2008PackageReferenceAssetUniqueId)));

                        if (gatherer2012 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2012", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2012_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2012PackageReferenceAssetUniqueId)));

                        if (gatherer2014 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2014", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2014_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2014PackageReferenceAssetUniqueId)));

                        if (gatherer2017 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2017", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Upgrade_to_SSIS_2017_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2017PackageReferenceAssetUniqueId)));
                    }
                    if (UniqueTypeId.Equals(Ssis2017PackageReferenceAssetUniqueId))
                    {
                        // Same rule as the other blocks: every older or newer version with a
                        // gatherer is offered, except 2008 when Source is Catalog.
                        if (gatherer2008 != null && Source != SsisLocationType.Catalog)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2008", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2008_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2008PackageReferenceAssetUniqueId)));

                        if (gatherer2012 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2012", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2012_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2012PackageReferenceAssetUniqueId)));

                        if (gatherer2014 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2014", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2014_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2014PackageReferenceAssetUniqueId)));

                        if (gatherer2016 != null)
                            QuickFixes.Add(new QuickFix("Migrate package reference asset to 2016", Strings.PackageReferenceAsset_Validate_Other_package_reference_versions_are_available,
                                           Strings.PackageReferenceAsset_Validate_Downgrade_to_SSIS_2016_Package_Reference_Asset,
                                           () => MigratePackageReference(Ssis2016PackageReferenceAssetUniqueId)));
                    }
                });
        }

        /// <summary>
        /// Reads directly from the given object, without the parameter values that GetPackage
        /// applies, and stamps the refresh time in UTC.
        /// </summary>
        public void ReadPackageMetadata(ICarbonObject packageObject)
        {
            Structure = ActionProvider.ReadMetadata(packageObject);
            LastRefreshed = DateTime.UtcNow;
        }

        /// <summary>
        /// Does nothing when Location is null. Otherwise it reads from the parameter-resolved
        /// package that GetPackage returns.
        /// </summary>
        public void ReadPackageMetadata()
        {
            if (Location != null)
            {
                Structure = ActionProvider.ReadMetadata(GetPackage());
                LastRefreshed = DateTime.UtcNow;
            }
        }

        /// <summary>
        /// Returns Location itself when the asset has no effective owning suite or the suite gives
        /// no parameter provider. Otherwise it returns a clone whose OriginalSource,
        /// ConnectionString and FullPath come from the parameter provider, looked up under this
        /// asset's UniqueId. Callers reach it only after checking that Location is non-null.
        /// </summary>
        private FileSystemObject GetPackage()
        {
            var packageObject = Location;
            var owningSuite = this.EffectiveOwningSuite();
            if (owningSuite == null)
                return packageObject;

            var parameterProvider = owningSuite.CreateParameterProvider(this.EffectiveOwningTest());
            if (parameterProvider == null)
                return packageObject;

            // Parameter values are set on the result of ImmediateMemberClone rather than on
            // Location, so the stored location is not the object being changed.
            packageObject = packageObject.ImmediateMemberClone();
            // The OriginalSource lookup uses the OriginalItemPath property name and also passes
            // Location.OriginalSource.
            packageObject.OriginalSource = parameterProvider.GetTypedParameter(UniqueId,
                                                                                   PropertyHelper.GetPropertyName(() => this.OriginalItemPath),
                                                                                   Location.OriginalSource);
            packageObject.ConnectionString = parameterProvider.GetTypedParameter(UniqueId, () => ConnectionString);
            // The lambda reads FullPath from the clone, which at this point still holds the value
            // copied from Location.
            packageObject.FullPath = parameterProvider.GetTypedParameter(UniqueId, () => packageObject.FullPath);

            return packageObject;
        }

        /// <summary>
        /// Uses the same parameter-resolved package as ReadPackageMetadata and yields an empty
        /// sequence when no location is set.
        /// </summary>
        public IEnumerable<IConnection> ReadConnections()
        {
            return (Location != null)
                ? ActionProvider.ReadConnectionStrings(GetPackage())
                : Enumerable.Empty<IConnection>();
        }

        /// <summary>
        /// All checks run before the container is changed, so each exception leaves the asset in
        /// place: a catalog reference bound for 2008, a missing container, or a type id for which
        /// CreateAsset returns no PackageReferenceAsset.
        /// </summary>
        private void MigratePackageReference(Guid packageReferenceTypeUniqueId)
        {
            if (packageReferenceTypeUniqueId == Ssis2008PackageReferenceAssetUniqueId &&
                Source == SsisLocationType.Catalog)
            {
                throw new InvalidOperationException(Strings.PackageReferenceAsset_MigratePackageReference_Cannot_migrate_catalog_references_to_2008);
            }

            // The container is reached through OwningCollection, so an asset that belongs to no
            // collection cannot be migrated.
            var container = OwningCollection != null ? OwningCollection.OwningContainer : null;
            if (container == null)
                throw new InvalidOperationException(Strings.PackageReferenceAsset_MigratePackageReference_Unable_to_locate_asset_container);
            // Despite its name, ssis2008Asset holds the new asset of whichever version was
            // requested. The "as" cast yields null when the created asset is not a
            // PackageReferenceAsset.
            var ssis2008Asset = ElementManager.CreateAsset(packageReferenceTypeUniqueId) as PackageReferenceAsset;
            if (ssis2008Asset == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture,
                                                                  Strings.PackageReferenceAsset_MigratePackageReference_Unable_to_create_package_reference_asset_with_id___0__,
                                                                  packageReferenceTypeUniqueId));
            }

            // This asset is removed before the replacement is added, so the container never holds
            // both at once even though they share a UniqueId.
            container.Assets.Remove(this);

            // Keeping the UniqueId means parameter values keyed by it in GetPackage still apply to
            // the new asset. Structure and LastRefreshed are not copied, so the new asset has none
            // until its metadata is read again.
            ssis2008Asset.UniqueId = UniqueId;
            ssis2008Asset.Source = Source;
            ssis2008Asset.OriginalItemPath = OriginalItemPath;
            ssis2008Asset.ConnectionString = ConnectionString;
            // The new asset gets its own clone of the location rather than a reference to this
            // asset's Location object.
            ssis2008Asset.Location = Location == null ? null : Location.ImmediateMemberClone();
            ssis2008Asset.IsEnabled = IsEnabled;
            ssis2008Asset.Name = Name;

            container.Assets.Add(ssis2008Asset);
        }
    }
}
