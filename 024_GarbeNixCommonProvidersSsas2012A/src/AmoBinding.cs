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
            var originalObjectAs1 = originalObject as AttributeBinding;
            if (originalObjectAs1 != null) {
                AmoAttributeBinding.Read(originalObjectAs1, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
            } else {
                var originalObjectAs2 = originalObject as CalculatedMeasureBinding;
                if (originalObjectAs2 != null) {
                    AmoCalculatedMeasureBinding.Read(originalObjectAs2, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                } else {
                    var originalObjectAs3 = originalObject as ColumnBinding;
                    if (originalObjectAs3 != null) {
                        AmoColumnBinding.Read(originalObjectAs3, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                    } else {
                        var originalObjectAs4 = originalObject as CubeAttributeBinding;
                        if (originalObjectAs4 != null) {
                            AmoCubeAttributeBinding.Read(originalObjectAs4, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                        } else {
                            var originalObjectAs5 = originalObject as CubeDimensionBinding;
                            if (originalObjectAs5 != null) {
                                AmoCubeDimensionBinding.Read(originalObjectAs5, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                            } else {
                                var originalObjectAs6 = originalObject as DataSourceViewBinding;
                                if (originalObjectAs6 != null) {
                                    AmoDataSourceViewBinding.Read(originalObjectAs6, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                } else {
                                    var originalObjectAs7 = originalObject as DimensionBinding;
                                    if (originalObjectAs7 != null) {
                                        AmoDimensionBinding.Read(originalObjectAs7, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                    } else {
                                        var originalObjectAs8 = originalObject as ExpressionBinding;
                                        if (originalObjectAs8 != null) {
                                            AmoExpressionBinding.Read(originalObjectAs8, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                        } else {
                                            var originalObjectAs9 = originalObject as InheritedBinding;
                                            if (originalObjectAs9 != null) {
                                                AmoInheritedBinding.Read(originalObjectAs9, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                            } else {
                                                var originalObjectAs10 = originalObject as MeasureBinding;
                                                if (originalObjectAs10 != null) {
                                                    AmoMeasureBinding.Read(originalObjectAs10, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                } else {
                                                    var originalObjectAs11 = originalObject as MeasureGroupBinding;
                                                    if (originalObjectAs11 != null) {
                                                        AmoMeasureGroupBinding.Read(originalObjectAs11, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                    } else {
                                                        var originalObjectAs12 = originalObject as MeasureGroupDimensionBinding;
                                                        if (originalObjectAs12 != null) {
                                                            AmoMeasureGroupDimensionBinding.Read(originalObjectAs12, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                        } else {
                                                            var originalObjectAs13 = originalObject as ProactiveCachingIncrementalProcessingBinding;
                                                            if (originalObjectAs13 != null) {
                                                                AmoProactiveCachingIncrementalProcessingBinding.Read(originalObjectAs13, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                            } else {
                                                                var originalObjectAs14 = originalObject as ProactiveCachingInheritedBinding;
                                                                if (originalObjectAs14 != null) {
                                                                    AmoProactiveCachingInheritedBinding.Read(originalObjectAs14, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                } else {
                                                                    var originalObjectAs15 = originalObject as ProactiveCachingTablesBinding;
                                                                    if (originalObjectAs15 != null) {
                                                                        AmoProactiveCachingTablesBinding.Read(originalObjectAs15, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                    } else {
                                                                        var originalObjectAs16 = originalObject as ProactiveCachingQueryBinding;
                                                                        if (originalObjectAs16 != null) {
                                                                            AmoProactiveCachingQueryBinding.Read(originalObjectAs16, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                        } else {
                                                                            var originalObjectAs17 = originalObject as RowBinding;
                                                                            if (originalObjectAs17 != null) {
                                                                                AmoRowBinding.Read(originalObjectAs17, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                            } else {
                                                                                var originalObjectAs18 = originalObject as RowNumberBinding;
                                                                                if (originalObjectAs18 != null) {
                                                                                    AmoRowNumberBinding.Read(originalObjectAs18, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                } else {
                                                                                    var originalObjectAs19 = originalObject as DsvTableBinding;
                                                                                    if (originalObjectAs19 != null) {
                                                                                        AmoDsvTableBinding.Read(originalObjectAs19, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                    } else {
                                                                                        var originalObjectAs20 = originalObject as QueryBinding;
                                                                                        if (originalObjectAs20 != null) {
                                                                                            AmoQueryBinding.Read(originalObjectAs20, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                        } else {
                                                                                            var originalObjectAs21 = originalObject as TableBinding;
                                                                                            if (originalObjectAs21 != null) {
                                                                                                AmoTableBinding.Read(originalObjectAs21, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                            } else {
                                                                                                var originalObjectAs22 = originalObject as TimeAttributeBinding;
                                                                                                if (originalObjectAs22 != null) {
                                                                                                    AmoTimeAttributeBinding.Read(originalObjectAs22, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                                } else {
                                                                                                    var originalObjectAs23 = originalObject as TimeBinding;
                                                                                                    if (originalObjectAs23 != null) {
                                                                                                        AmoTimeBinding.Read(originalObjectAs23, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
                                                                                                    } else {
                                                                                                        var originalObjectAs24 = originalObject as UserDefinedGroupBinding;
                                                                                                        if (originalObjectAs24 != null) {
                                                                                                            AmoUserDefinedGroupBinding.Read(originalObjectAs24, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);    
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
