/*
 * Builds one project and, after that build succeeds, publishes its output assembly together with
 * its copy-local references to the selected publish target, writing progress to the build output
 * pane. StartPublish subscribes this object to solution build events and then starts the build.
 * UpdateProjectCfg_Done does the publishing, and UpdateSolution_Done unsubscribes, so each
 * instance serves a single build. The remaining callbacks only report success.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Diagnostics.CodeAnalysis;

using EnvDTE;

using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;

using GarbeNix.LegiTest.Core.Publishing;
using VSLangProj;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    public sealed class PublishHelper : IVsUpdateSolutionEvents2
    {
        private readonly PublishTargetConfiguration _targetConfiguration;
        private readonly IVsOutputWindowPane _buildOutputPane;
        private readonly Project _project;
        /// <summary>
        /// Cookie returned by AdviseUpdateSolutionEvents, needed to unsubscribe in
        /// UpdateSolution_Done.
        /// </summary>
        private uint _cookie;
        private IVsSolutionBuildManager2 _solutionBuildManager;

        public PublishHelper(PublishTargetConfiguration targetConfiguration, IVsOutputWindowPane buildOutputPane, Project project)
        {
            if (targetConfiguration == null)
            {
                throw new ArgumentNullException("targetConfiguration");
            }
            if (buildOutputPane == null)
            {
                throw new ArgumentNullException("buildOutputPane");
            }
            if (project == null)
            {
                throw new ArgumentNullException("project");
            }

            _targetConfiguration = targetConfiguration;
            _buildOutputPane = buildOutputPane;
            _project = project;
        }

        public void StartPublish()
        {
            _solutionBuildManager = ServiceProvider.GlobalProvider.GetService(typeof(SVsSolutionBuildManager)) as IVsSolutionBuildManager2;
            if (_solutionBuildManager != null)
            {
                // Subscribing before the build starts keeps the completion callbacks of this build
                // from being missed; if the build manager service is unavailable, the build still
                // runs but nothing is published.
                _solutionBuildManager.AdviseUpdateSolutionEvents(this, out _cookie);
            }

            // The final false tells EnvDTE not to wait for the build, so this call returns while
            // the build runs and publishing happens later in the event callback.
            VsHierarchyHelper.GetDteInstance().Solution.SolutionBuild.BuildProject(
                _targetConfiguration.BuildConfiguration, _project.UniqueName, false);
        }

        public int UpdateSolution_Begin(ref int pfCancelUpdate)
        {
            return VSConstants.S_OK;
        }

        public int UpdateSolution_Done(int fSucceeded, int fModified, int fCancelCommand)
        {
            if (_solutionBuildManager != null)
            {
                _solutionBuildManager.UnadviseUpdateSolutionEvents(_cookie);
            }
            return VSConstants.S_OK;
        }

        public int UpdateSolution_StartUpdate(ref int pfCancelUpdate)
        {
            return VSConstants.S_OK;
        }

        public int UpdateSolution_Cancel()
        {
            return VSConstants.S_OK;
        }

        public int OnActiveProjectCfgChange(IVsHierarchy pIVsHierarchy)
        {
            return VSConstants.S_OK;
        }

        public int UpdateProjectCfg_Begin(
            IVsHierarchy pHierProj, 
            IVsCfg pCfgProj, 
            IVsCfg pCfgSln, 
            UInt32 dwAction, 
            ref int pfCancel)
        {
            return VSConstants.S_OK;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is last-chance handler")]
        public int UpdateProjectCfg_Done(
            IVsHierarchy pHierProj,
            IVsCfg pCfgProj,
            IVsCfg pCfgSln,
            UInt32 dwAction,
            int fSuccess,
            int fCancel)
        {
            // Publishing is skipped when the step was cancelled, failed (fSuccess of zero), or
            // lacks action bit 0x10000.
            if (fCancel != VSConstants.S_OK)
            {
                return VSConstants.S_OK;
            }
            if (fSuccess == 0)
            {
                return VSConstants.S_OK;
            }
            if ((dwAction & 0x10000u) == 0u)
            {
                return VSConstants.S_OK;
            }

            Project project = VsHierarchyHelper.GetProject(pHierProj);
            VSProject vsProject = project != null ? project.Object as VSProject : null;

            if (vsProject == null)
            {
                return VSConstants.S_OK;
            }

            // Other projects built alongside it also raise this callback; only the project passed
            // to the constructor is published.
            if (project.UniqueName != _project.UniqueName)
            {
                return VSConstants.S_OK;
            }

            string fullPath = _project.Properties.Item("FullPath").Value.ToString();
            string outputPath = _project.ConfigurationManager.ActiveConfiguration.Properties.Item("OutputPath").Value.ToString();
            string targetFilename = _project.Properties.Item("OutputFileName").Value.ToString();

            // Joins the project folder, the active configuration's output path and the output file
            // name, e.g. "Proj", "bin\Debug" and "Tests.dll" give "Proj\bin\Debug\Tests.dll".
            var assemblyPath = Path.Combine(
                Path.Combine(fullPath, outputPath),
                targetFilename);

            // A missing output file ends the step without writing anything to the pane.
            if (!File.Exists(assemblyPath))
            {
                return VSConstants.S_OK;
            }

            // References that are not copied locally, or whose path is blank or does not exist on
            // disk, are left out of the publish.
            var referenceFiles = vsProject.References.OfType<Reference>()
                .Where(x => x.CopyLocal)
                .Select(x => x.Path)
                .Where(x => !string.IsNullOrWhiteSpace(x) && File.Exists(x))
                .ToList();

            _buildOutputPane.OutputString(string.Format(
                CultureInfo.CurrentCulture, "Publishing '{0}' to '{1}'...{2}", _project.Name, _targetConfiguration.SelectedTarget.TargetDescription, Environment.NewLine));
            
            try
            {
                // The target reports success as a boolean, and a false result and a thrown
                // exception each write their own failure line to the pane.
                if (_targetConfiguration.SelectedTarget.Publish(
                    assemblyPath, 
                    referenceFiles, 
                    _targetConfiguration.ParameterSets, 
                    _targetConfiguration.RunTestsAfterPublish))
                {
                    _buildOutputPane.OutputString(string.Format(
                        CultureInfo.CurrentCulture, 
                        "Published '{0}' to '{1}'.{2}", 
                        _project.Name, 
                        _targetConfiguration.SelectedTarget.TargetDescription, Environment.NewLine));
                }
                else
                {
                    _buildOutputPane.OutputString(string.Format(
                        CultureInfo.CurrentCulture,
                        "Failed to publish '{0}' to '{1}'.{2}",
                        _project.Name,
                        _targetConfiguration.SelectedTarget.TargetDescription, Environment.NewLine));
                }

            }
            catch (Exception ex)
            {
                // Exceptions from the target are reported in the pane rather than rethrown, so the
                // build event still returns S_OK.
                _buildOutputPane.OutputString(string.Format(
                    CultureInfo.CurrentCulture,
                    "Error while publishing '{0}' to '{1}': {2}{3}",
                    _project.Name,
                    _targetConfiguration.SelectedTarget.TargetDescription,
                    ex.Message, Environment.NewLine));

                _buildOutputPane.OutputString(ex.StackTrace);
            }

            return VSConstants.S_OK;
        }
    }
}
