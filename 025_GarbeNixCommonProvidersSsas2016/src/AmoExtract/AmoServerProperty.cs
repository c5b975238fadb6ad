/*
 * Copies the settings of an AMO ServerProperty onto a carbon object and exposes the property as a
 * leaf when browsing dynamically. Read checks carbonObject and logs the start. It then runs eleven
 * property readers in a fixed order, each wrapped in its own Extract call. Each reader passes a
 * literal property name and a lambda over the matching ServerProperty member to CreateProperty,
 * along with the shared filterProvider. No child objects or collections are read, and
 * ReadDynamicNodes adds no nodes. A server property is therefore the end of both the extraction
 * path and the browse path.
 */
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
    /// <summary />
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoServerProperty : AmoExtractBase {
        
        /// <summary />
        public static global::GarbeNix.CarbonFramework.ICarbonObject Read(
                    global::Microsoft.AnalysisServices.ServerProperty originalObject,
                    global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                    global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                    global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                    global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                    int itemIndex,
                    int itemsCount
                    ) {

            // The check must come before the log call, because the log call reads
            // carbonObject.ObjectName and carbonObject.Parent. originalObject is not checked; it
            // is dereferenced only inside the getter lambdas.
            if (carbonObject == null)
                throw new global::System.ArgumentNullException(nameof(carbonObject));

            // The prefix is the parent's name, or empty when there is no parent. A property Port
            // under a parent named Properties logs "Began Processing Object Properties.Port :
            // ServerProperty".
            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(
                        global::System.Globalization.CultureInfo.CurrentCulture,
                        "Began Processing Object {0}.{1} : ServerProperty",
                        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                        carbonObject.ObjectName));

            #region Properties

            // Each property has its own Extract call, so the eleven are handled as separate units
            // in the order listed: Category, DefaultValue, DisplayFlag, FolderName, Name,
            // PendingValue, PropertyName, RequiresRestart, Type, Units, Value.
            Extract(() => ReadCategory(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadDefaultValue(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadDisplayFlag(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadFolderName(originalObject, carbonObject, filterProvider));
                        
            // Name and PropertyName are read by two separate readers, so CreateProperty receives
            // each one under its own key.
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
                        
            // PendingValue and Value are read separately, so the carbon object is offered both the
            // pending setting and the applied one, as distinct properties.
            Extract(() => ReadPendingValue(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadPropertyName(originalObject, carbonObject, filterProvider));
                        
            // RequiresRestart is handed over like every other property: one name, one getter, the
            // same filterProvider.
            Extract(() => ReadRequiresRestart(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadUnits(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadValue(originalObject, carbonObject, filterProvider));
             #endregion
                        
            #region Objects

            #endregion
                        
            #region Collections

            #endregion
                        
            #region External References


            #endregion

            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // Returns the instance passed in. No reader replaces it; they only pass it to
            // CreateProperty.
            return carbonObject;


        }

        private static void ReadCategory(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // The pattern for every reader in this class: the string is the key CreateProperty
            // receives, and the lambda defers reading originalObject.Category until CreateProperty
            // invokes it.
            CreateProperty(carbonObject, "Category", () => originalObject.Category, filterProvider);

        }

        private static void ReadDefaultValue(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // DefaultValue is its own property, separate from Value and PendingValue, so all three
            // can be compared on the carbon object.
            CreateProperty(carbonObject, "DefaultValue", () => originalObject.DefaultValue, filterProvider);

        }

        private static void ReadDisplayFlag(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            CreateProperty(carbonObject, "DisplayFlag", () => originalObject.DisplayFlag, filterProvider);

        }

        private static void ReadFolderName(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            CreateProperty(carbonObject, "FolderName", () => originalObject.FolderName, filterProvider);

        }

        private static void ReadName(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);

        }

        private static void ReadPendingValue(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // The getter reads PendingValue only when it is invoked, so the value seen is the one
            // present at that moment, not at the time Read was called.
            CreateProperty(carbonObject, "PendingValue", () => originalObject.PendingValue, filterProvider);

        }

        private static void ReadPropertyName(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // PropertyName is kept under its own key, next to Name, rather than being merged with
            // it.
            CreateProperty(carbonObject, "PropertyName", () => originalObject.PropertyName, filterProvider);

        }

        private static void ReadRequiresRestart(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            CreateProperty(carbonObject, "RequiresRestart", () => originalObject.RequiresRestart, filterProvider);

        }

        private static void ReadType(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            CreateProperty(carbonObject, "Type", () => originalObject.Type, filterProvider);

        }

        private static void ReadUnits(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            CreateProperty(carbonObject, "Units", () => originalObject.Units, filterProvider);

        }

        private static void ReadValue(global::Microsoft.AnalysisServices.ServerProperty originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // Value is the last of the eleven readers that Read calls.
            CreateProperty(carbonObject, "Value", () => originalObject.Value, filterProvider);

        }


        /// <summary />
        public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
            global::Microsoft.AnalysisServices.ServerProperty originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames
        ) {

            // storageMode is set to true, so the early return below is skipped and the finish log
            // runs on every call.
            var storageMode = true;
            // Nothing is ever added to this list, so ReadDynamicNodes returns an empty list on
            // both paths, never null.
            var nodes = new global::System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            // parent is dereferenced here without a check, so a null parent throws
            // NullReferenceException.
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ServerProperty", parent.ObjectName));

            // When storageMode is false, the method returns before the finish log, still with an
            // empty list.
            if (!storageMode)
                return nodes;
            
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            // The list comes back empty: a server property offers no dynamic children, and no
            // Browse method exists in this class.
            return nodes;

        }


    }
    
}
