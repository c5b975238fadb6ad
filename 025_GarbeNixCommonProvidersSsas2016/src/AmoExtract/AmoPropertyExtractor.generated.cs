using System;
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{

[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
public class AmoTabularPerspectiveColumnAnnotationCollection : AmoExtractBase 
{

    #region Read
          
    public static global::GarbeNix.CarbonFramework.ICarbonObject Read(global::Microsoft.AnalysisServices.Tabular.PerspectiveColumnAnnotationCollection originalObject, global::GarbeNix.CarbonFramework.ICarbonObject carbonObject, global::GarbeNix.CarbonFramework.IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
    {
        if (carbonObject == null)
        {
            throw new System.ArgumentNullException("carbonObject");
        }

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began Processing Object {0}.{1} : TabularPerspectiveColumnAnnotationCollection", carbonObject.Parent == null ? string.Empty
        : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
        Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
        Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
        Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished Processing Object {0}", carbonObject.ObjectName));

        return carbonObject;
    }


//------------------------------------------------------------
// HandWritten Assembly (AmoTabularPerspectiveColumnAnnotationCollection.cs) Code Start
//------------------------------------------------------------

        private static void ReadCount(
            Microsoft.AnalysisServices.Tabular.PerspectiveColumnAnnotationCollection originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
                CreateProperty<System.Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsReadOnly(
            Microsoft.AnalysisServices.Tabular.PerspectiveColumnAnnotationCollection originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
                CreateProperty<System.Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadItem(
            Microsoft.AnalysisServices.Tabular.PerspectiveColumnAnnotationCollection originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
            global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
            global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            
        
                CreateCollection(originalObject, carbonObject, AmoTabularAnnotation.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }
    #endregion

//------------------------------------------------------------
// HandWritten Assembly (AmoTabularPerspectiveColumnAnnotationCollection.cs) Code End
//------------------------------------------------------------
    
    #region Read Children


    /// <summary>
    /// Generate DynamicCarbonObjects representing nested child objects.
    /// </summary>
    /// <param name="originalObject">
    /// Reference to the original AMO server object for the projected CarbonObject.
    /// </param>
    /// <param name="parent">
    /// Parent to which the newly generated CarbonObject will be associated as a DynamicCarbonObject.</param>
    /// <param name="excludedTypeNames">
    /// Set of type names to exclude from the Reader processing.
    /// </param>
    /// <returns>
    /// Representation of all child objects within the AMO server object 
    /// that are associated to an instance of a DynamicCarbonObject.
    /// </returns>
    public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
        global::Microsoft.AnalysisServices.Tabular.PerspectiveColumnAnnotationCollection originalObject, 
        global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
        global::System.Collections.Generic.ISet<string> excludedTypeNames)
    {
        bool DoReadChildren = true;
        var nodes = new System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
        
        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began reading dynamic children for object {0} : TabularPerspectiveColumnAnnotationCollection", parent.ObjectName));

        if (!DoReadChildren) { return nodes; }

        Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished loading from dynamic object {0}", parent.ObjectName));
        
        return nodes;
    }


//------------------------------------------------------------
// HandWritten Assembly (AmoTabularPerspectiveColumnAnnotationCollection.cs) Code Start
//------------------------------------------------------------

        private static void BrowseItem(
            Microsoft.AnalysisServices.Tabular.PerspectiveColumnAnnotationCollection originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames,
            global::System.Collections.Generic.IList<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {

            
                AddDynamicCollectionNodes(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularAnnotation.ReadDynamicNodes);

        }
        #endregion

//------------------------------------------------------------
// HandWritten Assembly (AmoTabularPerspectiveColumnAnnotationCollection.cs) Code End
//------------------------------------------------------------

}


[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
public class AmoDataRow : AmoExtractBase 
{

    #region Read
          
    public static global::GarbeNix.CarbonFramework.ICarbonObject Read(global::System.Data.DataRow originalObject, global::GarbeNix.CarbonFramework.ICarbonObject carbonObject, global::GarbeNix.CarbonFramework.IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
    {
        if (carbonObject == null)
        {
            throw new System.ArgumentNullException("carbonObject");
        }

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began Processing Object {0}.{1} : DataRow", carbonObject.Parent == null ? string.Empty
        : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
        Extract(() => ReadHasErrors(originalObject, carbonObject, filterProvider));
        Extract(() => ReadRowError(originalObject, carbonObject, filterProvider));
        Extract(() => ReadRowState(originalObject, carbonObject, filterProvider));
        Extract(() => ReadTable(originalObject, carbonObject, referenceResolver));

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished Processing Object {0}", carbonObject.ObjectName));

        return carbonObject;
    }


//------------------------------------------------------------
// HandWritten Assembly (AmoDataRow.cs) Code Start
//------------------------------------------------------------

        private static void ReadHasErrors(
            System.Data.DataRow originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
         
                CreateProperty<System.Boolean>(carbonObject, "HasErrors", () => originalObject.HasErrors, filterProvider);
    
        } // end of HasErrors property

        private static void ReadRowError(
            System.Data.DataRow originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
        
                CreateProperty<System.String>(carbonObject, "RowError", () => originalObject.RowError, filterProvider);
        
        } // end of RowError property
        private static void ReadRowState(
            System.Data.DataRow originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
        
                CreateProperty<System.Data.DataRowState>(carbonObject, "RowState", () => originalObject.RowState, filterProvider);
        
        } // end of RowState property
        
        private static void ReadTable(
            System.Data.DataRow originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver
            )
        {
                CreateDeferredReference(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
    
        } // end of Table property
    #endregion

//------------------------------------------------------------
// HandWritten Assembly (AmoDataRow.cs) Code End
//------------------------------------------------------------
    
    #region Read Children


    /// <summary>
    /// Generate DynamicCarbonObjects representing nested child objects.
    /// </summary>
    /// <param name="originalObject">
    /// Reference to the original AMO server object for the projected CarbonObject.
    /// </param>
    /// <param name="parent">
    /// Parent to which the newly generated CarbonObject will be associated as a DynamicCarbonObject.</param>
    /// <param name="excludedTypeNames">
    /// Set of type names to exclude from the Reader processing.
    /// </param>
    /// <returns>
    /// Representation of all child objects within the AMO server object 
    /// that are associated to an instance of a DynamicCarbonObject.
    /// </returns>
    public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
        global::System.Data.DataRow originalObject, 
        global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
        global::System.Collections.Generic.ISet<string> excludedTypeNames)
    {
        bool DoReadChildren = true;
        var nodes = new System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
        
        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began reading dynamic children for object {0} : DataRow", parent.ObjectName));

        if (!DoReadChildren) { return nodes; }

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished loading from dynamic object {0}", parent.ObjectName));
        
        return nodes;
    }

    #endregion
}


[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
public class AmoDataRowView : AmoExtractBase 
{

    #region Read
          
    public static global::GarbeNix.CarbonFramework.ICarbonObject Read(global::System.Data.DataRowView originalObject, global::GarbeNix.CarbonFramework.ICarbonObject carbonObject, global::GarbeNix.CarbonFramework.IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
    {
        if (carbonObject == null)
        {
            throw new System.ArgumentNullException("carbonObject");
        }

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began Processing Object {0}.{1} : DataRowView", carbonObject.Parent == null ? string.Empty
        : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
        Extract(() => ReadDataView(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
        Extract(() => ReadIsEdit(originalObject, carbonObject, filterProvider));
        Extract(() => ReadIsNew(originalObject, carbonObject, filterProvider));
        Extract(() => ReadRow(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
        Extract(() => ReadRowVersion(originalObject, carbonObject, filterProvider));

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished Processing Object {0}", carbonObject.ObjectName));

        return carbonObject;
    }


//------------------------------------------------------------
// HandWritten Assembly (AmoDataRowView.cs) Code Start
//------------------------------------------------------------

        private static void ReadDataView(
            System.Data.DataRowView originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
            global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
            global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
                CreateObject(carbonObject, "DataView", () => originalObject.DataView, AmoDataView.Read,
                    filterProvider, reporter, referenceResolver);
            
    
        } // end of DataView property

        private static void ReadIsEdit(
            System.Data.DataRowView originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
         
                CreateProperty<System.Boolean>(carbonObject, "IsEdit", () => originalObject.IsEdit, filterProvider);
    
        } // end of IsEdit property

        private static void ReadIsNew(
            System.Data.DataRowView originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
         
                CreateProperty<System.Boolean>(carbonObject, "IsNew", () => originalObject.IsNew, filterProvider);
    
        } // end of IsNew property

        private static void ReadRow(
            System.Data.DataRowView originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
            global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
            global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
                CreateObject(carbonObject, "Row", () => originalObject.Row, AmoDataRow.Read,
                    filterProvider, reporter, referenceResolver);
            
    
        } // end of Row property

        private static void ReadRowVersion(
            System.Data.DataRowView originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
         
                CreateProperty<System.Data.DataRowVersion>(carbonObject, "RowVersion", () => originalObject.RowVersion, filterProvider);
    
        } // end of RowVersion property
    #endregion

//------------------------------------------------------------
// HandWritten Assembly (AmoDataRowView.cs) Code End
//------------------------------------------------------------
    
    #region Read Children


    /// <summary>
    /// Generate DynamicCarbonObjects representing nested child objects.
    /// </summary>
    /// <param name="originalObject">
    /// Reference to the original AMO server object for the projected CarbonObject.
    /// </param>
    /// <param name="parent">
    /// Parent to which the newly generated CarbonObject will be associated as a DynamicCarbonObject.</param>
    /// <param name="excludedTypeNames">
    /// Set of type names to exclude from the Reader processing.
    /// </param>
    /// <returns>
    /// Representation of all child objects within the AMO server object 
    /// that are associated to an instance of a DynamicCarbonObject.
    /// </returns>
    public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
        global::System.Data.DataRowView originalObject, 
        global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
        global::System.Collections.Generic.ISet<string> excludedTypeNames)
    {
        bool DoReadChildren = true;
        var nodes = new System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
        
        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began reading dynamic children for object {0} : DataRowView", parent.ObjectName));

        if (!DoReadChildren) { return nodes; }

        Extract(() => BrowseDataView(originalObject, parent, excludedTypeNames, nodes));
        Extract(() => BrowseRow(originalObject, parent, excludedTypeNames, nodes));

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished loading from dynamic object {0}", parent.ObjectName));
        
        return nodes;
    }


//------------------------------------------------------------
// HandWritten Assembly (AmoDataRowView.cs) Code Start
//------------------------------------------------------------

        private static void BrowseDataView(
            System.Data.DataRowView originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames,
            global::System.Collections.Generic.IList<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {

            
                AddDynamicNode(parent, nodes, "DataView", () => originalObject.DataView, excludedTypeNames,
                    AmoDataView.ReadDynamicNodes);
            
        }

        private static void BrowseRow(
            System.Data.DataRowView originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames,
            global::System.Collections.Generic.IList<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {

            
                AddDynamicNode(parent, nodes, "Row", () => originalObject.Row, excludedTypeNames,
                    AmoDataRow.ReadDynamicNodes);
            
        }
        #endregion

//------------------------------------------------------------
// HandWritten Assembly (AmoDataRowView.cs) Code End
//------------------------------------------------------------

}


[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
public class AmoConstraint : AmoExtractBase 
{

    #region Read
          
    public static global::GarbeNix.CarbonFramework.ICarbonObject Read(global::System.Data.Constraint originalObject, global::GarbeNix.CarbonFramework.ICarbonObject carbonObject, global::GarbeNix.CarbonFramework.IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
    {
        if (carbonObject == null)
        {
            throw new System.ArgumentNullException("carbonObject");
        }

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began Processing Object {0}.{1} : Constraint", carbonObject.Parent == null ? string.Empty
        : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
        Extract(() => ReadConstraintName(originalObject, carbonObject, filterProvider));
        Extract(() => ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
        Extract(() => ReadTable(originalObject, carbonObject, referenceResolver));

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished Processing Object {0}", carbonObject.ObjectName));

        return carbonObject;
    }


//------------------------------------------------------------
// HandWritten Assembly (AmoConstraint.cs) Code Start
//------------------------------------------------------------

        private static void ReadConstraintName(
            System.Data.Constraint originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
         
                CreateProperty<System.String>(carbonObject, "ConstraintName", () => originalObject.ConstraintName, filterProvider);
    
        } // end of ConstraintName property
        private static void ReadExtendedProperties(
            System.Data.Constraint originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
            global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
            global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
                CreateObject(carbonObject, "ExtendedProperties", () => originalObject.ExtendedProperties, AmoPropertyCollection.Read,
                    filterProvider, reporter, referenceResolver);
            
    
        } // end of ExtendedProperties property
        
        private static void ReadTable(
            System.Data.Constraint originalObject,
            global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver
            )
        {
                CreateDeferredReference(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
    
        } // end of Table property
    #endregion

//------------------------------------------------------------
// HandWritten Assembly (AmoConstraint.cs) Code End
//------------------------------------------------------------
    
    #region Read Children


    /// <summary>
    /// Generate DynamicCarbonObjects representing nested child objects.
    /// </summary>
    /// <param name="originalObject">
    /// Reference to the original AMO server object for the projected CarbonObject.
    /// </param>
    /// <param name="parent">
    /// Parent to which the newly generated CarbonObject will be associated as a DynamicCarbonObject.</param>
    /// <param name="excludedTypeNames">
    /// Set of type names to exclude from the Reader processing.
    /// </param>
    /// <returns>
    /// Representation of all child objects within the AMO server object 
    /// that are associated to an instance of a DynamicCarbonObject.
    /// </returns>
    public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
        global::System.Data.Constraint originalObject, 
        global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
        global::System.Collections.Generic.ISet<string> excludedTypeNames)
    {
        bool DoReadChildren = true;
        var nodes = new System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
        
        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Began reading dynamic children for object {0} : Constraint", parent.ObjectName));

        if (!DoReadChildren) { return nodes; }

        Extract(() => BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes));

        Logger.Info(string.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Finished loading from dynamic object {0}", parent.ObjectName));
        
        return nodes;
    }


//------------------------------------------------------------
// HandWritten Assembly (AmoConstraint.cs) Code Start
//------------------------------------------------------------

        private static void BrowseExtendedProperties(
            System.Data.Constraint originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames,
            global::System.Collections.Generic.IList<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {

            
                AddDynamicNode(parent, nodes, "ExtendedProperties", () => originalObject.ExtendedProperties, excludedTypeNames,
                    AmoPropertyCollection.ReadDynamicNodes);
            
        }
        #endregion

//------------------------------------------------------------
// HandWritten Assembly (AmoConstraint.cs) Code End
//------------------------------------------------------------

}
}
