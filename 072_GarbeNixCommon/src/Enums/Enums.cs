/*
 * Shared enumerations for comparison operators, file-system and SSIS object kinds, package
 * locations, license type, and SQL Server and SSIS settings and states. Most begin with Unknown at
 * the default value 0, so an unset field reads as Unknown.
 */
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Enums
{
    public enum ComparisonType
    {
        Unknown,
        Equals,
        NotEquals,
        GreaterThan,
        GreaterThanOrEqualTo,
        LesserThan,
        LesserThanOrEqualTo,
        StartsWith,
        EndsWith,
        Contains,
        IsNull,
        IsNotNull
    }

    /// <summary>
    /// Values are implicit, so inserting a member before the end shifts every later number.
    /// </summary>
    public enum FileSystemObjectType
    {
        Unknown,
        File,
        Folder,
        Drive,
        SqlServerInstance,
        SsisCatalog,
        SsisCatalogFolder,
        SsisCatalogProject,
        SsisCatalogFile,
        SsisProject,
        SsisSolution,
        CatalogPackage,
        CatalogPackageGroup,
        CatalogProject,
        Directory,
        SqlServer,
        SsisPackageInCatalog,
        SsisPackageInFolder,
        SsisProjectInCatalog,
        SsisProjectInLegacyFileDeployment,
        SsisProjectInPackageDeployment
    }

    public enum PackageLocation
    {
        Unknown,
        FileSystem,
        SsisProject,
        SsisSolution,
        SqlServer,
        SqlPackageStore,
        SqlPackageCatalog,
		CompiledProject,
        File,
        SsisCatalog,
        SsisServer
    }

    /// <summary>
    /// No Unknown member: Full is 0, so an unset field reads as Full.
    /// </summary>
    public enum AlsavioLicenseType
    {
        Full,
        ReadOnly
    }

    public enum SqlServerRecoveryModel
    {
        Unknown,
        Simple,
        BulkLogged,
        Full
    }

    /// <summary>
    /// Explicit values skip and repeat, so members are neither dense nor all distinct.
    /// </summary>
    public enum SqlServerVersion
    {
        Unknown,
        UnknownDueToPasswordEncryption,
        /// <summary>
        /// Values match the year in the name, for example (int)Sql2008 is 2008, so the yearly
        /// members compare in year order by number.
        /// </summary>
        Sql2000 = 2000,
        Sql2005 = 2005,
        Sql2008 = 2008,
        Sql2012 = 2012,
        Sql2014 = 2014,
        Sql2016 = 2016,
        SqlAzure = 10000,
        /// <summary>
        /// Implicitly SqlAzure + 1, that is 10001; Sql2017 gets 2017 only because it is set
        /// explicitly.
        /// </summary>
        Encrypted,
        Sql2017 = 2017,
        /// <summary>
        /// Aliases share the Sql values, so ToString on 2008 may return Sql2008 or Ssis2008; there
        /// is no Ssis2017.
        /// </summary>
        Ssis2000 = Sql2000,
        Ssis2005 = Sql2005,
        Ssis2008 = Sql2008,
        Ssis2012 = Sql2012,
        Ssis2014 = Sql2014,
        Ssis2016 = Sql2016
    }

	/// <summary>
	/// Explicit numbers with gaps: 15 still casts to this type but matches no member, so
	/// Enum.IsDefined returns false.
	/// </summary>
	public enum SsisCatalogEventMessageType
	{
		Unknown = 0,
		PreValidate = 10,
		PostValidate = 20,
		PreExecute = 30,
		PostExecute = 40,
		StatusChange = 50,
		Progress = 60,
		Information = 70,
		VariableValueChanged = 80,
		Diagnostic = 90,
		QueryCancel = 100,
		Warning = 110,
		Error = 120,
		TaskFailed = 130,
		DiagnosticEx = 140,
		Custom = 200,
		NonDiagnostic = 400
	}

    public enum SsisConnectionType
    {
        Unknown,
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Udl", Justification = "Reviewed")]
        Udl,
        OleDb,
        Odbc,
        Ado,
        AdoNet,
        AdoNetSql,
        AdoNetOdbc,
        Excel,
        FlatFile,
        File,
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi", Justification = "Reviewed")]
        MultiFlatFile,
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi", Justification = "Reviewed")]
        MultiFile,
        SqlMobile,
        MSOlap90,
        MSOlap100,
        SmoServer,
        Ftp,
        Http,
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Msmq", Justification = "Reviewed")]
        Msmq,
        Smtp,
        Wmi
    }

    /// <summary>
    /// Each status has a fixed explicit number, so reordering members would not change them.
    /// </summary>
    public enum SsisExecutionStatus
    {
        Unknown = 0,
        Created = 1,
        Running = 2,
        Canceled = 3,
        Failed = 4,
        Pending = 5,
        EndedUnexpectedly = 6,
        Succeeded = 7,
        Stopping = 8,
        Completed = 9
    }

    public enum SsisPackageConfigurationType
    {
        Unknown,
        NoConfiguration,
        PackageFileConfiguration,
        PackageStoredConfiguration,
        PackageParameters,
        ProjectParameters
    }

    public enum SsisPackageProtectionLevel
    {
		/// <summary>
		/// Starting at -1 makes the implicit members DontSaveSensitive 0 and
		/// EncryptSensitiveWithUserKey 1, up to ServerStorage 5.
		/// </summary>
		Unknown = -1,
        [SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Dont", Justification = "Used by SSIS")]
        DontSaveSensitive,
        EncryptSensitiveWithUserKey,
        EncryptSensitiveWithPassword,
        EncryptAllWithPassword,
        EncryptAllWithUserKey,
        ServerStorage
    }

	/// <summary>
	/// No Unknown member; default(SsisParameterType) is Project.
	/// </summary>
	public enum SsisParameterType
	{
		Project = 0,
		Package = 1
	}

    /// <summary>
    /// Implicit values; Success is 0 and so the default.
    /// </summary>
    public enum SsisPrecedenceConstraintValueType
    {
        Success,
        Failure,
        Completion
    }
}
