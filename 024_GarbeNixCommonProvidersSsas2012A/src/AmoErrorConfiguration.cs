namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using Microsoft.AnalysisServices;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoErrorConfiguration : AmoExtractBase
    {
        // Invokes the extract with calls to supporting methods

        public static ICarbonObject Read(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(
                string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ErrorConfiguration", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() =>
            {
                ReadCalculationError(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadKeyDuplicate(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadKeyErrorAction(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadKeyErrorLimit(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadKeyErrorLimitAction(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadKeyErrorLogFile(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadKeyNotFound(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadNullKeyConvertedToUnknown(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadNullKeyNotAllowed(originalObject, carbonObject, filterProvider);
            });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCalculationError(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ErrorOption>(carbonObject, "CalculationError", () =>
            {
                return originalObject.CalculationError;
            }, filterProvider);
        }

        private static void ReadKeyDuplicate(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ErrorOption>(carbonObject, "KeyDuplicate", () =>
            {
                return originalObject.KeyDuplicate;
            }, filterProvider);
        }

        private static void ReadKeyErrorAction(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<KeyErrorAction>(carbonObject, "KeyErrorAction", () =>
            {
                return originalObject.KeyErrorAction;
            }, filterProvider);
        }

        private static void ReadKeyErrorLimit(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int64>(carbonObject, "KeyErrorLimit", () =>
            {
                return originalObject.KeyErrorLimit;
            }, filterProvider);
        }

        private static void ReadKeyErrorLimitAction(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<KeyErrorLimitAction>(carbonObject, "KeyErrorLimitAction", () =>
            {
                return originalObject.KeyErrorLimitAction;
            }, filterProvider);
        }

        private static void ReadKeyErrorLogFile(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "KeyErrorLogFile", () =>
            {
                return originalObject.KeyErrorLogFile;
            }, filterProvider);
        }

        private static void ReadKeyNotFound(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ErrorOption>(carbonObject, "KeyNotFound", () =>
            {
                return originalObject.KeyNotFound;
            }, filterProvider);
        }

        private static void ReadNullKeyConvertedToUnknown(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ErrorOption>(carbonObject, "NullKeyConvertedToUnknown", () =>
            {
                return originalObject.NullKeyConvertedToUnknown;
            }, filterProvider);
        }

        private static void ReadNullKeyNotAllowed(ErrorConfiguration originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ErrorOption>(carbonObject, "NullKeyNotAllowed", () =>
            {
                return originalObject.NullKeyNotAllowed;
            }, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ErrorConfiguration originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, 
                    "Began reading dynamic children for object {0} : ErrorConfiguration", 
                    parent.ObjectName));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
    }
}
