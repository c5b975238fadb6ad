namespace GarbeNix.Common.Wrappers
{
	using System;
	using System.Collections.Generic;
	using System.Collections.ObjectModel;
	using System.Collections.Specialized;
	using System.ComponentModel;
	using System.Data.SqlClient;
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;
	using System.Linq;
	using System.Threading;
	using System.Xml.Linq;

	using GarbeNix.Common.Enums;
	using GarbeNix.Common.Helper;

	/// <summary>
	/// Represents a file system object in an Integration Services project.
	/// </summary>
	[DebuggerDisplay("{Location}: {FullPath}")]
	public class FileSystemObject
		: INotifyPropertyChanged, ICloneable
	{
		#region Constants and Fields


		#region Constants
		/// <summary>
		/// The name of the Children property.
		/// </summary>
		public const string ChildrenPropertyName = "Children";

		/// <summary>
		/// The name of the HasChildren property.
		/// </summary>
		public const string HasChildrenPropertyName = "HasChildren";

		/// <summary>
		/// The name of the IsSelectable property.
		/// </summary>
		public const string IsSelectablePropertyName = "IsSelectable";

		/// <summary>
		/// The name of the IsSqlServerVersionKnown property.
		/// </summary>
		public const string IsSqlServerVersionKnownPropertyName = "IsSqlServerVersionKnown";

		/// <summary>
		/// The name of the Name property.
		/// </summary>
		public const string NamePropertyName = "Name";

		/// <summary>
		/// The name of the PackageProtectionLevel property.
		/// </summary>
		public const string PackageProtectionLevelPropertyName = "PackageProtectionLevel";

		/// <summary>
		/// The name of the Password property.
		/// </summary>
		public const string PasswordPropertyName = "Password";
		#endregion


		#region Fields

		private ObservableCollection<FileSystemObject> children;
		private bool hasChildren;
		private bool isSqlServerVersionKnown;
		private SsisPackageProtectionLevel packageProtectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
		private string password;
		private bool isSelectable;
		/// <summary>
		/// Starts as an empty delegate so raising never sees null, even after every external
		/// handler has been removed.
		/// </summary>
		private PropertyChangedEventHandler propertyChanged = delegate { };
		private IList<FileSystemObject> descendantsRequiringPasswords;
		private string connectionString;
		private string originalSource;
		private DateTime dateCreated;
		private DateTime dateModified;
		private string fullPath;
		private const string IsSelectedPropertyName = "IsSelected";
		private bool isSelected;
		private PackageLocation location;
		private string name;
		private FileSystemObject parent;
		private long size;
		private SqlServerVersion sqlServerVersion;
		private FileSystemObjectType ssisLocationType;
		private PasswordValidationState passwordValidationState;
		
		#endregion
		#endregion

		#region Properties and Events
		/// <summary>
		/// Occurs when a property value changes.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged
		{
			add
			{
				// Lock-free add: the handler is combined from a snapshot and swapped in only if
				// the field still holds that snapshot; if another thread changed it meanwhile, the
				// loop retries with the current value, so concurrent subscriptions are never lost.
				PropertyChangedEventHandler handler = propertyChanged;
				PropertyChangedEventHandler invalidatedHandler;
				do
				{
					invalidatedHandler = handler;
					var newHandler = (PropertyChangedEventHandler)Delegate.Combine(invalidatedHandler, value);
					handler = Interlocked.CompareExchange(ref propertyChanged, newHandler, invalidatedHandler);
				} while (handler != invalidatedHandler);
			}
			remove
			{
				// Same compare-and-swap retry as add, with Delegate.Remove; removing a handler
				// that was never added leaves the delegate unchanged and the loop exits on the
				// first pass.
				PropertyChangedEventHandler handler = propertyChanged;
				PropertyChangedEventHandler invalidatedHandler;
				do
				{
					invalidatedHandler = handler;
					var newHandler = (PropertyChangedEventHandler)Delegate.Remove(invalidatedHandler, value);
					handler = Interlocked.CompareExchange(ref propertyChanged, newHandler, invalidatedHandler);
				} while (handler != invalidatedHandler);
			}
		}


		#region Properties
		/// <summary>
		/// Gets the file system objects contained within this file system object.
		/// </summary>
		public ObservableCollection<FileSystemObject> Children
		{
			get
			{
				return children;
			}

			private set
			{
				// Assigning the same collection again is a no-op, so handlers are never subscribed
				// twice and no change notification is raised.
				if (children == value)
				{
					return;
				}

				if (children != null)
				{
					// Detach from the old collection before replacing it, so its later changes no
					// longer update this node, and its items stop pointing at this node as their
					// parent.
					children.CollectionChanged -= ChildrenCollectionChanged;

					if (children != null)
					{
						children.Each(x => x.Parent = null);
					}
				}

				children = value;

				if (children != null)
				{
					children.CollectionChanged += ChildrenCollectionChanged;

					if (children != null)
					{
						// Every item already in the new collection gets this node as its parent,
						// because no CollectionChanged event is raised for items that were present
						// at assignment.
						children.Each(c => c.Parent = this);
					}
				}

				// Passing null event args recomputes HasChildren from the new count and skips the
				// per-item parent handling, which the lines above already did.
				ChildrenCollectionChanged(this, null);
				RaisePropertyChanged(ChildrenPropertyName);
			}
		}

		/// <summary>
		/// Gets all descendants requiring passwords when creating a <see cref = "FileSystemObject"/> based upon an <see cref = "XElement"/>.
		/// </summary>
		/// <value>All descendants requiring passwords.</value>
		public IList<FileSystemObject> DescendantsRequiringPasswords
		{
			get
			{
				return descendantsRequiringPasswords;
			}

			private set
			{
				descendantsRequiringPasswords = value;
			}
		}

		/// <summary>
		/// Gets or sets the connection string.
		/// </summary>
		/// <remarks>
		/// If one does not exist, a value of <see langword="null" /> will be set.
		/// </remarks>
		public string ConnectionString
		{
			get
			{
				return connectionString;
			}

			set
			{
				connectionString = value;
			}
		}

		/// <summary>
		/// Gets or sets the original source of the package.
		/// </summary>
		/// <remarks>
		/// If one does not exist, a value of <see langword="null" /> will be set.
		/// </remarks>
		public string OriginalSource
		{
			get
			{
				return originalSource;
			}

			set
			{
				originalSource = value;
			}
		}

		/// <summary>
		/// Gets the date the <see cref="FileSystemObject"/> was created.
		/// </summary>
		public DateTime DateCreated
		{
			get
			{
				return dateCreated;
			}

			private set
			{
				dateCreated = value;
			}
		}

		/// <summary>
		/// Gets the date the <see cref="FileSystemObject"/> was modified.
		/// </summary>
		public DateTime DateModified
		{
			get
			{
				return dateModified;
			}

			private set
			{
				dateModified = value;
			}
		}

		/// <summary>
		/// Gets the full path of the file system object.
		/// </summary>
		public string FullPath
		{
			get
			{
				return fullPath;
			}

			set
			{
				fullPath = value;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the object has child objects.
		/// </summary>
		public bool HasChildren
		{
			get
			{
				return hasChildren;
			}

			set
			{
				if (hasChildren == value)
				{
					return;
				}

				hasChildren = value;
				RaisePropertyChanged(HasChildrenPropertyName);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is selectable.
		/// </summary>
		public bool IsSelectable
		{
			get
			{
				return isSelectable;
			}

			set
			{
				if (isSelectable == value)
				{
					return;
				}

				isSelectable = value;
				RaisePropertyChanged(IsSelectablePropertyName);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this <see cref="FileSystemObject"/> has been selected
		/// within the UI.
		/// </summary>
		public bool IsSelected
		{
			get
			{
				return isSelected;
			}

			set
			{
				if (isSelected == value)
				{
					return;
				}

				isSelected = value;
				RaisePropertyChanged(IsSelectedPropertyName);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the SQL Server version is known.
		/// </summary>
		public bool IsSqlServerVersionKnown
		{
			get
			{
				return isSqlServerVersionKnown;
			}

			set
			{
				if (isSqlServerVersionKnown == value)
				{
					return;
				}

				isSqlServerVersionKnown = value;
				RaisePropertyChanged(IsSqlServerVersionKnownPropertyName);
			}
		}

		/// <summary>
		/// Gets the location of the file system object.
		/// </summary>
		public PackageLocation Location
		{
			get
			{
				return location;
			}

			private set
			{
				location = value;
			}
		}

		/// <summary>
		/// Gets the file name of this <see cref="FileSystemObject"/>.
		/// </summary>
		public string Name
		{
			get
			{
				return name;
			}

			private set
			{
				name = value;
			}
		}

		/// <summary>
		/// Gets the desired package protection level of the package.
		/// </summary>
		public SsisPackageProtectionLevel PackageProtectionLevel
		{
			get
			{
				return packageProtectionLevel;
			}

			set
			{
				if (packageProtectionLevel == value)
				{
					return;
				}

				packageProtectionLevel = value;
				RaisePropertyChanged(PackageProtectionLevelPropertyName);
			}
		}

		/// <summary>
		/// Returns this <see cref="FileSystemObject"/> and all of its descendants.
		/// </summary>
		/// <returns>Returns this object followed by all descendants.</returns>
		[SuppressMessage(
			"Microsoft.Design",
			"CA1024:UsePropertiesWhereAppropriate",
			Justification = "Not appropriate here.")]
		public IEnumerable<FileSystemObject> GetAllDescendants()
		{
			// Pre-order traversal: this node comes first, then each child followed by that child's
			// whole subtree.
			yield return this;

			if (Children != null)
			{
				foreach (FileSystemObject child in Children.SelectMany(
					child => child.GetAllDescendants()))
				{
					yield return child;
				}
			}
		}

		/// <summary>
		/// Gets the parent <see cref="FileSystemObject"/> or <see langword="null" />
		/// if this is a root <see cref="FileSystemObject"/>.
		/// </summary>
		public FileSystemObject Parent
		{
			get
			{
				return parent;
			}

			private set
			{
				parent = value;
			}
		}

		/// <summary>
		/// Gets the password of a protected file or SQL Server connection object.
		/// </summary>
		public string Password
		{
			get
			{
				return password;
			}

			set
			{
				if (password == value)
				{
					return;
				}

				password = value;
				// Any change of password, including one to null, marks the previous validation
				// result as stale.
				this.PasswordValidationState = PasswordValidationState.NotTested;
				RaisePropertyChanged(PasswordPropertyName);
			}
		}

		/// <summary>
		/// Gets the size of the file system object.
		/// </summary>
		public long Size
		{
			get
			{
				return size;
			}

			private set
			{
				size = value;
			}
		}

		/// <summary>
		/// Gets the backup/SQL Server version, when available. If the version is unknown, a value
		/// of <see cref="SqlServerVersion.Unknown" /> is used.
		/// </summary>
		/// <value>The backup/SQL Server version.</value>
		public SqlServerVersion SqlServerVersion
		{
			get
			{
				return sqlServerVersion;
			}

			set
			{
				sqlServerVersion = value;
			}
		}

		/// <summary>
		/// Gets the Integration Services location type of the file system object.
		/// </summary>
		public FileSystemObjectType SsisLocationType
		{
			get
			{
				return ssisLocationType;
			}

			private set
			{
				ssisLocationType = value;
			}
		}

		/// <summary>
		/// Gets the validation state related to the <see cref="Password" /> and the entity requiring
		/// a password.
		/// </summary>
		/// <value>An instance of <see cref="PasswordValidationState" />.</value>
		public PasswordValidationState PasswordValidationState
		{
			get
			{
				return passwordValidationState;
			}

			set
			{
				if (passwordValidationState == value)
				{
					return;
				}

				passwordValidationState = value;
				RaisePropertyChanged("PasswordValidationState");
			}
		}
		#endregion
		#endregion


		/// <summary>
		/// Initializes a new instance of the <see cref="FileSystemObject"/> class.
		/// </summary>
		/// <param name="fullPath">The full path.</param>
		/// <param name="name">The name.</param>
		/// <param name="size">The size.</param>
		/// <param name="ssisLocationType">Type of the SSIS location.</param>
		/// <param name="dateCreated">The date created.</param>
		/// <param name="dateModified">The date modified.</param>
		/// <param name="hasChildren">if set to <see langword="true" /> [has children].</param>
		public FileSystemObject(
			string fullPath,
			string name,
			long size,
			FileSystemObjectType ssisLocationType,
			DateTime dateCreated,
			DateTime dateModified,
			bool hasChildren)
			: this(
				fullPath,
				name,
				size,
				ssisLocationType,
				dateCreated,
				dateModified,
				hasChildren,
				null,
				PackageLocation.FileSystem)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="FileSystemObject"/> class.
		/// </summary>
		/// <param name="fullPath">The full path.</param>
		/// <param name="name">The name.</param>
		/// <param name="size">The size.</param>
		/// <param name="ssisLocationType">Type of the SSIS location.</param>
		/// <param name="dateCreated">The date created.</param>
		/// <param name="dateModified">The date modified.</param>
		/// <param name="hasChildren">if set to <see langword="true" /> [has children].</param>
		/// <param name="children">The children.</param>
		/// <param name="location">The location.</param>
		[SuppressMessage(
			"Microsoft.Portability",
			"CA1903:UseOnlyApiFromTargetedFramework",
			MessageId = "System.Collections.ObjectModel.ObservableCollection`1<GarbeNix.Common.Wrappers.FileSystemObject>.#.ctor(System.Collections.Generic.IEnumerable`1<GarbeNix.Common.Wrappers.FileSystemObject>)",
			Justification = "This is required for WPF.")]
		public FileSystemObject(
			string fullPath,
			string name,
			long size,
			FileSystemObjectType ssisLocationType,
			DateTime dateCreated,
			DateTime dateModified,
			bool hasChildren,
			IEnumerable<FileSystemObject> children,
			PackageLocation location)
		{
			DateCreated = dateCreated;
			DateModified = dateModified;
			FullPath = fullPath;
			IsSelectable = true;
			Location = location;
			Name = name;
			Size = size;
			SsisLocationType = ssisLocationType;
			// The Children setter already subscribes ChildrenCollectionChanged, and the next line
			// subscribes it again, so it runs twice per collection change; the handler is
			// idempotent (count check and parent assignment), so the effect is the same.
			Children = children != null
				? new ObservableCollection<FileSystemObject>(children)
				: new ObservableCollection<FileSystemObject>();
			Children.CollectionChanged += ChildrenCollectionChanged;

			DescendantsRequiringPasswords = new List<FileSystemObject>();

			// The flag stays true for a node passed hasChildren = true even while Children is
			// empty, so a view can show an expander before the children are loaded. Any later
			// change to the collection resets it to Count > 0.
			HasChildren = hasChildren || Children.Count > 0;
			Children.Each(c => c.Parent = this);
		}

		private void ChildrenCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			// Recomputed on every change; for example, removing the last child sets HasChildren to
			// false, even if the constructor was given true.
			HasChildren = Children.Count > 0;

			if (e == null)
			{
				return;
			}

			if (e.NewItems != null)
			{
				// Added items are attached to this node and removed items are detached; on a
				// Replace both lists are filled, so the new item gets this parent and the old one
				// loses it.
				e.NewItems.OfType<FileSystemObject>().Each(c => c.Parent = this);
			}

			if (e.OldItems != null)
			{
				e.OldItems.OfType<FileSystemObject>().Each(c => c.Parent = null);
			}
		}

		/// <summary>
		/// Duplicate this <see cref="FileSystemObject"/> along with all of its descendants.
		/// </summary>
		/// <returns>Returns a copied <see cref="FileSystemObject"/>.</returns>
		[SuppressMessage(
			"Microsoft.Portability",
			"CA1903:UseOnlyApiFromTargetedFramework",
			MessageId = "System.Collections.ObjectModel.ObservableCollection`1<GarbeNix.Common.Wrappers.FileSystemObject>.#.ctor(System.Collections.Generic.IEnumerable`1<GarbeNix.Common.Wrappers.FileSystemObject>)",
			Justification = "This is required for WPF.")]
		public object Clone()
		{
			return new FileSystemObject(
				FullPath,
				Name,
				Size,
				SsisLocationType,
				DateCreated,
				DateModified,
				HasChildren,
				Children != null
					? new ObservableCollection<FileSystemObject>(Children.Select(c => c.Clone() as FileSystemObject))
					: new ObservableCollection<FileSystemObject>(),
				Location)
			{ 
				// OriginalSource, IsSelected, IsSelectable state and DescendantsRequiringPasswords
				// are not copied; the clone gets constructor defaults for these.
				ConnectionString = ConnectionString,
				IsSqlServerVersionKnown = IsSqlServerVersionKnown,
				PackageProtectionLevel = PackageProtectionLevel,
				Parent = Parent != null ? Parent.ImmediateMemberClone() : null,
				Password = Password,
				SqlServerVersion = SqlServerVersion
			};
		}

		/// <summary>
		/// Create a clone of this <see cref="FileSystemObject"/> but without any children.
		/// </summary>
		/// <returns>Returns a copied <see cref="FileSystemObject"/>.</returns>
		public  FileSystemObject ImmediateMemberClone()
		{
			// Copies HasChildren as it is, so a childless copy of a node that had children still
			// reports HasChildren as true until its collection changes.
			return new FileSystemObject(
				FullPath,
				Name,
				Size,
				SsisLocationType,
				DateCreated,
				DateModified,
				HasChildren,
				new ObservableCollection<FileSystemObject>(),
				Location)
			{ 
				ConnectionString = ConnectionString,
				IsSqlServerVersionKnown = IsSqlServerVersionKnown,
				PackageProtectionLevel = PackageProtectionLevel,
				Parent = null,
				Password = Password,
				SqlServerVersion = SqlServerVersion
			};
		}

		/// <summary>
		/// Raises the <see cref="PropertyChanged"/> event.
		/// </summary>
		/// <param name="propertyName">Name of the property.</param>
		private void RaisePropertyChanged(string propertyName)
		{
			// A null or empty name is dropped rather than raised, so nothing is sent that
			// listeners would read as "all properties changed".
			if (string.IsNullOrEmpty(propertyName))
			{
				return;
			}

			propertyChanged.Raise(this, propertyName);
		}

		/// <summary>
		/// Converts the <see cref="FileSystemObject"/> to an <see cref="XElement"/>.
		/// </summary>
		/// <param name="withDescendants">if set to <see langword="true" /> [with descendants].</param>
		/// <returns>Returns an <see cref="XElement"/>.</returns>
		public XElement ConvertToXElement(bool withDescendants)
		{
			// Password and connection string are encrypted before they are written; null becomes
			// an empty string first, so Encrypt always receives a value.
			var element = new XElement("FileSystemObject",
			                           FullPath.ToXAttribute("fullPath"),
			                           PackageProtectionLevel.ToXAttribute("packageProtectionLevel"),
			                           (Password ?? string.Empty).Encrypt().ToXAttribute("password"),
			                           Name.ToXAttribute("name"),
			                           Size.ToXAttribute("size"),
			                           SsisLocationType.ToXAttribute("type"),
			                           DateCreated.ToXAttribute("dateCreated"),
			                           DateModified.ToXAttribute("dateModified"),
			                           (ConnectionString ?? string.Empty).Encrypt().ToXAttribute("connectionString"),
			                           OriginalSource.ToXAttribute("originalSource"),
			                           Location.ToXAttribute("location"),
			                           SqlServerVersion.ToXAttribute("sqlServerVersion"));

			if (withDescendants)
			{
				// Only DescendantsRequiringPasswords is written, not Children, and each one
				// without its own nested descendants, so the saved tree is at most two levels
				// deep.
				DescendantsRequiringPasswords.Each(c => element.Add(c.ConvertToXElement(false)));
			}

			return element;
		}

		/// <summary>
		/// Converts a <see cref="XElement"/> to a file system object.
		/// </summary>
		/// <param name="fileSystemElement">The file system element.</param>
		/// <returns>Returns a file system.</returns>
		public static FileSystemObject ConvertFromXElement(XElement fileSystemElement)
		{
			if (fileSystemElement == null)
			{
				throw new ArgumentNullException("fileSystemElement");
			}

			// These defaults remain whenever an attribute is missing or does not parse. Size is
			// parsed as Int32 although Size is a long, so a value above Int32.MaxValue is not
			// loaded and stays 0.
			var size = 0;
			var type = FileSystemObjectType.File;
			var dateCreated = DateTime.MinValue;
			var dateModified = DateTime.MinValue;
			var sqlServerVersion = SqlServerVersion.Unknown;
			var location = PackageLocation.FileSystem;

			fileSystemElement.ParseChildAttribute("size", XAttributeParsers.Int32(value => size = value));
			fileSystemElement.ParseChildAttribute("type", XAttributeParsers.Enumeration<FileSystemObjectType>(value => type = value));
			fileSystemElement.ParseChildAttribute("dateCreated", XAttributeParsers.DateTime(value => dateCreated = value));
			fileSystemElement.ParseChildAttribute("dateModified", XAttributeParsers.DateTime(value => dateModified = value));
			fileSystemElement.ParseChildAttribute("sqlServerVersion", XAttributeParsers.Enumeration<SqlServerVersion>(value => sqlServerVersion = value));
			fileSystemElement.ParseChildAttribute("location", XAttributeParsers.Enumeration<PackageLocation>(value => location = value));

			// Decrypt reverses the Encrypt applied in ConvertToXElement; a password saved from
			// null returns as the decryption of an empty string.
			var password = fileSystemElement.GetChildAttributeValue("password").Decrypt();
			var fileSystemObject = new FileSystemObject(
				fileSystemElement.GetChildAttributeValue("fullPath"),
				fileSystemElement.GetChildAttributeValue("name"),
				size,
				type,
				dateCreated,
				dateModified,
				false,
				null,
				location)
			                       	{
			                       		SqlServerVersion = sqlServerVersion,
			                       		Password = password,
			                       	};

			var connectionString = fileSystemElement.GetChildAttributeValue("connectionString").Decrypt();
			if (!string.IsNullOrEmpty(connectionString))
			{
				// some connection strings might be good, but in a wrong order
				// ie. pwd=; server=SERVER\INSTANCE versus server=SERVER\INSTANCE;pwd=
				try
				{
					// Rebuilding through SqlConnectionStringBuilder normalizes key order and
					// format. A string it cannot parse throws ArgumentException and is kept as it
					// was read.
					var builder = new SqlConnectionStringBuilder(connectionString);
					fileSystemObject.ConnectionString = builder.ConnectionString;
				}
				catch (ArgumentException)
				{
					fileSystemObject.ConnectionString = connectionString;
				}
			}

			fileSystemObject.OriginalSource = fileSystemElement.GetChildAttributeValue("originalSource");

			// The constructor default of EncryptSensitiveWithUserKey is overwritten only when the
			// attribute parses, so Unknown is never assigned from here.
			var packageProtectionLevel = SsisPackageProtectionLevel.Unknown;
			if (fileSystemElement.ParseChildAttribute("packageProtectionLevel", XAttributeParsers.Enumeration<SsisPackageProtectionLevel>(value => packageProtectionLevel = value)))
			{
				fileSystemObject.PackageProtectionLevel = packageProtectionLevel;
			}

			// Nested elements are loaded recursively, so this reads back deeper levels than
			// ConvertToXElement writes.
			fileSystemElement.Elements("FileSystemObject")
				.Select(ConvertFromXElement)
				.Each(fileSystemObject.DescendantsRequiringPasswords.Add);

			return fileSystemObject;
		}
	}
}
