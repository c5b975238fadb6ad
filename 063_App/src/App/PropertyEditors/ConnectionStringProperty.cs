namespace App.PropertyEditors
{
    using System;
    using GarbeNix.Common.Sql.Helper;
    using GarbeNix.UI.PropertyGrid;
    using GarbeNix.UI.Sql.Dialog;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;
    using Telerik.WinControls.UI;

    /// <summary>
    /// Used to model connection strings and to edit those strings using <see cref="ConnectToDatabase" />.
    /// </summary>
    internal class ConnectionStringProperty : ValidatedPropertyStoreItem<string>
    {
        /// <summary>
        /// Mask put in place of a non-empty password in the displayed value. SetActualValue ignores
        /// any text that contains it, because that text is the masked display echoed back.
        /// </summary>
        private const string ObscuredPassword = "***********";

        private readonly string _defaultDatabaseName;
        private readonly bool _serverMode;

        /// <summary>
        /// Holds the real connection string, password included. base.Value holds only the masked
        /// copy shown in the grid.
        /// </summary>
        private string _value;

        /// <summary>
        /// Initializes a new <see cref="ConnectionStringProperty" />.
        /// </summary>
        /// <param name="propertyName">The name of the property.</param>
        /// <param name="displayName">The display name of the property.</param>
        /// <param name="value">The initial value of the property.</param>
        /// <param name="defaultValue">The default value of the property.</param>
        /// <param name="description">The description of the property.</param>
        /// <param name="category">The category of the property.</param>
        /// <param name="saveValue">A callback to save changes to the property.</param>
        /// <param name="saveDirtyValue">A callback to save preview changes to the property.</param>
        /// <param name="defaultDatabaseName">If <paramref name="serverMode" />, the database to default to when editing the value.</param>
        /// <param name="serverMode">The mode in which to edit the connection.  If <c>true</c>, this property models a server-only connection string.</param>
        public ConnectionStringProperty(string propertyName, string displayName, string value, string defaultValue, string description,
                                    string category, Action<string> saveValue, Action<string> saveDirtyValue, string defaultDatabaseName,
                                    bool serverMode) :
            base(propertyName, displayName, ObscurePassword(value), defaultValue, description, category, saveValue, saveDirtyValue)
        {
            // Kept unmasked here while the base receives the masked copy, so TypedValue still has
            // the real password.
            this._value = value;
            this._defaultDatabaseName = defaultDatabaseName;
            this._serverMode = serverMode;
            // Text typed into the grid is masked too, so the displayed value never shows a
            // password.
            Parse = new Func<object, string>(ObscurePassword);
        }

        /// <summary>
        /// Gets or sets the value of the item.
        /// </summary>
        public override object Value
        {
            get { return base.Value; }
            set
            {
                // Must run first, because the displayed value below is derived from the updated
                // _value.
                SetActualValue(value);
                // A null or empty actual value shows as empty rather than being masked.
                base.Value = (string.IsNullOrEmpty(this._value) ? string.Empty : ObscurePassword(this._value));
            }
        }

        /// <summary>
        /// Gets the actual value of the property, independently ignoring obscured passwords.
        /// </summary>
        protected override string TypedValue
        {
            // Returns the stored unmasked string, not the masked display value.
            get { return this._value; }
        }

        /// <summary>
        /// Creates an editor for the propety.
        /// </summary>
        /// <returns>The value editor for the property.</returns>
        public override IValueEditor CreateEditor()
        {
            return new FormDialogEditor<ConnectToDatabase>();
        }

        /// <summary>
        /// Initializes an editor for the propety.
        /// </summary>
        /// <param name="editor">The value editor for the property.</param>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned in other scope.")]
        public override void InitializeEditor(IValueEditor editor)
        {
            var control = editor as FormDialogEditor<ConnectToDatabase>;
            if (control != null)
            {
                // A new dialog is built each time it opens. It is seeded with the real value so it
                // has the password.
                control.CreateDialog = () =>
                {
                    var result = new ConnectToDatabase(_value);
                    // In server mode the dialog accepts a connection with no database. The default
                    // database name applies only outside server mode.
                    if (_serverMode)
                    {
                        result.AllowServerOnly = true;
                        result.DatabaseMode = false;
                    }
                    else if (!string.IsNullOrEmpty(_defaultDatabaseName))
                    {
                        result.SetDefaultDatabaseName(_defaultDatabaseName);
                    }
                    return result;
                };
                control.GetValueFromDialog = dlg =>
                {
                    // The real result is stored and the grid receives only the masked copy.
                    SetActualValue(dlg.Result);
                    return ObscurePassword(dlg.Result);
                };
            }
        }

        /// <summary>
        /// Validates the value of the property.
        /// </summary>
        /// <param name="value">The value to validate.</param>
        /// <param name="errorMessage">The error message.</param>
        /// <returns><c>true</c> if the value is valid, else <c>false</c>.</returns>
        protected override bool ValidateValue(string value, out string errorMessage)
        {
            var cs = ConnectionStringHelper.TryParseConnectionString(value, true);
            // Null means the text is neither a connection string nor a server name.
            if (cs == null)
            {
                errorMessage = "The value entered could not be interpreted as a connection string or server name.";
                return false;
            }

            var csb = new SqlConnectionStringBuilder(cs);
            // Outside server mode an Initial Catalog is required.
            if (!_serverMode && string.IsNullOrEmpty(csb.InitialCatalog))
            {
                errorMessage = "No database name was specified.";
                return false;
            }
            errorMessage = string.Empty;
            return true;
        }

        /// <summary>
        /// A non-string or empty input yields an empty string rather than null.
        /// </summary>
        private static string ObscurePassword(object value)
        {
            var s = value as string;
            if (!string.IsNullOrEmpty(s)) return ObscurePassword(s);
            return string.Empty;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Reviewed.")]
        private static string ObscurePassword(string value)
        {
            try
            {
                if (string.IsNullOrEmpty(value)) return null;
                var builder = new SqlConnectionStringBuilder(value);
                // Only a password that is present is replaced. For example, "Data
                // Source=x;Password=abc" becomes "Data Source=x;Password=***********".
                if (!string.IsNullOrEmpty(builder.Password)) builder.Password = ObscuredPassword;
                return builder.ConnectionString;
            }
            catch
            {
                // Text the builder cannot parse is shown as empty.
                return string.Empty;
            }
        }

        private void SetActualValue(object value)
        {
            var s = value as string;
            if (s != null && s.IndexOf(ObscuredPassword, StringComparison.Ordinal) >= 0) return;
            {
                // A recognised form is stored. Otherwise the raw text, possibly null, is stored.
                var parsed = ConnectionStringHelper.TryParseConnectionString(s, true);
                if (parsed != null)
                {
                    _value = parsed;
                    return;
                }
            }
            _value = s;
        }
    }
}
