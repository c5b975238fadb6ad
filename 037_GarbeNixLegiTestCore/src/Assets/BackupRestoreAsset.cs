using System;
using System.Linq;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.UI;
using System.CodeDom;
using GarbeNix.LegiTest.HostIntegration;

namespace GarbeNix.LegiTest.Core.Assets
{   
    /// <summary>
    /// Representation of a native t-sql BACKUP or RESTORE.<br />
    /// This will generate a t-sql query in the following form:<br />
    /// BACKUP DATABASE [{databaseName}] TO DISK = '{backupFileName}'
    /// </summary>
    public class BackupRestoreAsset : StringAsset
    {
        /// <summary>
        /// The display name.
        /// </summary>
        internal const string DisplayName = "T-SQL Backup / Restore";
        
        /// <summary>
        /// Gets the unique identifier for this asset.
        /// </summary>
        public static readonly Guid UniqueAssetTypeId = new Guid("BCD4C0BE-60BD-4182-981E-CD7B576E4420");

        /// <summary>
        /// Gets the value of this t-sql query.
        /// Setting the value has no effect.
        /// </summary>
        public override string Value
        {
            // The text is rebuilt from IsBackup, DatabaseName and FileName on every read, so
            // changing any of them changes the value at once.
            get { return GenerateSql(); } // Always generated, should not be editable
            // The setter is left empty so assignments from the base class or from deserialization
            // are silently dropped instead of overwriting the generated text.
            protected set { } // Unsupported set, using a method instead which will generate the SQL from the other properties
        }

        /// <summary>
        /// Gets or sets whether or not this backup/restore is a backup or a restore.
        /// </summary>
        public Boolean IsBackup { get; set; }

        /// <summary>
        /// Gets or sets the name of the database to backup or restore.
        /// </summary>
        public String DatabaseName
        {
            get;
            set;
        }

        private const string JsonNameKeyDatabaseName = "databaseName";

        /// <summary>
        /// Gets or sets the name of the backup file.
        /// </summary>
        public String FileName
        {
            get;
            set;
        }

        private const string JsonNameKeyFileName = "fileName";
        private const string JsonNameKeyIsBackup = "isBackup";

        /// <summary>
        /// Assigns the required fields when this class is instantiated.
        /// </summary>
        public BackupRestoreAsset()
            : base(DisplayName, UniqueAssetTypeId, CoreAssetGroups.Queries)
        {
            // A new asset defaults to a backup; ReadAssetMetadata overwrites this only when the
            // isBackup attribute parses.
            IsBackup = true;
            TestCategory = Categories.SqlTestCategory.Instance;
            IconGeometry = "M5.5240001,7.4460001 L5.5180001,13.141 11.295999,13.141 11.303,7.4460001 z M8.4160003,5.2459998 C8.2349996,5.2459998 8.0089998,5.3169999 7.7309999,5.4299998 7.5700001,5.4959998 7.3930001,5.5749998 7.1950001,5.6630001 7.183,5.6680002 7.1709999,5.6729999 7.1589999,5.678 7.0079998,5.7459998 6.8449997,5.8179998 6.6709999,5.8930001 6.4970002,5.967 6.2979998,6.046 6.1220002,6.1160002 5.9679999,6.177 5.736,6.27 5.525,6.3610001 L5.525,6.5869999 11.303,6.5869999 11.303,6.3579998 C11.085,6.263 10.847,6.1680002 10.686,6.1040001 10.503,6.0320001 10.314,5.9559999 10.142,5.8829999 9.9759998,5.8130002 9.821,5.7449999 9.6709995,5.678 9.6499996,5.6690001 9.6280002,5.6599998 9.6079997,5.6500001 9.4209995,5.5669999 9.2519998,5.493 9.1000003,5.4299998 8.8229999,5.3169999 8.5989999,5.2459998 8.4160003,5.2459998 z M8.4160003,4.3870001 C8.7670001,4.3870001 9.1079997,4.506 9.4250001,4.6339998 9.5839996,4.6999998 10.479,5.0929999 10.479,5.0929999 10.643,5.1630001 10.825,5.2350001 11.002,5.3049998 11.119,5.3520002 11.226,5.395 11.324,5.4349999 11.785,5.4460001 12.156,5.8200002 12.156,6.283 L12.156,13.146 C12.156,13.616 11.774,14 11.303,14 L5.5180001,14 C5.0469999,14 4.6649999,13.616 4.6649999,13.146 L4.6649999,6.283 C4.6649999,5.8130002 5.0469999,5.4299998 5.5180001,5.4299998 L5.5279998,5.4299998 C5.6220002,5.3930001 5.697,5.3600001 5.8049998,5.3169999 6.0009999,5.2389998 6.1779999,5.1690001 6.3330001,5.1030002 L6.8109998,4.8940001 C7.0640001,4.7800002 7.243,4.7010002 7.407,4.6339998 7.723,4.506 8.0640001,4.3870001 8.4160003,4.3870001 z M4.894,0 C7.651,0 9.8520002,1.072 9.8520002,2.4400001 L9.8520002,3.266 C9.4440002,3.1059999 8.9639997,2.9549999 8.4160003,2.9549999 7.815,2.9549999 7.295,3.1340001 6.8689999,3.3069999 6.6919999,3.3789999 6.4999999,3.464 6.2350001,3.582 L5.769,3.7869999 C5.6319999,3.845 5.1869997,4.0229998 5.1869997,4.0229998 4.7220001,4.0900002 4.309,4.3039999 3.9779999,4.6079998 2.9820001,4.4980001 2.0969998,4.2199998 1.442,3.862 L1.4409999,6.902 1.4409999,11.366 C1.5089999,11.58 2.117,12.016 3.233,12.256 L3.233,13.146 C3.233,13.349 3.269,13.544 3.3189999,13.732 1.355,13.405 -5.9604641E-08,12.489 3.5527137E-15,11.382 L3.5527137E-15,2.4400001 C-5.9604641E-08,1.0599999 2.173,0 4.894,0 z";
        }

