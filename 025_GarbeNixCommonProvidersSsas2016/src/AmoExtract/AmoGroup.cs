/*
 * Turns an Analysis Services AMO Group into a carbon object and into nodes for dynamic browsing.
 * Read checks carbonObject and logs the start. It then hands two steps to Extract as lambdas:
 * first the Members string collection, read through AmoStringCollection.Read, then the Name
 * property. It logs completion and returns the same carbonObject it was given. ReadDynamicNodes
 * creates a fresh node list under parent and lets BrowseMembers add a "Members" node, whose
 * children come from AmoStringCollection.ReadDynamicNodes. It then returns that list.
 */
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
    /// <summary />
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoGroup : AmoExtractBase {
        
        /// <summary />
        public static global::GarbeNix.CarbonFramework.ICarbonObject Read(
                    global::Microsoft.AnalysisServices.Group originalObject,
                    global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                    global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                    global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                    global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                    int itemIndex,
                    int itemsCount
                    ) {

            // carbonObject is the only argument checked, and the check runs before the log line
            // below, which dereferences carbonObject.ObjectName. originalObject is not checked
            // here; it is first dereferenced inside the lambdas given to CreateObject and
            // CreateProperty.
            if (carbonObject == null)
                throw new global::System.ArgumentNullException(nameof(carbonObject));

            // A carbon object with no parent logs with an empty prefix. An object named Admins
            // with no parent gives "Began Processing Object .Admins : Group".
            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(
                        global::System.Globalization.CultureInfo.CurrentCulture,
                        "Began Processing Object {0}.{1} : Group",
                        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                        carbonObject.ObjectName));

            #region Properties
             #endregion
                        
            #region Objects

            // Each step goes through its own Extract call, so Members and Name are handled as
            // separate units, in this order, against the same carbonObject.
            Extract(() => ReadMembers(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
                        
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            #endregion
                        
            #region Collections

            #endregion
                        
            #region External References


            #endregion

            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // Returns the instance that was passed in rather than a new object, so the caller's
            // reference already holds whatever the readers added.
            return carbonObject;


        }

        private static void ReadMembers(global::Microsoft.AnalysisServices.Group originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver
                            ) {

            // Members is added as a child object labelled "Members", not as a flat property. The
            // getter is a lambda, so originalObject.Members is not read on this line.
            // AmoStringCollection.Read is passed as the reader for that child, together with the
            // filter, reporter and resolver.
            CreateObject(carbonObject, "Members", () => originalObject.Members, AmoStringCollection.Read, filterProvider, reporter, referenceResolver);

        }

        private static void ReadName(global::Microsoft.AnalysisServices.Group originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // Name is passed as a deferred getter, so the AMO property is read only if
            // CreateProperty invokes it. filterProvider goes along with it.
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);

        }


        /// <summary />
        public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
            global::Microsoft.AnalysisServices.Group originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames
        ) {

            #region Custom Check to constrain AMO object.
            // storageMode is set to true, so the guard below passes on every call and the Members
            // browse always runs.
            var storageMode = true;
            #endregion
            // A new list is created on each call. BrowseMembers appends to it through its IList
            // parameter, and this same instance is returned.
            var nodes = new global::System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            // parent is dereferenced here without a check, so a null parent throws
            // NullReferenceException before any node is built.
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Group", parent.ObjectName));

            if (storageMode) {
                Extract(() => BrowseMembers(originalObject, parent, excludedTypeNames, nodes));

                Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            }
            // The list holds only what BrowseMembers added. If nothing was added, the caller gets
            // an empty list, not null.
            return nodes;

        }

        private static void BrowseMembers(
                    global::Microsoft.AnalysisServices.Group originalObject,
                    global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
                    global::System.Collections.Generic.ISet<string> excludedTypeNames,
                    global::System.Collections.Generic.IList<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes){

            // Adds one node labelled "Members" under parent. The member collection is passed as a
            // deferred getter. AmoStringCollection.ReadDynamicNodes is passed as the method that
            // yields that node's own children, and excludedTypeNames goes along with it.
            AddDynamicNode(
                        parent,
                        nodes,
                        "Members",
                        () => originalObject.Members,
                        excludedTypeNames,
                        AmoStringCollection.ReadDynamicNodes);
        }
    }
    
}
