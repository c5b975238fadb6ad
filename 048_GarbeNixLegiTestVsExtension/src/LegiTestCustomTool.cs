using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell.Interop;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.VsExtension.Helper;

namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// The "LegiTestCustomTool" single-file generator that Visual Studio runs on a saved .legitest
    /// file (registered by ExecuteCustomToolRegistration). It loads the suite from the saved text,
    /// has VisualStudioTestGenerator write the test code into the suite's output folder and returns
    /// the generation log as the tool's own output file.
    /// </summary>
    [ComVisible(true)]
    [Guid(LegiTestExtensionGuids.TestGeneratorString)]
    public sealed class LegiTestCustomTool : IVsSingleFileGenerator
    {
        public int DefaultExtension(out string pbstrDefaultExtension)
        {
            pbstrDefaultExtension = ".log";
            return VSConstants.S_OK;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Reported to Visual Studio through the generator progress")]
        public int Generate(string wszInputFilePath, string bstrInputFileContents, string wszDefaultNamespace, IntPtr[] rgbOutputFileContents, out uint pcbOutput, IVsGeneratorProgress pGenerateProgress)
        {
            var logger = new GeneratorLogger(pGenerateProgress);
            TestSuite testSuite;
            try
            {
                testSuite = new TestSuite().LoadContentFromString(bstrInputFileContents);
                logger.LogMessage(GenerationLogMessageLevel.Info, string.Format(CultureInfo.CurrentCulture, Resources.LegiTestCustomTool_Generate_Deserialized_test_suite___0__, testSuite.Name));
            }
            catch (Exception exc)
            {
                logger.LogMessage(GenerationLogMessageLevel.Error, string.Format(CultureInfo.CurrentCulture, Resources.LegiTestCustomTool_Generate_Unable_to_load_the_test_suite___0__, exc.Message));
                return WriteOutput(logger, rgbOutputFileContents, out pcbOutput);
            }

            // A suite whose file was just renamed is left alone once; the rename handling has moved
            // its output folders already.
            if (CustomToolSuspensionTracker.IsSuspended(testSuite.UniqueId))
            {
                CustomToolSuspensionTracker.Release(testSuite.UniqueId);
                return WriteOutput(logger, rgbOutputFileContents, out pcbOutput);
            }

            try
            {
                new VisualStudioTestGenerator().GenerateTestOutput(wszInputFilePath, testSuite, new IMessageLogger[] { logger });
            }
            catch (Exception exc)
            {
                logger.LogMessage(GenerationLogMessageLevel.Error, string.Format(CultureInfo.CurrentCulture, Resources.LegiTestCustomTool_Generate_Unable_to_generate_test_suite_output___0__, exc.Message));
            }
            return WriteOutput(logger, rgbOutputFileContents, out pcbOutput);
        }

        private static int WriteOutput(GeneratorLogger logger, IntPtr[] rgbOutputFileContents, out uint pcbOutput)
        {
            var bytes = Encoding.UTF8.GetBytes(logger.Text);
            pcbOutput = (uint)bytes.Length;
            if ((rgbOutputFileContents != null) && (rgbOutputFileContents.Length > 0))
            {
                // Visual Studio frees the buffer with CoTaskMemFree.
                rgbOutputFileContents[0] = Marshal.AllocCoTaskMem(bytes.Length);
                Marshal.Copy(bytes, 0, rgbOutputFileContents[0], bytes.Length);
            }
            return VSConstants.S_OK;
        }

        /// <summary>
        /// Collects the generation messages and reports errors and warnings to Visual Studio.
        /// </summary>
        private sealed class GeneratorLogger : IMessageLogger
        {
            private readonly IVsGeneratorProgress _progress;
            private readonly StringBuilder _text = new StringBuilder();

            public GeneratorLogger(IVsGeneratorProgress progress)
            {
                _progress = progress;
            }

            public string Text => _text.ToString();

            public void LogMessage(string message)
            {
                LogMessage(GenerationLogMessageLevel.Info, message);
            }

            public void LogMessage(GenerationLogMessageLevel level, string message)
            {
                _text.AppendLine(string.Format(CultureInfo.InvariantCulture, "{0}: {1}", level, message));
                if ((_progress != null) && (level <= GenerationLogMessageLevel.Warning))
                {
                    _progress.GeneratorError(level == GenerationLogMessageLevel.Warning ? 1 : 0, 0, message, uint.MaxValue, uint.MaxValue);
                }
            }
        }
    }
}
