namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using Microsoft.AnalysisServices;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// A class of helper methods that extract Binding objects
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoBinding : AmoExtractBase {

		/// <summary>
        /// Post processes the carbon object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The carbon object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">The index of the current item being extracted or re-upped</param>
        /// <param name="itemsCount">The count of items that are being extracted or re-upped</param>
		private static void PostProcessCarbonObject(ref Binding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            var attributeBinding = originalObject as AttributeBinding;
            if (attributeBinding != null) {
                AmoAttributeBinding.Read(attributeBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
            } else {
                var calculatedMeasureBinding = originalObject as CalculatedMeasureBinding;
                if (calculatedMeasureBinding != null) {
                    AmoCalculatedMeasureBinding.Read(calculatedMeasureBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                } else {
                    var columnBinding = originalObject as ColumnBinding;
                    if (columnBinding != null) {
                        AmoColumnBinding.Read(columnBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                    } else {
                        var cubeAttributeBinding = originalObject as CubeAttributeBinding;
                        if (cubeAttributeBinding != null) {
                            AmoCubeAttributeBinding.Read(cubeAttributeBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                        } else {
                            var cubeDimensionBinding = originalObject as CubeDimensionBinding;
                            if (cubeDimensionBinding != null) {
                                AmoCubeDimensionBinding.Read(cubeDimensionBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                            } else {
                                var dataSourceViewBinding = originalObject as DataSourceViewBinding;
                                if (dataSourceViewBinding != null) {
                                    AmoDataSourceViewBinding.Read(dataSourceViewBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                } else {
                                    var dimensionBinding = originalObject as DimensionBinding;
                                    if (dimensionBinding != null) {
                                        AmoDimensionBinding.Read(dimensionBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                    } else {
                                        var expressionBinding = originalObject as ExpressionBinding;
                                        if (expressionBinding != null) {
                                            AmoExpressionBinding.Read(expressionBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                        } else {
                                            var inheritedBinding = originalObject as InheritedBinding;
                                            if (inheritedBinding != null) {
                                                AmoInheritedBinding.Read(inheritedBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                            } else {
                                                var measureBinding = originalObject as MeasureBinding;
                                                if (measureBinding != null) {
                                                    AmoMeasureBinding.Read(measureBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                } else {
                                                    var measureGroupBinding = originalObject as MeasureGroupBinding;
                                                    if (measureGroupBinding != null) {
                                                        AmoMeasureGroupBinding.Read(measureGroupBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                    } else {
                                                        var measureGroupDimensionBinding = originalObject as MeasureGroupDimensionBinding;
                                                        if (measureGroupDimensionBinding != null) {
                                                            AmoMeasureGroupDimensionBinding.Read(measureGroupDimensionBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                        } else {
                                                            var proactiveCachingIncrementalProcessingBinding = originalObject as ProactiveCachingIncrementalProcessingBinding;
                                                            if (proactiveCachingIncrementalProcessingBinding != null) {
                                                                AmoProactiveCachingIncrementalProcessingBinding.Read(proactiveCachingIncrementalProcessingBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                            } else {
                                                                var proactiveCachingInheritedBinding = originalObject as ProactiveCachingInheritedBinding;
                                                                if (proactiveCachingInheritedBinding != null) {
                                                                    AmoProactiveCachingInheritedBinding.Read(proactiveCachingInheritedBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                } else {
                                                                    var proactiveCachingTablesBinding = originalObject as ProactiveCachingTablesBinding;
                                                                    if (proactiveCachingTablesBinding != null) {
                                                                        AmoProactiveCachingTablesBinding.Read(proactiveCachingTablesBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                    } else {
                                                                        var proactiveCachingQueryBinding = originalObject as ProactiveCachingQueryBinding;
                                                                        if (proactiveCachingQueryBinding != null) {
                                                                            AmoProactiveCachingQueryBinding.Read(proactiveCachingQueryBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                        } else {
                                                                            var rowBinding = originalObject as RowBinding;
                                                                            if (rowBinding != null) {
                                                                                AmoRowBinding.Read(rowBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                            } else {
                                                                                var rowNumberBinding = originalObject as RowNumberBinding;
                                                                                if (rowNumberBinding != null) {
                                                                                    AmoRowNumberBinding.Read(rowNumberBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                } else {
                                                                                    var dsvTableBinding = originalObject as DsvTableBinding;
                                                                                    if (dsvTableBinding != null) {
                                                                                        AmoDsvTableBinding.Read(dsvTableBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                    } else {
                                                                                        var queryBinding = originalObject as QueryBinding;
                                                                                        if (queryBinding != null) {
                                                                                            AmoQueryBinding.Read(queryBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                        } else {
                                                                                            var tableBinding = originalObject as TableBinding;
                                                                                            if (tableBinding != null) {
                                                                                                AmoTableBinding.Read(tableBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                            } else {
                                                                                                var timeAttributeBinding = originalObject as TimeAttributeBinding;
                                                                                                if (timeAttributeBinding != null) {
                                                                                                    AmoTimeAttributeBinding.Read(timeAttributeBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                                } else {
                                                                                                    var timeBinding = originalObject as TimeBinding;
                                                                                                    if (timeBinding != null) {
                                                                                                        AmoTimeBinding.Read(timeBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                                    } else {
                                                                                                        var userDefinedGroupBinding = originalObject as UserDefinedGroupBinding;
                                                                                                        if (userDefinedGroupBinding != null) {
                                                                                                            AmoUserDefinedGroupBinding.Read(userDefinedGroupBinding, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                                        }
                                                                                                    }
                                                                                                }
                                                                                            }
                                                                                        }
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
		}

       /// <summary>
        /// reads from the originalObject (AMO object) to the carbonObject (Carbon Object model in C#)
        /// </summary>
        /// <param name="originalObject">The AMO object used as the source of the read.</param>
        /// <param name="carbonObject">The Carbon object destination of the read.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The reporter object used to report provider status.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">The index of the current item being extracted or re-upped</param>
        /// <param name="itemsCount">The count of items that are being extracted or re-upped</param>
        /// <returns>The modified carbon object</returns>
        public static new ICarbonObject Read(Binding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
			if(carbonObject == null) {
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Binding", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}

       /// <summary>
        /// reads dynamic children from the originalObject (AMO object) to the carbonObject (Carbon Object model in C#)
        /// </summary>
        /// <param name="originalObject">The AMO object used as the source of the read.</param>
        /// <param name="parent">parent of the carbon object list node </param>
        /// <param name="excludedTypeNames">an optional list with types to exclude</param>
        /// <returns>A list of nodes that are read from the dynamic object</returns>
        public static new IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Binding originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
			var read = true;
			var returnValue = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Binding", parent.ObjectName));
			if(!read) {
			    return returnValue;
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return returnValue;
		}
	}
}
