namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMeasureGroupDimension : AmoExtractBase
    {
        public static ICarbonObject Read(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
    
            Logger.Info(
                    string.Format(
                        CultureInfo.CurrentCulture, 
                        "Began Processing Object {0}.{1} : MeasureGroupDimension", 
                        carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                        ((ICarbonObjectNameTree)carbonObject).ObjectName));
            
    
            ///////////////////////////////////////////////////////////////////////////////
            // ANNOTATIONS =>  Annotations
            // Type: Microsoft.AnalysisServices.AnnotationCollection
            Extract(() =>
            {
                // Creates a collection in the carbonObject,  iterating through the originalCollection
                // Calls the Read method of the corresponding converter. (AmoAnnotationCollection)
                
                ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // CUBEDIMENSION => Cube Dimension 
            // Type: Microsoft.AnalysisServices.CubeDimension
            Extract(() =>
            {
                ReadCubeDimension(originalObject, carbonObject, referenceResolver);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // CUBEDIMENSIONID => Cube Dimension ID
            // Type: System.String
            Extract(() =>
            {
                ReadCubeDimensionID(originalObject, carbonObject, filterProvider);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // DIMENSION => Dimension 
            // Type: Microsoft.AnalysisServices.Dimension
            Extract(() =>
            {
                ReadDimension(originalObject, carbonObject, referenceResolver);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // PARENTCUBE => Parent Cube 
            // Type: Microsoft.AnalysisServices.Cube
            Extract(() =>
            {
                ReadParentCube(originalObject, carbonObject, referenceResolver);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // PARENTDATABASE => Parent Database 
            // Type: Microsoft.AnalysisServices.Database
            Extract(() =>
            {
                ReadParentDatabase(originalObject, carbonObject, referenceResolver);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // PARENTSERVER => Parent Server 
            // Type: Microsoft.AnalysisServices.Server
            Extract(() =>
            {
                ReadParentServer(originalObject, carbonObject, referenceResolver);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // SOURCE => Source 
            // Type: Microsoft.AnalysisServices.MeasureGroupDimensionBinding
            Extract(() =>
            {
                ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });


            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished Processing Object {0}",
                    ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }


        private static void ReadAnnotations(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // Creates a collection in the carbonObject,  iterating through the originalCollection
            // Calls the Read method of the corresponding converter. (AmoAnnotationCollection)
            ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.AnnotationCollection>(
                            carbonObject,
                            "Annotations",
                            () => ((Microsoft.AnalysisServices.ModelComponent)originalObject).Annotations,
                            AmoAnnotationCollection.Read,
                            filterProvider,
                            reporter,
                            referenceResolver);

        }
        private static void ReadCubeDimension(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.CubeDimension>(
                        () => originalObject.CubeDimension,
                        "CubeDimension",
                        "Direct",
                        carbonObject,
                        referenceResolver);
        }
        private static void ReadCubeDimensionID(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(
               carbonObject,
                        "CubeDimensionID",
                        () => originalObject.CubeDimensionID,
                        filterProvider);
        }
        private static void ReadDimension(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Dimension>(
                        () => originalObject.Dimension,
                        "Dimension",
                        "Direct",
                        carbonObject,
                        referenceResolver);
        }
        private static void ReadParentCube(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Cube>(
                        () => originalObject.ParentCube,
                        "ParentCube",
                        "Direct",
                        carbonObject,
                        referenceResolver);
        }
        private static void ReadParentDatabase(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Database>(
                        () => originalObject.ParentDatabase,
                        "ParentDatabase",
                        "Direct",
                        carbonObject,
                        referenceResolver);
        }
        private static void ReadParentServer(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Server>(
                        () => originalObject.ParentServer,
                        "ParentServer",
                        "Direct",
                        carbonObject,
                        referenceResolver);
        }
        private static void ReadSource(Microsoft.AnalysisServices.MeasureGroupDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.MeasureGroupDimensionBinding>(
                            carbonObject,
                            "Source",
                            () => originalObject.Source,
                            AmoMeasureGroupDimensionBinding.Read,
                            filterProvider,
                            reporter,
                            referenceResolver);
        }

        // This method calls all of the dynamic node readers for the object.
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            Microsoft.AnalysisServices.MeasureGroupDimension originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            bool carry = true;

            var nodes = new List<DynamicCarbonObjectNode>();


            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : MeasureGroupDimension",
                    parent.ObjectName));


            if (!carry)
            {
                return nodes;
            }

            ///////////////////////////////////////////////////////////////////////////////
            // SOURCE =>  Source
            // Type: Microsoft.AnalysisServices.MeasureGroupDimensionBinding
            Extract(() =>
            {
                BrowseSource(originalObject, parent, excludedTypeNames, nodes);
            });


            ///////////////////////////////////////////////////////////////////////////////
            // ANNOTATIONS =>  Annotations
            // Type: Microsoft.AnalysisServices.AnnotationCollection
            Extract(() =>
            {
                BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes);
            });




            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished loading from dynamic object {0}",
                    parent.ObjectName));

            return nodes;
        }
        private static void BrowseSource(
            Microsoft.AnalysisServices.MeasureGroupDimension originalObject,
            DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames, 
            IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<Microsoft.AnalysisServices.MeasureGroupDimensionBinding>(
                        parent,
                        nodes,
                        "Source",
                        () => originalObject.Source,
                        excludedTypeNames,
                        AmoMeasureGroupDimensionBinding.ReadDynamicNodes);

        }
        private static void BrowseAnnotations(
            Microsoft.AnalysisServices.MeasureGroupDimension originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames, 
            IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<Microsoft.AnalysisServices.AnnotationCollection>(
                        parent,
                        nodes,
                        "Annotations",
                        () => ((Microsoft.AnalysisServices.ModelComponent)originalObject).Annotations,
                        excludedTypeNames,
                        AmoAnnotationCollection.ReadDynamicNodes);

        }
    }
}
