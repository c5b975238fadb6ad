namespace App.PropertyEditors
{
    /// <summary>
    ///   A strongly-typed resource class for the validation messages of the property editors
    ///   (ValidationMessages.resx).
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class ValidationMessages {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal ValidationMessages() {
        }
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("App.PropertyEditors.ValidationMessages", typeof(ValidationMessages).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string Global_AllFilesFilter {
            get {
                return ResourceManager.GetString("Global_AllFilesFilter", resourceCulture);
            }
        }
        
        internal static string Global_ItemMustHaveAValue {
            get {
                return ResourceManager.GetString("Global_ItemMustHaveAValue", resourceCulture);
            }
        }
        
        internal static string ValidatableDropDownListProperty_CouldNotInterpretValue {
            get {
                return ResourceManager.GetString("ValidatableDropDownListProperty_CouldNotInterpretValue", resourceCulture);
            }
        }
        
        internal static string ValidatableFolderProperty_ValueMustBeExistingFile {
            get {
                return ResourceManager.GetString("ValidatableFolderProperty_ValueMustBeExistingFile", resourceCulture);
            }
        }
        
        internal static string ValidatableFolderProperty_ValueMustBeExistingPath {
            get {
                return ResourceManager.GetString("ValidatableFolderProperty_ValueMustBeExistingPath", resourceCulture);
            }
        }
        
        internal static string ValidatableNumericProperty_ValueHasMaximumValue {
            get {
                return ResourceManager.GetString("ValidatableNumericProperty_ValueHasMaximumValue", resourceCulture);
            }
        }
        
        internal static string ValidatableNumericProperty_ValueHasMinimumValue {
            get {
                return ResourceManager.GetString("ValidatableNumericProperty_ValueHasMinimumValue", resourceCulture);
            }
        }
        
        internal static string ValidatableStringProperty_ValueDidNotMatchPattern {
            get {
                return ResourceManager.GetString("ValidatableStringProperty_ValueDidNotMatchPattern", resourceCulture);
            }
        }
        
        internal static string ValidatedPropertyStoreItem_CouldNotInterpretValue {
            get {
                return ResourceManager.GetString("ValidatedPropertyStoreItem_CouldNotInterpretValue", resourceCulture);
            }
        }
    }
}
