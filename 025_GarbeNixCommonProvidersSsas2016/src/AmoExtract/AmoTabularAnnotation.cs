/*
 * Copies the five properties of an AMO Tabular Annotation (IsRemoved, ModifiedTime, Name,
 * ObjectType and Value) onto a carbon object, and reports no dynamic children for it. Read checks
 * carbonObject, logs the start, and runs the five readers in that order, each in its own Extract
 * call. It then logs completion and returns the same carbonObject. Each reader passes a literal
 * key and a lambda over the matching annotation member to CreateProperty, together with
 * filterProvider. ReadDynamicNodes returns an empty list, so an annotation is a leaf when
 * browsing.
 */
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
    /// <summary />
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularAnnotation : AmoExtractBase {
        
        /// <summary />
        public static global::GarbeNix.CarbonFramework.ICarbonObject Read(
                    global::Microsoft.AnalysisServices.Tabular.Annotation originalObject,
                    global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                    global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                    global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                    global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                    int itemIndex,
                    int itemsCount
                    ) {

            // Checked before logging, because the log call dereferences carbonObject.
            // originalObject gets no check and is touched only inside the getter lambdas.
            if (carbonObject == null)
                throw new global::System.ArgumentNullException(nameof(carbonObject));

            // Without a parent, the prefix is empty. An annotation named Format logs "Began
            // Processing Object .Format : TabularAnnotation".
            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(
                        global::System.Globalization.CultureInfo.CurrentCulture,
                        "Began Processing Object {0}.{1} : TabularAnnotation",
                        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                        carbonObject.ObjectName));

            #region Properties

            // The five readers run in sequence, each in a separate Extract call, all writing
            // through the same carbonObject and filterProvider.
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
                        
            // Value is the annotation's payload and the last property read.
            Extract(() => ReadValue(originalObject, carbonObject, filterProvider));
             #endregion
                        
            #region Objects

            #endregion
                        
            #region Collections

            #endregion
                        
            #region External References


            #endregion

            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // The input instance is returned, not a copy.
            return carbonObject;


        }

        private static void ReadIsRemoved(global::Microsoft.AnalysisServices.Tabular.Annotation originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // IsRemoved goes through CreateProperty like any other property; nothing here skips
            // the other readers when it is true.
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);

        }

        private static void ReadModifiedTime(global::Microsoft.AnalysisServices.Tabular.Annotation originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // ModifiedTime is read through a deferred getter, so its value is the one present when
            // CreateProperty invokes the lambda.
            CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);

        }

        private static void ReadName(global::Microsoft.AnalysisServices.Tabular.Annotation originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);

        }

        private static void ReadObjectType(global::Microsoft.AnalysisServices.Tabular.Annotation originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // ObjectType is read from the annotation itself and stored under the key "ObjectType".
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);

        }

        private static void ReadValue(global::Microsoft.AnalysisServices.Tabular.Annotation originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // The lambda defers reading originalObject.Value until CreateProperty invokes it.
            CreateProperty(carbonObject, "Value", () => originalObject.Value, filterProvider);

        }


        /// <summary />
        public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
            global::Microsoft.AnalysisServices.Tabular.Annotation originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames
        ) {

            // storageMode is true, so the early return is skipped and the finish log always runs.
            var storageMode = true;
            // No node is ever added to this list, so an empty list is returned on both paths.
            var nodes = new global::System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            // parent is dereferenced without a check, so a null parent throws
            // NullReferenceException here.
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularAnnotation", parent.ObjectName));

            if (!storageMode)
                return nodes;
            
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            // Always an empty list, never null, because the class has no Browse method and
            // annotations have no dynamic children.
            return nodes;

        }


    }
    
}
