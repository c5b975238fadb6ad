namespace GarbeNix.LegiTest.DataComparison {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings (Properties/ResourceStrings.resx).
    /// </summary>
    internal class ResourceStrings {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("GarbeNix.LegiTest.DataComparison.Properties.ResourceStrings", typeof(ResourceStrings).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string DifferenceLogger_AddRowValuesDescription_ {
            get { return ResourceManager.GetString("DifferenceLogger_AddRowValuesDescription_", resourceCulture); }
        }

        internal static string DifferenceLogger_AddRowValuesDescription_Row_with_key_s___0_ {
            get { return ResourceManager.GetString("DifferenceLogger_AddRowValuesDescription_Row_with_key_s___0_", resourceCulture); }
        }

        internal static string DifferenceLogger_AddRowValuesDescription_Row_with_unknown_key_s_ {
            get { return ResourceManager.GetString("DifferenceLogger_AddRowValuesDescription_Row_with_unknown_key_s_", resourceCulture); }
        }

        internal static string DifferenceLogger_DifferentRowsValueDescription_There_were_no_different_values_in_the_set_ {
            get { return ResourceManager.GetString("DifferenceLogger_DifferentRowsValueDescription_There_were_no_different_values_in_the_set_", resourceCulture); }
        }

        internal static string DifferenceLogger_GetKeyDescription_The_key_values_from_each_row_were___0_ {
            get { return ResourceManager.GetString("DifferenceLogger_GetKeyDescription_The_key_values_from_each_row_were___0_", resourceCulture); }
        }

        internal static string DifferenceLogger_GetKeyDescription_The_key_values_from_the_first__0__rows_were___1_ {
            get { return ResourceManager.GetString("DifferenceLogger_GetKeyDescription_The_key_values_from_the_first__0__rows_were___1_", resourceCulture); }
        }

        internal static string DifferenceLogger_GetKeyDescription_There_were_no_key_values_in_the_set_ {
            get { return ResourceManager.GetString("DifferenceLogger_GetKeyDescription_There_were_no_key_values_in_the_set_", resourceCulture); }
        }

        internal static string KeyColumnMapping_CreateComparer_The_selected_left_key_column_index_is_out_of_range_for_the_specified_grid_ {
            get { return ResourceManager.GetString("KeyColumnMapping_CreateComparer_The_selected_left_key_column_index_is_out_of_range_for_the_specified_grid_", resourceCulture); }
        }

        internal static string KeyColumnMapping_CreateComparer_The_selected_right_key_column_index_is_out_of_range_for_the_specified_grid_ {
            get { return ResourceManager.GetString("KeyColumnMapping_CreateComparer_The_selected_right_key_column_index_is_out_of_range_for_the_specified_grid_", resourceCulture); }
        }
    }
}
