/*
 * Shows a WPF package-selection dialog and returns the items the user picked, optionally after
 * asking for package passwords. ShowDialog builds the list of package locations, subscribes to
 * SelectedItemsPostedMessage under the dialog's view-model id, posts the locations and then runs
 * the dialog modally. SelectedItemsChanged rebuilds the shared _selectedItems list from each
 * message. DialogOnClosing reads that list and cancels an OK close when nothing is selected or an
 * item's version is not allowed. After OK, children are loaded and packages are grouped by version
 * and scanned for password protection; a password view appears when any of them still lack a
 * password.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Interop;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.Views;

namespace GarbeNix.UI.Sql.Dialog
{
    public class SelectSsisPackagesDialogWrapper
    {
        /// <summary>
        /// Shared by SelectedItemsChanged, DialogOnClosing and ShowDialog. It is cleared and
        /// refilled rather than replaced, so the non-hierarchical result of ShowDialog is this same
        /// list instance.
        /// </summary>
        private readonly List<FileSystemObject> _selectedItems = new List<FileSystemObject>();
        private readonly IEnumerable<PackageLocation> _allowedPackageLocations;
        /// <summary>
        /// An empty sequence means no version restriction: both version alerts are skipped and
        /// newly selected items get Unknown as their default version.
        /// </summary>
        private readonly IEnumerable<SqlServerVersion> _allowedVersions;

        /// <summary>
        /// Allows any version and the default locations, with password checking on.
        /// </summary>
        public SelectSsisPackagesDialogWrapper()
            : this(Enumerable.Empty<SqlServerVersion>(), Enumerable.Empty<PackageLocation>(), true)
        {
        }

        public SelectSsisPackagesDialogWrapper(IEnumerable<PackageLocation> packageLocations, bool isCheckForPasswords)
            : this(Enumerable.Empty<SqlServerVersion>(), packageLocations, isCheckForPasswords)
        {
        }

        public SelectSsisPackagesDialogWrapper(SqlServerVersion allowedVersion)
            : this(new List<SqlServerVersion> { allowedVersion }, Enumerable.Empty<PackageLocation>(), true)
        {
        }

        public SelectSsisPackagesDialogWrapper(SqlServerVersion allowedVersion, IEnumerable<PackageLocation> packageLocations, bool isCheckForPasswords)
            : this(new List<SqlServerVersion> { allowedVersion }, packageLocations, isCheckForPasswords)
        {
        }

        public SelectSsisPackagesDialogWrapper(IEnumerable<SqlServerVersion> allowedVersions)
            : this(allowedVersions, Enumerable.Empty<PackageLocation>(), true)
        {
        }

        public SelectSsisPackagesDialogWrapper(IEnumerable<SqlServerVersion> allowedVersions, IEnumerable<PackageLocation> packageLocations, bool isCheckForPasswords)
        {
            if (allowedVersions == null)
            {
                throw new ArgumentNullException("allowedVersions");
            }

            // AsEnumerable does not copy, so the wrapper sees any later changes the caller makes
            // to the collection it passed in.
            _allowedVersions = allowedVersions.AsEnumerable();
            _allowedPackageLocations = packageLocations.AsEnumerable();
            IsCheckForPasswords = isCheckForPasswords;
        }

        public bool IsCheckForPasswords { get; private set; }

        /// <summary>
        /// The default set is used when the caller gives no locations. A new array is built on each
        /// call, so the ToList in ShowDialog produces a fresh list that Insert can modify.
        /// </summary>
        private static IEnumerable<PackageLocation> AllPackageLocations
        {
            get
            {
                return new[]
                           {
                               PackageLocation.SsisCatalog, PackageLocation.File, PackageLocation.SqlServer,
                               PackageLocation.SsisServer, PackageLocation.SsisSolution
                           };
            }
        }

        /// <summary>
        /// IntPtr.Zero leaves the dialog without a native owner window.
        /// </summary>
        public IList<FileSystemObject> ShowDialog()
        {
            return ShowDialog(IntPtr.Zero, false);
        }

        public IList<FileSystemObject> ShowDialog(bool isHierarchicalSelectionAllowed)
        {
            return ShowDialog(IntPtr.Zero, isHierarchicalSelectionAllowed);
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "TODO: Refactor this.")]
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "TODO: Refactor this.")]
        public IList<FileSystemObject> ShowDialog(IntPtr owner, bool isHierarchicalSelectionAllowed)
        {
            var dialog = new SelectSsisPackagesDialog(isHierarchicalSelectionAllowed);

            var interopHelper = new WindowInteropHelper(dialog);
            // Creates the native handle before the window is shown, so Owner can be set and
            // AssignedHandle receives a real value.
            interopHelper.EnsureHandle();
            if (owner != IntPtr.Zero)
            {
                interopHelper.Owner = owner;
            }

            dialog.AssignedHandle = interopHelper.Handle;
            // Subscribed only for the length of this call and removed once ShowDialog returns.
            dialog.Closing += DialogOnClosing;

            var allowedPackageLocations = _allowedPackageLocations.ToList();
            // CompiledProject is only prepended when the caller gave no locations and at least one
            // allowed version is Sql2012 or later.
            var packageLocations = allowedPackageLocations.Any() ? allowedPackageLocations : AllPackageLocations.ToList();
            if (!allowedPackageLocations.Any())
            {
                // Example: with no locations and allowed versions {Sql2012}, the list becomes
                // CompiledProject followed by the five defaults; with an empty version list it
                // stays at the five defaults.
                if (_allowedVersions.Any(x => (int)x >= (int)SqlServerVersion.Sql2012))
                {
                    packageLocations.Insert(0, PackageLocation.CompiledProject);
                }
            }

            // Registration comes before the modal loop starts so that selection messages sent
            // while the dialog is open reach SelectedItemsChanged. The token limits the messages
            // to this dialog instance.
            Messenger.Default.Register<SelectedItemsPostedMessage>(this, dialog.ViewModelInstanceId, SelectedItemsChanged);
            Messenger.Default.Send(new PackageLocationsPostedMessage(packageLocations), dialog.ViewModelInstanceId);
            var result = dialog.ShowDialog();
            dialog.Closing -= DialogOnClosing;
            // Unregistering stops later messages from changing _selectedItems after the dialog has
            // closed.
            Messenger.Default.Unregister<SelectedItemsPostedMessage>(this, dialog.ViewModelInstanceId, SelectedItemsChanged);
            // A null result, from a close without any result, counts the same as Cancel.
            var isOpOkClicked = result.HasValue && result.Value;

            if (!isOpOkClicked)
            {
                return new List<FileSystemObject>();
            }

            // Takes the first wrapper that reports IsSupported, or null when none does, and the
            // same value is passed to every LoadChildren call.
            var catalogWrapper = SsisCatalogWrapperDetector.SsisCatalogWrappers.FirstOrDefault(wrapper => wrapper.IsSupported);

            var selectedItems = isHierarchicalSelectionAllowed
                                    ? FileSystemHelper.GetAncestorsOnly(_selectedItems).ToList()
                                    : _selectedItems;

            // Each item loads its children using its own version, so the password scan below can
            // walk Children.
            selectedItems.Each(x => PackageHelper.LoadChildren(x, catalogWrapper, x.SqlServerVersion));

            if (!IsCheckForPasswords)
            {
                //don't check if the packages need a password
                return selectedItems;
            }

            //group packages by the SQL package version
            var selectedPackagesGroups = selectedItems.Where(x => x.SqlServerVersion != SqlServerVersion.Unknown).GroupBy(x => x.SqlServerVersion);
            var packagesRequiringPasswords = new List<FileSystemObject>();
            foreach (var packageGroup in selectedPackagesGroups)
            {
                // Each group key is a known version; the scan also includes descendants whose
                // version is Unknown.
                var passwordsRequired = GetPackagesRequiringPasswords(packageGroup, packageGroup.Key);
                if (passwordsRequired != null)
                {
                    packagesRequiringPasswords.AddRange(passwordsRequired);
                }
            }

            // The view appears only if some package has an empty password. If every package
            // already has one, isOpOkClicked stays true and the selection is returned without
            // ancestor links.
            if (packagesRequiringPasswords.Any(x => string.IsNullOrEmpty(x.Password)))
            {
                var passwordView = new PackagesPasswordView(packagesRequiringPasswords.Where(x => string.IsNullOrEmpty(x.Password)), _allowedVersions);
                // Closing the password view without a result counts as Cancel, and the method then
                // returns an empty list.
                isOpOkClicked = passwordView.ShowDialog() ?? false;
                if (isOpOkClicked)
                {
                    // Packages that are themselves selected need no link. Other packages, found by
                    // descending into containers, are attached to a selected ancestor, including
                    // those that already had a password.
                    foreach (var packageRequiringPassword in packagesRequiringPasswords.Where(packageRequiringPassword => !selectedItems.Contains(packageRequiringPassword)))
                    {
                        //add package to a selected ancestor for future encrypt/decrypt password operations
                        AddPackageToAncestor(packageRequiringPassword, selectedItems);
                    }
                }
            }

            return isOpOkClicked ? selectedItems : new List<FileSystemObject>();
        }

        /// <summary>
        /// Walks up the Parent chain and attaches the package to the nearest ancestor that is in
        /// selectedItems. If no ancestor is selected, nothing is added.
        /// </summary>
        private static void AddPackageToAncestor(FileSystemObject packageRequiringPassword, ICollection<FileSystemObject> selectedItems)
        {
            for (var ancestor = packageRequiringPassword.Parent; ancestor != null; ancestor = ancestor.Parent)
            {
                if (!selectedItems.Contains(ancestor))
                {
                    continue;
                }

                //found an ancestor which was selected
                ancestor.DescendantsRequiringPasswords.Add(packageRequiringPassword);
                break;
            }
        }

        /// <summary>
        /// Recursively flattens container nodes (catalog, folder, file, solution, project) into
        /// their leaf descendants, and returns any other type as itself. A folder that holds a
        /// project with two packages yields those two packages; a container with no children yields
        /// nothing.
        /// </summary>
        private static IEnumerable<FileSystemObject> GetPackagesFromParent(FileSystemObject fileSystemObject)
        {
            switch (fileSystemObject.SsisLocationType)
            {
                case FileSystemObjectType.SsisCatalog:
                case FileSystemObjectType.Folder:
                case FileSystemObjectType.File:
                case FileSystemObjectType.SsisSolution:
                case FileSystemObjectType.SsisProject:
                    return fileSystemObject.Children.SelectMany(GetPackagesFromParent);
                default:
                    return new[] { fileSystemObject };
            }
        }

        private static IEnumerable<FileSystemObject> GetPackagesRequiringPasswords(IEnumerable<FileSystemObject> packages, SqlServerVersion availableSqlVersion)
        {
            // ToList materializes the snapshot, so protection levels are assigned to the same
            // objects that are filtered afterwards.
            var packagesSnapshot = packages.SelectMany(GetPackagesFromParent).Where(x => x.SqlServerVersion == SqlServerVersion.Unknown || x.SqlServerVersion == availableSqlVersion).ToList();
            PackageHelper.AssignPackagesProtectionLevels(packagesSnapshot);

            // Only the two password-based protection levels count as needing a password.
            return packagesSnapshot.Where(x => x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptAllWithPassword || x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword).ToList();
        }

        /// <summary>
        /// Runs whenever the dialog tries to close; setting Cancel keeps it open.
        /// </summary>
        private void DialogOnClosing(object sender, CancelEventArgs cancelEventArgs)
        {
            var dialog = sender as Window;
            // A close by Cancel or by the close box passes straight through. If the sender is not
            // a Window, the checks still run.
            if (dialog != null && (dialog.DialogResult == null || !dialog.DialogResult.Value))
            {
                //window was closed and not OK button click
                return;
            }

            //when no packages where selected
            if (!_selectedItems.Any())
            {
                // There is no return after this alert; on an empty selection the version check
                // below finds nothing and returns.
                var alertWindow = new AlsavioAlertWindow
                {
                    Text = Strings.SelectSsisPackagesDialogWrapper_Please_select_at_least_one_package_to_compare_,
                    Title = Strings.SelectSsisPackagesDialogWrapper_No_packages_selected_
                };

                if (dialog != null)
                {
                    alertWindow.Owner = dialog;
                }

                alertWindow.ShowDialog();
                cancelEventArgs.Cancel = true;
            }

            //don't verify versions if there is no allowed version specified
            if (!_allowedVersions.Any() || !_selectedItems.Any(x => !_allowedVersions.Contains(x.SqlServerVersion) && x.SqlServerVersion != SqlServerVersion.Unknown))
            {
                return;
            }

            // Allowed versions are shown as their integer enum values joined by ", ", and the Trim
            // calls strip surrounding spaces and commas.
            var alertVersionWindow = new AlsavioAlertWindow
            {
                Text = Strings.SelectSsisPackagesDialogWrapper_Invalid_package_version + Environment.NewLine + Environment.NewLine +
                string.Format(CultureInfo.CurrentCulture, Strings.SelectSsisPackagesDialogWrapper_Please_select_only_packages_that_are_created_with_correct_version,
                string.Join(", ", _allowedVersions.Cast<int>()).Trim().Trim(',')),
                Title = Strings.SelectSsisPackagesDialogWrapper_Select_packages
            };

            if (dialog != null)
            {
                alertVersionWindow.Owner = dialog;
            }

            alertVersionWindow.ShowDialog();
            cancelEventArgs.Cancel = true;
        }

        /// <summary>
        /// Handles each selection message by rebuilding _selectedItems from it, while keeping any
        /// versions already assigned to items at the same path.
        /// </summary>
        private void SelectedItemsChanged(SelectedItemsPostedMessage selectedItemsPostedMessage)
        {
            //save version for folder items as a current version
            var existingItems = new Dictionary<string, SqlServerVersion>();
            // Known versions are keyed by FullPath before the list is cleared; if two items share
            // a path, the later one wins.
            _selectedItems.Where(x => x.SqlServerVersion != SqlServerVersion.Unknown).Each(x => { existingItems[x.FullPath] = x.SqlServerVersion; });
            //the collection is reused only clear the data
            _selectedItems.Clear();
            // A null message or a null item list leaves the selection empty.
            if (selectedItemsPostedMessage == null || selectedItemsPostedMessage.SelectedItems == null)
            {
                return;
            }

            // The default is the highest allowed version by integer value, or Unknown when no
            // versions are allowed.
            var defaultVersion = _allowedVersions == null || !_allowedVersions.Any() ? SqlServerVersion.Unknown : _allowedVersions.OrderByDescending(x => (int)x).First();
            _selectedItems.AddRange(selectedItemsPostedMessage.SelectedItems);
            foreach (var selectedItem in _selectedItems)
            {
                SqlServerVersion version;
                // An item matched by FullPath gets its earlier version back, so posting the same
                // item again does not reset a version set before.
                if (existingItems.TryGetValue(selectedItem.FullPath, out version))
                {
                    //restore the version for unselected folder
                    selectedItem.SqlServerVersion = version;
                }
            }

            //reapply default version for new folder items
            _selectedItems.Where(x => x.SqlServerVersion == SqlServerVersion.Unknown).Each(x => PackageHelper.ApplySqlServerVersion(x, defaultVersion));

            // This is the same test as in DialogOnClosing, but here it only warns and the
            // selection is kept.
            var allowedVersions = _allowedVersions == null || !_allowedVersions.Any() ? new List<SqlServerVersion>() : _allowedVersions.ToList();
            if (!allowedVersions.Any() || !_selectedItems.Any(x => !allowedVersions.Contains(x.SqlServerVersion) && x.SqlServerVersion != SqlServerVersion.Unknown))
            {
                return;
            }

            var alertVersionWindow = new AlsavioAlertWindow
            {
                Text = Strings.SelectSsisPackagesDialogWrapper_Invalid_package_version + Environment.NewLine + Environment.NewLine +
                string.Format(CultureInfo.CurrentCulture, Strings.SelectSsisPackagesDialogWrapper_Please_select_only_packages_that_are_created_with_correct_version,
                string.Join(", ", allowedVersions.Cast<int>()).Trim().Trim(',')),
                Title = Strings.SelectSsisPackagesDialogWrapper_Select_packages
            };

            // Unlike the alerts in DialogOnClosing, this one has no owner window set.
            alertVersionWindow.ShowDialog();
        }
    }
}