        /// <summary>
        /// Validation to check for whitespace database and file names.
        /// </summary>
        /// <param name="parameterProvider">The parameter provider.</param>
        /// <returns></returns>
        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(
                errors =>
                    {
                        // Whitespace-only names count as missing, since they would still yield
                        // syntactically valid but useless SQL.
                        if (String.IsNullOrWhiteSpace(DatabaseName))
                        {
                            errors.Add("No database name entered");
                        }

                        if (String.IsNullOrWhiteSpace(FileName))
                        {
                            errors.Add("No file name entered");
                        }
                    });
        }

        /// <summary>
        /// Writes the asset data to the XML file on disk.
        /// </summary>
        /// <param name="element">XElement created as a container for the variable amount of properties to serialize.</param>
        protected override void WriteAssetMetadata(XElement element)
        {
            base.WriteAssetMetadata(element);

            // The attribute names share the JsonNameKey constants with ReadAssetMetadata, so
            // renaming one breaks reading files written earlier.
            element.Add(DatabaseName.ToXAttribute(JsonNameKeyDatabaseName));
            element.Add(FileName.ToXAttribute(JsonNameKeyFileName));
            element.Add(IsBackup.ToXAttribute(JsonNameKeyIsBackup));
        }

        /// <summary>
        /// Reads the asset data from an XML file on disk.
        /// </summary>
        /// <param name="element">XElement created from a string file using the "Load" method.</param>
        protected override void ReadAssetMetadata(XElement element)
        {
            base.ReadAssetMetadata(element);

            DatabaseName = element.GetChildAttributeValue(JsonNameKeyDatabaseName);
            FileName = element.GetChildAttributeValue(JsonNameKeyFileName);
            // IsBackup is assigned only through the parser callback, so an absent or unparsable
            // attribute leaves the current value in place.
            element.ParseChildAttribute(JsonNameKeyIsBackup, XAttributeParsers.Boolean(x => IsBackup = x));
        }

        private string GenerateSql()
        {
            // The database name sits inside square brackets and the file name inside single
            // quotes, which decides how each one is escaped below.
            string sqlTemplate = IsBackup ? 
                "BACKUP DATABASE [{0}] TO DISK = '{1}'" : 
                "RESTORE DATABASE [{0}] FROM DISK = '{1}'";

            // Doubling "]" and "'" keeps each value inside its delimiter; for example a database
            // named a]b becomes [a]]b] and a file O'Neil.bak becomes 'O''Neil.bak'. Null values
            // become empty strings, so the query text is always produced, even though Validate
            // reports them. Invariant culture keeps the formatting independent of the machine
            // locale.
            return String.Format(System.Globalization.CultureInfo.InvariantCulture, sqlTemplate,
                (DatabaseName ?? String.Empty).Replace("]", "]]"),
                (FileName ?? String.Empty).Replace("'", "''"));
        }
    }
}
