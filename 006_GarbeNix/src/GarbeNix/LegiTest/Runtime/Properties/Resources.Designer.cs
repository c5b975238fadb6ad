namespace GarbeNix.LegiTest.Runtime.Properties {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings (Resources.resx).
    /// </summary>
    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("GarbeNix.LegiTest.Runtime.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string ExpectedFailureMismatchException_BuildMessage___0__ {
            get { return ResourceManager.GetString("ExpectedFailureMismatchException_BuildMessage___0__", resourceCulture); }
        }

        internal static string ExpectedFailureMismatchException_BuildMessage___or__0_ {
            get { return ResourceManager.GetString("ExpectedFailureMismatchException_BuildMessage___or__0_", resourceCulture); }
        }

        internal static string ExpectedFailureMismatchException_BuildMessage_Expected_exception_of_type__0___but_was___1__ {
            get { return ResourceManager.GetString("ExpectedFailureMismatchException_BuildMessage_Expected_exception_of_type__0___but_was___1__", resourceCulture); }
        }

        internal static string ExpectedFailureMismatchException_BuildMessage_No_expected_types_provided {
            get { return ResourceManager.GetString("ExpectedFailureMismatchException_BuildMessage_No_expected_types_provided", resourceCulture); }
        }

        internal static string ExpectedFailureMismatchException_BuildMessage_Null {
            get { return ResourceManager.GetString("ExpectedFailureMismatchException_BuildMessage_Null", resourceCulture); }
        }
    }
}
