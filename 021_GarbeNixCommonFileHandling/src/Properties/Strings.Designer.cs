namespace GarbeNix.Common.FileHandling.Properties {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Strings() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("GarbeNix.Common.FileHandling.Properties.Strings", typeof(Strings).Assembly);
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Column {0}.
        /// </summary>
        internal static string ArrayTypeProber_Columns_Column__0_ {
            get {
                return ResourceManager.GetString("ArrayTypeProber_Columns_Column__0_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comma.
        /// </summary>
        internal static string DelimitedFileInformation_GetSafeName_Comma {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_GetSafeName_Comma", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Double quote.
        /// </summary>
        internal static string DelimitedFileInformation_GetSafeName_Double_quote {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_GetSafeName_Double_quote", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Null.
        /// </summary>
        internal static string DelimitedFileInformation_GetSafeName_Null {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_GetSafeName_Null", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Pipe.
        /// </summary>
        internal static string DelimitedFileInformation_GetSafeName_Pipe {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_GetSafeName_Pipe", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Single quote.
        /// </summary>
        internal static string DelimitedFileInformation_GetSafeName_Single_quote {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_GetSafeName_Single_quote", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Space.
        /// </summary>
        internal static string DelimitedFileInformation_GetSafeName_Space {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_GetSafeName_Space", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tab.
        /// </summary>
        internal static string DelimitedFileInformation_GetSafeName_Tab {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_GetSafeName_Tab", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Delimiter: {0} - Quote: {1} - Score: {2}.
        /// </summary>
        internal static string DelimitedFileInformation_ToString_Delimiter___0____Quote___1____Score___2_ {
            get {
                return ResourceManager.GetString("DelimitedFileInformation_ToString_Delimiter___0____Quote___1____Score___2_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Error while trying to convert value &apos;{0}&apos; to type &apos;{1}&apos; for column &apos;{2}&apos;.
        /// </summary>
        internal static string FlatFileDataReader_GetValue_Error_while_trying_to_convert_value___0___to_type___1___for_column___2__ {
            get {
                return ResourceManager.GetString("FlatFileDataReader_GetValue_Error_while_trying_to_convert_value___0___to_type___1___for_column___2__", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Value is null. This operation cannot be performed..
        /// </summary>
        internal static string FlatFileDataReader_ValidateCurrentRowValueIndex_Value_is_null__This_operation_cannot_be_performed_ {
            get {
                return ResourceManager.GetString("FlatFileDataReader_ValidateCurrentRowValueIndex_Value_is_null__This_operation_cannot_be_performed_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Operation is not valid before data has been read.
        /// </summary>
        internal static string FlatFileDataReader_ValidateCurrentRow_Operation_is_not_valid_before_data_has_been_read {
            get {
                return ResourceManager.GetString("FlatFileDataReader_ValidateCurrentRow_Operation_is_not_valid_before_data_has_been_read", resourceCulture);
            }
        }
    }
}
