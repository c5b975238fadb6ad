namespace GarbeNix.LegiTest.Core.Properties {
    using System;
    
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    public partial class Strings {
        
        /// <summary>
        ///   Looks up a localized string similar to XML Errors.
        /// </summary>
        public static string XmlCompareResult_XmlCompareResult_XmlErrors {
            get {
                return ResourceManager.GetString("XmlCompareResult_XmlCompareResult_XmlErrors", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to
        ///{0} Failure
        ///Errors:
        ///{1}
        ///..
        /// </summary>
        public static string XmlCompareResultMessageFormat {
            get {
                return ResourceManager.GetString("XmlCompareResultMessageFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to A string resource that contains the expected XML with which to compare the actual XML..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_A_string_resource_that_contains_the_expected_Xml_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_A_string_resource_that_contains_the_expected_Xml_" +
                        "", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to A string resource that contains the Xml to be compared against the expected Xml.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_A_string_resource_that_contains_the_Xml_to_be_compared_against_the_expected_Xml {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_A_string_resource_that_contains_the_Xml_to_be_compar" +
                        "ed_against_the_expected_Xml", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Actual Xml Resource Key.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Actual_Xml_Resource_Key {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Actual_Xml_Resource_Key", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Actual XPath Comparison.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Actual_XPath_Comparison {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Actual_XPath_Comparison", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Actual XPath Exclusion.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Actual_XPath_Exclusion {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Actual_XPath_Exclusion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Compare Attribute Order.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Compare_Attribute_Order {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Compare_Attribute_Order", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Compare two XML Strings.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Compare_two_Xml_strings {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Compare_two_Xml_strings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected Xml Resource Key.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Expected_Xml_Resource_Key {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Expected_Xml_Resource_Key", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected XPath Comparison.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Expected_XPath_Comparison {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Expected_XPath_Comparison", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected XPath Exclusion.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Expected_XPath_Exclusion {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Expected_XPath_Exclusion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore Element Order.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Ignore_Element_Order {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Ignore_Element_Order", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore WhiteSpace.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Ignore_WhiteSpace {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Ignore_WhiteSpace", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignores the order of elements..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Ignores_the_order_of_elements_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Ignores_the_order_of_elements_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignores the spacing in the XML..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Ignores_the_spacing_in_the_XML_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Ignores_the_spacing_in_the_XML_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Includes order of attributes in the comparison..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Includes_order_of_attributes_in_the_comparison_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Includes_order_of_attributes_in_the_comparison_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Spcify which part of the Actual XML should be ignored during comparison..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Spcify_which_part_of_the_Actual_XML_should_be_ignored_during_comparison_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Spcify_which_part_of_the_Actual_XML_should_be_ignored" +
                        "_during_comparison_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Spcify which part of the Expected XML should be ignored during comparison..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Spcify_which_part_of_the_Expected_XML_should_be_ignored_during_comparison_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Spcify_which_part_of_the_Expected_XML_should_be_igno" +
                        "red_during_comparison_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Specify which part of the actual XML to use for the comparison..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Specify_which_part_of_the_actual_XML_to_use_for_the_comparison_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Specify_which_part_of_the_actual_XML_to_use_for_the_" +
                        "comparison_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Specify which part of the expected XML to use for the comparison..
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Specify_which_part_of_the_expected_XML_to_use_for_the_comparison_ {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Specify_which_part_of_the_expected_XML_to_use_for_th" +
                        "e_comparison_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Xml Comparison.
        /// </summary>
        public static string XmlComparisonAssertion_CreateOptions_Xml_Comparison {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateOptions_Xml_Comparison", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to XML Comparison.
        /// </summary>
        public static string XmlComparisonAssertion_CreateStatements_XML_Comparison {
            get {
                return ResourceManager.GetString("XmlComparisonAssertion_CreateStatements_XML_Comparison", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Could not find the XPath &apos;{0}&apos; in the supplied XML.
        /// </summary>
        public static string XPathExtractAction_Could_not_find_the_XPath___0___in_the_supplied_XML_ {
            get {
                return ResourceManager.GetString("XPathExtractAction_Could_not_find_the_XPath___0___in_the_supplied_XML_", resourceCulture);
            }
        }
    }
}
