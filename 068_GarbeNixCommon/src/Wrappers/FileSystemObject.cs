/*
 * Wraps one package or folder entry as a tree node that raises change notifications and can be
 * saved to and loaded from XML. Each node owns an observable Children collection. Adding or
 * removing items sets their Parent and recalculates HasChildren through
 * OnChildrenCollectionChanged, so Parent links follow the collection. A separate
 * DescendantsRequiringPasswords list, not the Children tree, is what ConvertToXElement writes as
 * nested childPackage elements and ConvertFromXElement reads back, with the password and
 * connection string passed through StringEncrypt in both directions. Clone copies the whole child
 * tree, while ImmediateMemberClone copies a single node with no children and no parent.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Xml.Linq;

using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;

using NotifyCollectionChangedEventArgs = System.Collections.Specialized.NotifyCollectionChangedEventArgs;
using PropertyChangedEventArgs = System.ComponentModel.PropertyChangedEventArgs;
using PropertyChangedEventHandler = System.ComponentModel.PropertyChangedEventHandler;
using INotifyPropertyChanged = System.ComponentModel.INotifyPropertyChanged;

namespace GarbeNix.Common.Wrappers
{
	[DebuggerDisplay( "{Location}: {FullPath}" )]
	public class FileSystemObject
	    : INotifyPropertyChanged, ICloneable
	{
		#region Constructors

		/// <summary>
		/// Overload for a file-system entry with no initial children; a true hasChildren still lets
		/// the node report children that are not loaded yet.
		/// </summary>
		public FileSystemObject( string fullPath, string name, long size, FileSystemObjectType ssisLocationType, DateTime dateCreated, DateTime dateModified, bool hasChildren )
			: this( fullPath, name, size, ssisLocationType, dateCreated, dateModified, hasChildren, null, PackageLocation.FileSystem )
		{
		}

		/// <summary>
		/// Assigning Children through its private setter hooks the collection and overwrites each
		/// passed child's Parent with this node.
		/// </summary>
		public FileSystemObject( string                      fullPath,
		                         string                      name,
		                         long                        size,
		                         FileSystemObjectType        ssisLocationType,
		                         DateTime                    dateCreated,
		                         DateTime                    dateModified,
		                         bool                        hasChildren,
		                         IEnumerable<FileSystemObject> children,
		                         PackageLocation             location
		    )
		{
			DateCreated   = dateCreated;
			DateModified  = dateModified;
			FullPath      = fullPath;
			IsSelectable  = true;
			Location      = location;
			Name          = name;
			Size          = size;
			SsisLocationType = ssisLocationType;

			// A null children argument yields an empty collection, so Children is never null once
			// construction finishes.
			Children                     =  children != null ? new ObservableCollection<FileSystemObject>( children ) : new ObservableCollection<FileSystemObject>();
			Children.CollectionChanged   += OnChildrenCollectionChanged;
			DescendantsRequiringPasswords = new List<FileSystemObject>();
			// The Children setter has already set HasChildren from Count. OR-ing in the flag keeps
			// HasChildren true for an empty collection, for example a folder whose contents are
			// loaded later. The next collection change recomputes it from Count alone.
			HasChildren                  =  hasChildren || Children.Count > 0;

			//Change the parent to ourself for the new children
			Children.Each( c => c.Parent = this );
		}

		#endregion

		#region INotifyPropertyChanged Members

		/// <summary>
		/// Starts with an empty delegate, so the event is never null when it is raised.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged = delegate { };

		#endregion

		#region Public Properties
		#region Children
		public const string ChildrenPropertyName = "Children";

		private ObservableCollection<FileSystemObject> _children;

		public ObservableCollection<FileSystemObject> Children
		{
			get
			{
				return _children;
			}

			// Private, so only the constructor replaces the collection. Because the comparison is
			// by reference, assigning the same instance again does nothing.
			private set
			{
				if ( _children == value )
				{
					return;
				}

				//Unhook the CollectionChanged event from our existing collection of children and
				//change their parent to null
				if ( null != _children )
				{
					_children.CollectionChanged -= OnChildrenCollectionChanged;
					_children.Each(p => p.Parent = null);
				}

				_children = value;

				//Hook into the collection changed event and change the parent of each of the
				//child objects to be ourself
				if ( null != _children )
				{
					_children.CollectionChanged += OnChildrenCollectionChanged;
					_children.Each(c => c.Parent = this);
				}

				//We removed and/or added children, so set HasChildren appropriately
				OnChildrenCollectionChanged( this, null );
				NotifyPropertyChanged( ChildrenPropertyName );
			}
		}
		#endregion

		#region ConnectionString
		public const string ConnectionStringPropertyName = "ConnectionString";

		private string _connectionString;

		/// <summary>
		/// Plain property with no change notification. ConvertFromXElement fills it from the
		/// decrypted XML value.
		/// </summary>
		public string ConnectionString
		{
			get
			{
				return _connectionString;
			}

			set
			{
				_connectionString = value;
			}
		}

		#endregion

		#region DateCreated
		private DateTime _dateCreated;

		public DateTime DateCreated
		{
			get
			{
				return _dateCreated;
			}

			private set
			{
				_dateCreated = value;
			}
		}

		#endregion

		#region DateModified
		private DateTime _dateModified;

		public DateTime DateModified
		{
			get
			{
				return _dateModified;
			}

			private set
			{
				_dateModified = value;
			}
		}

		#endregion

		#region DescendantsRequiringPasswords
		private IList<FileSystemObject> _descendantsRequiringPasswords;

		/// <summary>
		/// Filled from nested childPackage elements and written back by ConvertToXElement. It is
		/// kept apart from Children, so its entries get no Parent link and do not affect
		/// HasChildren.
		/// </summary>
		public IList<FileSystemObject> DescendantsRequiringPasswords
		{
			get
			{
				return _descendantsRequiringPasswords;
			}

			private set
			{
				_descendantsRequiringPasswords = value;
			}
		}

		#endregion

		#region FullPath
		private string _fullPath;

		public string FullPath
		{
			get
			{
				return _fullPath;
			}

			set
			{
				_fullPath = value;
			}
		}

		#endregion

		#region HasChildren
		public const string HasChildrenPropertyName = "HasChildren";

		private bool _hasChildren;

		public bool HasChildren
		{
			get
			{
				return _hasChildren;
			}

			// A public setter lets callers mark a node as expandable, but any later change to
			// Children overwrites the value with Count > 0.
			set
			{
				if ( value == _hasChildren )
				{
					return;
				}

				_hasChildren = value;
				NotifyPropertyChanged( HasChildrenPropertyName );
			}
		}

		#endregion

		#region IsSelectable
		public const string IsSelectablePropertyName = "IsSelectable";

		private bool _isSelectable;

		public bool IsSelectable
		{
			get
			{
				return _isSelectable;
			}

			set
			{
				if ( _isSelectable == value )
				{
					return;
				}

				_isSelectable = value;
				NotifyPropertyChanged( IsSelectablePropertyName );
			}
		}

		#endregion

		#region IsSelected
		private bool _isSelected;

		public bool IsSelected
		{
			get
			{
				return _isSelected;
			}

			set
			{
				if ( _isSelected == value )
				{
					return;
				}

				_isSelected = value;
				NotifyPropertyChanged( "IsSelected" );
			}
		}

		#endregion

		#region IsSqlServerVersionKnown
		public const string IsSqlServerVersionKnownPropertyName = "IsSqlServerVersionKnown";

		private bool _isSqlServerVersionKnown;

		public bool IsSqlServerVersionKnown
		{
			get
			{
				return _isSqlServerVersionKnown;
			}

			set
			{
				if ( _isSqlServerVersionKnown == value )
				{
					return;
				}

				_isSqlServerVersionKnown = value;
				NotifyPropertyChanged( IsSqlServerVersionKnownPropertyName );
			}
		}

		#endregion

		#region Location
		private PackageLocation _location;

		public PackageLocation Location
		{
			get
			{
				return _location;
			}

			private set
			{
				_location = value;
			}
		}

		#endregion

		#region Name
		public const string NamePropertyName = "Name";

		private string _name;

		public string Name
		{
			get
			{
				return _name;
			}

			private set
			{
				_name = value;
			}
		}
		#endregion

		#region OriginalSource
		private string _originalSource;

		public string OriginalSource
		{
			get
			{
				return _originalSource;
			}

			set
			{
				_originalSource = value;
			}
		}

		#endregion

		#region PackageProtectionLevel
		public const string PackageProtectionLevelPropertyName = "PackageProtectionLevel";

		/// <summary>
		/// Stays in effect when no protection level is read from XML or set by a caller.
		/// </summary>
		private SsisPackageProtectionLevel _protectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;

		public SsisPackageProtectionLevel PackageProtectionLevel
		{
			get
			{
				return _protectionLevel;
			}

			set
			{
				if ( _protectionLevel == value )
				{
					return;
				}

				_protectionLevel = value;
				NotifyPropertyChanged( PackageProtectionLevelPropertyName );
			}
		}

		#endregion

		#region Parent
		private FileSystemObject _parent;

		public FileSystemObject Parent
		{
			get
			{
				return _parent;
			}

			// Private, so it is maintained by the Children setter, OnChildrenCollectionChanged and
			// the clone methods rather than by callers.
			private set
			{
				_parent = value;
			}
		}

		#endregion

		#region Password
		public const string PasswordPropertyName = "Password";

		private string _password;

		public string Password
		{
			get
			{
				return _password;
			}

			// An actual change resets PasswordValidationState to NotTested, raising its
			// notification before the Password one; setting the same value again does neither.
			set
			{
				if ( _password == value )
				{
					return;
				}

				_password = value;
				PasswordValidationState = PasswordValidationState.NotTested;
				NotifyPropertyChanged( PasswordPropertyName );
			}
		}

		#endregion

		#region PasswordValidationState
		private PasswordValidationState _passwordValidationState;

		public PasswordValidationState PasswordValidationState
		{
			get
			{
				return _passwordValidationState;
			}

			set
			{
				if ( _passwordValidationState == value )
				{
					return;
				}

				_passwordValidationState = value;
				NotifyPropertyChanged( "PasswordValidationState" );
			}
		}

		#endregion

		#region Size
		private long _size;

		public long Size
		{
			get
			{
				return _size;
			}

			private set
			{
				_size = value;
			}
		}

		#endregion

		#region SqlServerVersion
		private SqlServerVersion _sqlServerVersion;

		public SqlServerVersion SqlServerVersion
		{
			get
			{
				return _sqlServerVersion;
			}

			set
			{
				_sqlServerVersion = value;
			}
		}

		#endregion

		#region SsisLocationType
		private FileSystemObjectType _ssisLocationType;

		public FileSystemObjectType SsisLocationType
		{
			get
			{
				return _ssisLocationType;
			}

			private set
			{
				_ssisLocationType = value;
			}
		}

		#endregion

		#endregion

		#region Public Methods
		/// <summary>
		/// Builds a node from an element produced by ConvertToXElement. Missing or unparseable
		/// attributes leave the defaults below: size 0, File type, DateTime.MinValue dates, Unknown
		/// SQL Server version and the FileSystem location. The node is created with hasChildren
		/// false and no children, so HasChildren starts false.
		/// </summary>
		public static FileSystemObject ConvertFromXElement( XElement fileSystemElement )
		{
			if ( null == fileSystemElement )
			{
				throw new ArgumentNullException( "fileSystemElement" );
			}

			// Parsed as Int32 and widened to long when passed to the constructor.
			int                 size                = 0;
			FileSystemObjectType ssisLocationType    = FileSystemObjectType.File;
			var                 dateCreated         = DateTime.MinValue;
			var                 dateModified        = DateTime.MinValue;
			var                 sqlServerVersion    = SqlServerVersion.Unknown;
			var                 location            = PackageLocation.FileSystem;
			SsisPackageProtectionLevel protectionLevel;

			//Attempt to parse the various attribute values - if a value does not parse, then we
			//do not set it
			fileSystemElement.ParseChildAttribute( "size", XAttributeParsers.Int32( value => size = value ) );
			fileSystemElement.ParseChildAttribute( "ssisLocationType", XAttributeParsers.Enumeration<FileSystemObjectType>( value => ssisLocationType = value ) );
			fileSystemElement.ParseChildAttribute( "dateCreated", XAttributeParsers.DateTime( value => dateCreated = value ) );
			fileSystemElement.ParseChildAttribute( "dateModified", XAttributeParsers.DateTime( value => dateModified = value ) );
			fileSystemElement.ParseChildAttribute( "sqlServerVersion", XAttributeParsers.Enumeration<SqlServerVersion>( value => sqlServerVersion = value ) );
			fileSystemElement.ParseChildAttribute( "location", XAttributeParsers.Enumeration<PackageLocation>( value => location = value ) );

			// Assigned in the initializer below through the Password setter, which resets
			// PasswordValidationState to NotTested whenever the decrypted value differs from null.
			string password = StringEncrypt.Decrypt( fileSystemElement.GetChildAttributeValue( "password" ) );
			var fso = new FileSystemObject( fileSystemElement.GetChildAttributeValue( "fullPath" ),
			                                fileSystemElement.GetChildAttributeValue( "name" ),
			                                size,
			                                ssisLocationType,
			                                dateCreated,
			                                dateModified,
			                                false,
			                                null,
			                                location )
			          {
			              SqlServerVersion = sqlServerVersion,
			              Password = password
			          };
			// Read from the capitalised ConnectionString attribute, the name ConvertToXElement
			// writes.
			string connectionString = StringEncrypt.Decrypt( fileSystemElement.GetChildAttributeValue( "ConnectionString" ) );

			if ( !string.IsNullOrEmpty( connectionString ) )
			{
				// A value that SqlConnectionStringBuilder accepts is stored in the builder's own
				// rendering. A value it rejects with ArgumentException is kept as the raw
				// decrypted text instead of failing the load.
				try
				{
					var builder = new System.Data.SqlClient.SqlConnectionStringBuilder( connectionString );
					fso.ConnectionString = builder.ConnectionString;
				}
				catch ( ArgumentException )
				{
					fso.ConnectionString = connectionString;
				}
			}

			fso.OriginalSource = fileSystemElement.GetChildAttributeValue( "originalSource" );
			// Set to Unknown only so the variable is assigned. When the attribute is absent or
			// unparseable, the property keeps its EncryptSensitiveWithUserKey default.
			protectionLevel = SsisPackageProtectionLevel.Unknown;
			if ( fileSystemElement.ParseChildAttribute( "packageProtectionLevel", XAttributeParsers.Enumeration<SsisPackageProtectionLevel>( value => protectionLevel = value ) ) )
			{
				fso.PackageProtectionLevel = protectionLevel;
			}

			// Each nested childPackage element becomes a node through this same method, so deeper
			// nesting is read recursively. The results go into DescendantsRequiringPasswords, not
			// Children.
			fileSystemElement.Elements( "childPackage" ).Select( ConvertFromXElement ).Each( fso.DescendantsRequiringPasswords.Add );

			return fso;
		}

		/// <summary>
		/// Deep copy. Children are cloned recursively and re-parented to the new node by its
		/// constructor. The parent becomes a childless, parentless copy from ImmediateMemberClone,
		/// so the clone is detached from the source tree. OriginalSource, IsSelectable, IsSelected
		/// and DescendantsRequiringPasswords keep their constructor defaults in the copy.
		/// </summary>
		public object Clone()
		{
			return new FileSystemObject( FullPath,
			                             Name,
			                             Size,
			                             SsisLocationType,
			                             DateCreated,
			                             DateModified,
			                             HasChildren,
			                             Children == null ? new ObservableCollection<FileSystemObject>() : new ObservableCollection<FileSystemObject>( Children.Select( c => c.Clone() as FileSystemObject ) ),
			                             Location )
			       {
			           // An object initializer inside the class may use private setters such as
			           // Parent's.
			           ConnectionString = ConnectionString,
			           IsSqlServerVersionKnown = IsSqlServerVersionKnown,
			           PackageProtectionLevel = PackageProtectionLevel,
			           Parent = Parent != null ? Parent.ImmediateMemberClone() : null,
			           Password = Password,
			           SqlServerVersion = SqlServerVersion
			       };
		}

		/// <summary>
		/// Password and connection string are encrypted, and null is written as an encrypted empty
		/// string. With withDescendants, each DescendantsRequiringPasswords entry is added as a
		/// nested element written without its own descendants, so the output is at most two levels
		/// deep. Children are never written.
		/// </summary>
		public XElement ConvertToXElement( bool withDescendants )
		{
			var element = new XElement( "childPackage",
			                            FullPath.ToXAttribute( "fullPath" ),
			                            PackageProtectionLevel.ToXAttribute( "packageProtectionLevel" ),
			                            StringEncrypt.Encrypt( Password ?? string.Empty ).ToXAttribute( "password" ),
			                            Name.ToXAttribute( "name" ),
			                            Size.ToXAttribute( "size" ),
			                            SsisLocationType.ToXAttribute( "ssisLocationType" ),
			                            DateCreated.ToXAttribute( "dateCreated" ),
			                            DateModified.ToXAttribute( "dateModified" ),
			                            StringEncrypt.Encrypt( ConnectionString ?? string.Empty ).ToXAttribute( "ConnectionString" ),
			                            OriginalSource.ToXAttribute( "originalSource" ),
			                            Location.ToXAttribute( "location" ),
			                            SqlServerVersion.ToXAttribute( "sqlServerVersion" ) );

			if ( withDescendants )
			{
				DescendantsRequiringPasswords.Each( c => element.Add( c.ConvertToXElement( false ) ) );
			}

			return element;
		}

		/// <summary>
		/// Lazy pre-order walk that starts with this node. For root A with children B (which holds
		/// C) and D, it yields A, B, C, D. Each tree level adds a nested iterator, so the cost per
		/// item grows with depth.
		/// </summary>
		public IEnumerable<FileSystemObject> GetAllDescendants()
		{
			yield return this;

			if ( Children == null )
			{
				yield break;
			}

			foreach ( FileSystemObject p in Children.SelectMany( c => c.GetAllDescendants() ) )
			{
				yield return p;
			}
		}

		/// <summary>
		/// Copies the same scalar fields as Clone, but with an empty child list and no parent.
		/// Clone uses it for the parent so the copy does not pull in the whole upper tree.
		/// </summary>
		public FileSystemObject ImmediateMemberClone()
		{
			return new FileSystemObject( FullPath,
			                             Name,
			                             Size,
			                             SsisLocationType,
			                             DateCreated,
			                             DateModified,
			                             HasChildren,
			                             new ObservableCollection<FileSystemObject>(),
			                             Location )
			       {
				       ConnectionString = ConnectionString,
				       IsSqlServerVersionKnown = IsSqlServerVersionKnown,
				       PackageProtectionLevel = PackageProtectionLevel,
				       Parent = null,
				       Password = Password,
				       SqlServerVersion = SqlServerVersion
			       };
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Handles real collection events and the forced refresh from the Children setter, which
		/// passes null args. Added items get this node as Parent and removed items get null. OfType
		/// turns the untyped NewItems and OldItems lists into typed sequences.
		/// </summary>
		private void OnChildrenCollectionChanged( object sender, NotifyCollectionChangedEventArgs e )
		{
			//We've removed and/or added children, so set HasChildren appropriately
			HasChildren = Children.Count > 0;


			if ( null == e )
			{
				//If NotifyCollectionChangedEventArgs is missing, this is a forced update
				//to setting HasChildren
				return;
			}

			var newItems = e.NewItems;
			if ( null != newItems )
			{
				// Add our object as the parent of all new FileSystemObject items being added
				newItems.OfType<FileSystemObject>().Each( p => p.Parent = this );
			}

			var oldItems = e.OldItems;
			if ( null == oldItems )
			{
				return;
			}
			//Clear the Parent of any removed items
			oldItems.OfType<FileSystemObject>().Each( p => p.Parent = null );
		}

		/// <summary>
		/// Null or empty names are dropped, so no notification is raised for them.
		/// </summary>
		private void NotifyPropertyChanged( String info )
		{
			if ( string.IsNullOrEmpty( info ) )
			{
				return;
			}

			PropertyChanged.Raise( this, info );
		}
		#endregion
	}
}
