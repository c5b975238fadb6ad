using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Sql;
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysCertificate : SysEntry
	{
		private string _name = string.Empty;
		private int _certificateID;
		private int _principalID;
		private Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType _privateKeyEncryptionType;
		private bool _isActiveForBeginDialog;
		private string _issuerName = string.Empty;
		private string _certSerialNumber = string.Empty;
		private byte[] _sid;
		private string _stringSid = string.Empty;
		private string _subject = string.Empty;
		private System.DateTime _expiryDate = System.DateTime.MinValue;
		private System.DateTime _startDate = System.DateTime.MinValue;
		private byte[] _thumbprint;
		private string _attestedBy = string.Empty;
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}
		public int CertificateID
		{
			get
			{
				return _certificateID;
			}
			set
			{
				_certificateID = value;
			}
		}
		public int PrincipalID
		{
			get
			{
				return _principalID;
			}
			set
			{
				_principalID = value;
			}
		}
		public Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType PrivateKeyEncryptionType
		{
			get
			{
				return _privateKeyEncryptionType;
			}
			set
			{
				_privateKeyEncryptionType = value;
			}
		}
		public bool IsActiveForBeginDialog
		{
			get
			{
				return _isActiveForBeginDialog;
			}
			set
			{
				_isActiveForBeginDialog = value;
			}
		}
		public string IssuerName
		{
			get
			{
				return _issuerName;
			}
			set
			{
				_issuerName = value;
			}
		}
		public string CertSerialNumber
		{
			get
			{
				return _certSerialNumber;
			}
			set
			{
				_certSerialNumber = value;
			}
		}
		public byte[] Sid
		{
			get
			{
				return _sid;
			}
			set
			{
				_sid = value;
			}
		}
		public string StringSid
		{
			get
			{
				return _stringSid;
			}
			set
			{
				_stringSid = value;
			}
		}
		public string Subject
		{
			get
			{
				return _subject;
			}
			set
			{
				_subject = value;
			}
		}
		public System.DateTime ExpiryDate
		{
			get
			{
				return _expiryDate;
			}
			set
			{
				_expiryDate = value;
			}
		}
		public System.DateTime StartDate
		{
			get
			{
				return _startDate;
			}
			set
			{
				_startDate = value;
			}
		}
		public byte[] Thumbprint
		{
			get
			{
				return _thumbprint;
			}
			set
			{
				_thumbprint = value;
			}
		}
		public string AttestedBy
		{
			get
			{
				return _attestedBy;
			}
			set
			{
				_attestedBy = value;
			}
		}
		public SysCertificate()
		{
		}
		public SysCertificate(Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate SourceObject)
		{
			this.Container = SourceObject.Container;
			_name = SourceObject.Name;
			_certificateID = SourceObject.CertificateID;
			_principalID = SourceObject.PrincipalID;
			_privateKeyEncryptionType = SourceObject.PrivateKeyEncryptionType;
			_isActiveForBeginDialog = SourceObject.IsActiveForBeginDialog;
			_issuerName = SourceObject.IssuerName;
			_certSerialNumber = SourceObject.CertSerialNumber;
			_sid = SourceObject.Sid;
			_stringSid = SourceObject.StringSid;
			_subject = SourceObject.Subject;
			_expiryDate = SourceObject.ExpiryDate;
			_startDate = SourceObject.StartDate;
			_thumbprint = SourceObject.Thumbprint;
			_attestedBy = SourceObject.AttestedBy;
		}
		private SysCertificate(System.Data.IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}
		public override bool FromDataReader(System.Data.IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				_name = dataReader.GetString(0);
			}
			if (!dataReader.IsDBNull(1))
			{
				_certificateID = dataReader.GetInt32(1);
			}
			if (!dataReader.IsDBNull(2))
			{
				_principalID = dataReader.GetInt32(2);
			}
			if (!dataReader.IsDBNull(3))
			{
				_privateKeyEncryptionType = (Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType)dataReader.GetByte(3);
			}
			if (!dataReader.IsDBNull(4))
			{
				_isActiveForBeginDialog = dataReader.GetBoolean(4);
			}
			if (!dataReader.IsDBNull(5))
			{
				_issuerName = dataReader.GetString(5);
			}
			if (!dataReader.IsDBNull(6))
			{
				_certSerialNumber = dataReader.GetString(6);
			}
			if (!dataReader.IsDBNull(7))
			{
				long sidLength = dataReader.GetBytes(7, 0L, null, 0, 0);
				_sid = new byte[sidLength];
				sidLength = dataReader.GetBytes(7, 0L, _sid, 0, (int)sidLength);
			}
			if (!dataReader.IsDBNull(8))
			{
				_stringSid = dataReader.GetString(8);
			}
			if (!dataReader.IsDBNull(9))
			{
				_subject = dataReader.GetString(9);
			}
			if (!dataReader.IsDBNull(10))
			{
				_expiryDate = dataReader.GetDateTime(10);
			}
			if (!dataReader.IsDBNull(11))
			{
				_startDate = dataReader.GetDateTime(11);
			}
			if (!dataReader.IsDBNull(12))
			{
				long thumbprintLength = dataReader.GetBytes(12, 0L, null, 0, 0);
				_thumbprint = new byte[thumbprintLength];
				thumbprintLength = dataReader.GetBytes(12, 0L, _thumbprint, 0, (int)thumbprintLength);
			}
			if (!dataReader.IsDBNull(13))
			{
				_attestedBy = dataReader.GetString(13);
			}
			return !dataReader.Read();
		}
		public override bool IsEqualTo(Garvibex.SchemaEngine.SchemaElements.SysEntry entry, Garvibex.SchemaEngine.Configuration.ComparisonOptions options, System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifference> additionalDifferences, out System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceFields)
		{
			if (!(entry is Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate))
			{
				differenceFields = null;
				return false;
			}
			Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate otherCertificate = entry as Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate;
			System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differences = null;
			bool isEqual = true;
			if (!options.IgnoreObjectPrincipals)
			{
				string thisPrincipalName = this.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, this._principalID);
				string otherPrincipalName = otherCertificate.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, otherCertificate._principalID);
				if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(thisPrincipalName, otherPrincipalName, options.UseCaseSensitiveMatching))
				{
					if (differences == null)
					{
						differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
					}
					differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipalName, otherPrincipalName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
					isEqual = false;
				}
			}
			if (this._privateKeyEncryptionType != otherCertificate._privateKeyEncryptionType)
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("PrivateKeyEncryptionType", "private_key_encryption_type", this._privateKeyEncryptionType.ToString(), otherCertificate._privateKeyEncryptionType.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (this._isActiveForBeginDialog != otherCertificate._isActiveForBeginDialog)
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("IsActiveForBeginDialog", "is_active_for_begin_dialog", this._isActiveForBeginDialog.ToString(), otherCertificate._isActiveForBeginDialog.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._issuerName, otherCertificate._issuerName, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("IssuerName", "issuer_name", this._issuerName, otherCertificate._issuerName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._certSerialNumber, otherCertificate._certSerialNumber, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("CertSerialNumber", "cert_serial_number", this._certSerialNumber, otherCertificate._certSerialNumber, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareBytes(this._sid, otherCertificate._sid))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("Sid", "sid", (this._sid == null) ? string.Empty : System.BitConverter.ToString(this._sid), (otherCertificate._sid == null) ? string.Empty : System.BitConverter.ToString(otherCertificate._sid), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._stringSid, otherCertificate._stringSid, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("StringSid", "string_sid", this._stringSid, otherCertificate._stringSid, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._subject, otherCertificate._subject, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("Subject", "subject", this._subject, otherCertificate._subject, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (this._expiryDate != otherCertificate._expiryDate)
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("ExpiryDate", "expiry_date", this._expiryDate.ToString(), otherCertificate._expiryDate.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (this._startDate != otherCertificate._startDate)
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("StartDate", "start_date", this._startDate.ToString(), otherCertificate._startDate.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareBytes(this._thumbprint, otherCertificate._thumbprint))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("Thumbprint", "thumbprint", this._thumbprint.ToString(), otherCertificate._thumbprint.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._attestedBy, otherCertificate._attestedBy, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("AttestedBy", "attested_by", this._attestedBy, otherCertificate._attestedBy, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			differenceFields = differences;
			return isEqual;
		}
		[System.Xml.Serialization.XmlIgnore]
		internal override System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> ReferencedObjectsInternal
		{
			get
			{
				System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> referencedObjects = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>();
				Garvibex.SchemaEngine.SchemaElements.SysEntry principal = this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, this._principalID);
				if (principal != null)
				{
					referencedObjects.Add(principal);
				}
				return referencedObjects;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		internal override Garvibex.SchemaEngine.SchemaElements.SysEntry ParentObjectInternal
		{
			get
			{
				return this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, this._principalID);
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return this._certificateID;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return this._name;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return this._principalID;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass ObjectClass
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Certificate;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass.Certificate;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2005;
			}
		}
		public override bool IsTransactable(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
		{
			return true;
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Certificate";
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Certificates";
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get
			{
				return Garvibex.SchemaEngine.Properties.Resources.SysCertificate;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return this._certificateID > 255;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return true;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return false;
			}
		}
		public override Garvibex.SchemaEngine.Generation.ScriptStorage Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType generationType, Garvibex.SchemaEngine.Configuration.GenerationOptions options, Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new System.ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}
			System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(256);
			System.Collections.Generic.List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning> warnings = new System.Collections.Generic.List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning>(0);
			switch (generationType)
			{
			case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Drop:
			case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.DropPostCreate:
				stringBuilder.Append("DROP CERTIFICATE ");
				stringBuilder.Append(GarbeNix.Common.Sql.StringExtensions.DelimitSqlIdentifier(this._name));
				break;
			case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create:
			case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.CreatePostRestore:
				stringBuilder.Append("CREATE CERTIFICATE ");
				stringBuilder.AppendLine(GarbeNix.Common.Sql.StringExtensions.DelimitSqlIdentifier(this._name));
				string principalName = this.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, this._principalID);
				if (!string.IsNullOrEmpty(principalName))
				{
					stringBuilder.Append("AUTHORIZATION ");
					stringBuilder.AppendLine(GarbeNix.Common.Sql.StringExtensions.DelimitSqlIdentifier(principalName));
				}
				if (this._privateKeyEncryptionType == Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType.KeyIsEncryptedByAUserDefinedPassword)
				{
					stringBuilder.AppendLine("ENCRYPTION BY PASSWORD = 'strong_password'");
				}
				stringBuilder.Append("WITH SUBJECT = '");
				stringBuilder.Append(GarbeNix.Common.Sql.StringExtensions.EscapeSqlQuotes(this._subject));
				stringBuilder.Append("'");
				if (this._startDate != System.DateTime.MinValue)
				{
					stringBuilder.Append(", START_DATE = ");
					stringBuilder.Append(GarbeNix.Common.Sql.SqlObjectFormatter.GetFormattedSql(this._startDate, "datetime", false));
				}
				if (this._expiryDate != System.DateTime.MinValue)
				{
					stringBuilder.Append(", EXPIRY_DATE = ");
					stringBuilder.Append(GarbeNix.Common.Sql.SqlObjectFormatter.GetFormattedSql(this._expiryDate, "datetime", false));
				}
				stringBuilder.AppendLine(string.Empty);
				stringBuilder.Append(this._isActiveForBeginDialog ? "ACTIVE FOR BEGIN_DIALOG = ON" : "ACTIVE FOR BEGIN_DIALOG = OFF");
				warnings.Add(new Garvibex.SchemaEngine.Generation.ScriptGenerationWarning(Garvibex.SchemaEngine.Enumerations.ScriptGenerationWarningLevel.Critical, string.Format(System.Globalization.CultureInfo.CurrentCulture, Garvibex.SchemaEngine.Properties.Strings.SysCertificate_Certificates_cannot_be_scripted_accurately_due_to_the_limited_access_to_the_meta_data__Manual_intervention_will_be_required_for_certficate__0__, new object[]
				{
					this.ObjectDesriptiveName
				}), this));
				break;
			}
			return new Garvibex.SchemaEngine.Generation.ScriptStorage(new string[]
			{
				stringBuilder.ToString()
			}, warnings, this, serverVersion, generationType);
		}
		public override string GetPresenceCheckSql(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
		{
			System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(128);
			stringBuilder.Append("SELECT * FROM [sys].[certificates] ");
			stringBuilder.Append("WHERE ");
			stringBuilder.Append("[name] = '");
			stringBuilder.Append(GarbeNix.Common.Sql.StringExtensions.EscapeSqlQuotes(this._name));
			stringBuilder.Append("'");
			return stringBuilder.ToString();
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2005;
			}
		}
	}
}
