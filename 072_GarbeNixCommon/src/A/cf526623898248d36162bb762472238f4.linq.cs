namespace A
{
  /// <summary>
  ///   A strongly-typed resource class, for looking up localized strings, etc.
  /// </summary>
  [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
  [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
  internal class cf526623898248d36162bb762472238f4 {
    
    /// <summary>
    /// This is null until ResourceManager is first read.
    /// </summary>
    private static global::System.Resources.ResourceManager resourceMan;

    /// <summary>
    /// While this is null, GetString falls back to the current thread's CurrentUICulture.
    /// </summary>
    private static global::System.Globalization.CultureInfo resourceCulture;

    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
    internal cf526623898248d36162bb762472238f4() {
    }

    /// <summary>
    ///   Returns the cached ResourceManager instance used by this class.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    internal static global::System.Resources.ResourceManager ResourceManager {
      get {
        // This is created lazily without a lock. Concurrent first calls may each build a manager,
        // and the last assignment is kept. Each manager reads the same resources.
        if (object.ReferenceEquals(resourceMan, null)) {
          // Bound to the "A.cf526623898248d36162bb762472238f4" base name in this assembly.
          // Renaming the class or namespace without renaming the embedded resource breaks every
          // lookup below.
          global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("A.cf526623898248d36162bb762472238f4", typeof(cf526623898248d36162bb762472238f4).Assembly);
          resourceMan = temp;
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
      // Setting this affects every property of this class for all threads, because the field is
      // static.
      set {
        resourceCulture = value;
      }
    }
    
    internal static string ActivationResponseKey_MaintenanceExpiryText__Maintenance_expires__0_d__ {
      get {
        // GetString returns null when the key has no entry in the neutral or fallback resources.
        // Callers receive that null unchanged.
        return ResourceManager.GetString("ActivationResponseKey_MaintenanceExpiryText__Maintenance_expires__0_d__", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ApplicationTrialer_N_A {
      get {
        return ResourceManager.GetString("ApplicationTrialer_N_A", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ApplicationTrialer_Trial {
      get {
        return ResourceManager.GetString("ApplicationTrialer_Trial", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// This pairs with ApplicationTrialer_Trial_SingularDayLeft. Both are read with the same
    /// culture rule.
    /// </summary>
    internal static string ApplicationTrialer_Trial_PluralDaysLeft {
      get {
        return ResourceManager.GetString("ApplicationTrialer_Trial_PluralDaysLeft", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// Only the stored text is returned. Choosing between this and the plural entry is left to the
    /// caller.
    /// </summary>
    internal static string ApplicationTrialer_Trial_SingularDayLeft {
      get {
        return ResourceManager.GetString("ApplicationTrialer_Trial_SingularDayLeft", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string AttributeValueNotFound {
      get {
        return ResourceManager.GetString("AttributeValueNotFound", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string AttributeValueNotInCorrectFormat {
      get {
        return ResourceManager.GetString("AttributeValueNotInCorrectFormat", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_FatalError {
      get {
        return ResourceManager.GetString("ClientLicenseManager_FatalError", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_FatalErrorWMI {
      get {
        return ResourceManager.GetString("ClientLicenseManager_FatalErrorWMI", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_Invalid_environment {
      get {
        return ResourceManager.GetString("ClientLicenseManager_Invalid_environment", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_Invalid_license_block {
      get {
        return ResourceManager.GetString("ClientLicenseManager_Invalid_license_block", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_Invalid_sign {
      get {
        return ResourceManager.GetString("ClientLicenseManager_Invalid_sign", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_The_specified_license_is_invalid_ {
      get {
        return ResourceManager.GetString("ClientLicenseManager_The_specified_license_is_invalid_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_The_specified_license_is_not_valid_for_this_application_ {
      get {
        return ResourceManager.GetString("ClientLicenseManager_The_specified_license_is_not_valid_for_this_application_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_Unable_to_create_license_directory___0_ {
      get {
        return ResourceManager.GetString("ClientLicenseManager_Unable_to_create_license_directory___0_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ClientLicenseManager_Unable_to_write_license_to_file___0_ {
      get {
        return ResourceManager.GetString("ClientLicenseManager_Unable_to_write_license_to_file___0_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string CompositionCache_SetCacheFilePath_Directory_for_cache_file_path_must_exist {
      get {
        return ResourceManager.GetString("CompositionCache_SetCacheFilePath_Directory_for_cache_file_path_must_exist", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string Could_not_find_an_unused_name {
      get {
        return ResourceManager.GetString("Could_not_find_an_unused_name", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string CouldNotFileTheFileWithFullPath {
      get {
        return ResourceManager.GetString("CouldNotFileTheFileWithFullPath", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string DayAbbreviation {
      get {
        return ResourceManager.GetString("DayAbbreviation", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string DeserializeTheValueCouldNotBeDeserialized {
      get {
        return ResourceManager.GetString("DeserializeTheValueCouldNotBeDeserialized", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string DirectoryNotFoundWithFullPath {
      get {
        return ResourceManager.GetString("DirectoryNotFoundWithFullPath", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string EnumerableOfIFileTypeExtensions_All_files {
      get {
        return ResourceManager.GetString("EnumerableOfIFileTypeExtensions_All_files", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// The key differs from EnumerableOfIFileTypeExtensions_All_files only by the trailing
    /// underscore. The two are separate entries.
    /// </summary>
    internal static string EnumerableOfIFileTypeExtensions_All_files_ {
      get {
        return ResourceManager.GetString("EnumerableOfIFileTypeExtensions_All_files_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string EnumerableOfIFileTypeExtensions_All_supported_file_types {
      get {
        return ResourceManager.GetString("EnumerableOfIFileTypeExtensions_All_supported_file_types", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string FileType_SsisCompiledProject {
      get {
        return ResourceManager.GetString("FileType_SsisCompiledProject", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string FileType_SsisConfiguration {
      get {
        return ResourceManager.GetString("FileType_SsisConfiguration", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string FileType_SsisPackage {
      get {
        return ResourceManager.GetString("FileType_SsisPackage", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string FileType_SsisProject {
      get {
        return ResourceManager.GetString("FileType_SsisProject", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string FileType_VisualStudioSolution {
      get {
        return ResourceManager.GetString("FileType_VisualStudioSolution", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// Only the message text lives here. The height check itself is not performed by this class.
    /// </summary>
    internal static string GraphSize_Height_Height_must_be_a_positive_value_greater_than_or_equal_to_zero {
      get {
        return ResourceManager.GetString("GraphSize_Height_Height_must_be_a_positive_value_greater_than_or_equal_to_zero", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// Only the message text lives here. The width check itself is not performed by this class.
    /// </summary>
    internal static string GraphSize_Width_Width_must_be_a_positive_value_greater_than_or_equal_to_zero {
      get {
        return ResourceManager.GetString("GraphSize_Width_Width_must_be_a_positive_value_greater_than_or_equal_to_zero", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string HotKeysFileLoadWarning_FileCorrupt {
      get {
        return ResourceManager.GetString("HotKeysFileLoadWarning_FileCorrupt", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string HourAbbreviation {
      get {
        return ResourceManager.GetString("HourAbbreviation", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string InstanceNotCreatedYet {
      get {
        return ResourceManager.GetString("InstanceNotCreatedYet", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string LicenseException_DefaultMessage {
      get {
        return ResourceManager.GetString("LicenseException_DefaultMessage", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string LoadWarning_DefaultValueUsed {
      get {
        return ResourceManager.GetString("LoadWarning_DefaultValueUsed", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string LoadWarning_FileCorrupt {
      get {
        return ResourceManager.GetString("LoadWarning_FileCorrupt", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string LoadWarning_ValueNotAvailable {
      get {
        return ResourceManager.GetString("LoadWarning_ValueNotAvailable", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string LocalDisk {
      get {
        return ResourceManager.GetString("LocalDisk", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string LockedFileLoadWarning_FileLocked {
      get {
        return ResourceManager.GetString("LockedFileLoadWarning_FileLocked", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string MinuteAbbreviation {
      get {
        return ResourceManager.GetString("MinuteAbbreviation", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// This pairs with ZeroSeconds, SecondAbbreviation and SecondsAbbreviation. No selection by
    /// count happens here.
    /// </summary>
    internal static string OneSecond {
      get {
        return ResourceManager.GetString("OneSecond", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string OptionCategoryCollection_FeatureContentDescription {
      get {
        return ResourceManager.GetString("OptionCategoryCollection_FeatureContentDescription", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string OptionCategoryCollection_FeatureLevelOptions {
      get {
        return ResourceManager.GetString("OptionCategoryCollection_FeatureLevelOptions", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string OptionCategoryCollection_FeatureOptions {
      get {
        return ResourceManager.GetString("OptionCategoryCollection_FeatureOptions", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ParameterValueInvalid {
      get {
        return ResourceManager.GetString("ParameterValueInvalid", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// This is returned as stored. Any concatenation with a word is done by the caller.
    /// </summary>
    internal static string PluralS {
      get {
        return ResourceManager.GetString("PluralS", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string SecondAbbreviation {
      get {
        return ResourceManager.GetString("SecondAbbreviation", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string SecondsAbbreviation {
      get {
        return ResourceManager.GetString("SecondsAbbreviation", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string SelectSqlServerPostedMessage_SelectSqlServerPostedMessage_Connection_string_is_not_in_a_valid_format___0_ {
      get {
        // The key is split only for line length. The joined text must still equal the resource key
        // character for character.
        return ResourceManager.GetString("SelectSqlServerPostedMessage_SelectSqlServerPostedMessage_Connection_string_is_not_in_a_v" +
                "alid_format___0_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string SsrsFileLocation_DeserializeInternal_Location_was_not_the_correct_type_ {
      get {
        return ResourceManager.GetString("SsrsFileLocation_DeserializeInternal_Location_was_not_the_correct_type_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string Stopped {
      get {
        return ResourceManager.GetString("Stopped", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    /// <summary>
    /// The key names a pairing rule for qualifiers. This getter only returns the message.
    /// </summary>
    internal static string StringExtensions_Split_Qualifiers_must_be_entered_in_pairs_ {
      get {
        return ResourceManager.GetString("StringExtensions_Split_Qualifiers_must_be_entered_in_pairs_", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string Unknown {
      get {
        return ResourceManager.GetString("Unknown", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
    
    internal static string ZeroSeconds {
      get {
        return ResourceManager.GetString("ZeroSeconds", cf526623898248d36162bb762472238f4.resourceCulture);
      }
    }
  }
}
