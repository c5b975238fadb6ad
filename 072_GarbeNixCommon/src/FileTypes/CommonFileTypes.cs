#region Imports

using GarbeNix.Common.Interfaces;
using GarbeNix.Common.Properties;

#endregion

namespace GarbeNix.Common.FileTypes {
    /// <summary>
    ///   Contains a lot of common file types..
    /// </summary>
    public static class CommonFileTypes {
        /// <summary>
        ///   Gets the SSIS compiled project file type.
        /// </summary>
        /// <value>The SSIS compiled project file type.</value>
        /// <remarks>
        /// 	<para>Title: SSIS Compiled Project (.ispac)</para>
        /// 	<para>Extension: ispac</para>
        ///   <para>Filter: SSIS Compiled Project (*.ispac)|*.ispac</para>
        /// </remarks>
        public static FileType SsisCompiledProjectFileType { get; private set; }

        /// <summary>
        ///   Gets the SSIS config file type.
        /// </summary>
        /// <value>The SSIS config file type.</value>
        /// <remarks>
        /// 	<para>Title: SSIS Configuration (.dtsConfig)</para>
        /// 	<para>Extension: dtsConfig</para>
        ///   <para>Filter: SSIS Configuration (*.dtsConfig)|*.dtsConfig</para>
        /// </remarks>
        public static FileType SsisConfigFileType { get; private set; }

        /// <summary>
        ///   Gets the SSIS package file type.
        /// </summary>
        /// <value>The SSIS package file type.</value>
        /// <remarks>
        /// 	<para>Title: SSIS Package (.dtsx)</para>
        /// 	<para>Extension: dtsx</para>
        ///   <para>Filter: SSIS Package (*.dtsx)|*.dtsx</para>
        /// </remarks>
        public static FileType SsisPackageFileType { get; private set; }

        /// <summary>
        ///   Gets the SSIS project file type.
        /// </summary>
        /// <value>The SSIS project file type.</value>
        /// <remarks>
        /// 	<para>Title: SSIS Project (.dtproj)</para>
        /// 	<para>Extension: dtproj</para>
        ///   <para>Filter: SSIS Project (*.dtproj)|*.dtproj</para>
        /// </remarks>
        public static FileType SsisProjectFileType { get; private set; }

        /// <summary>
        ///   Gets the Visual Studio solution file type.
        /// </summary>
        /// <value>The Visual Studio solution file type.</value>
        /// <remarks>
        /// 	<para>Title: Visual Studio Solution (.sln)</para>
        /// 	<para>Extension: sln</para>
        ///   <para>Filter: Visual Studio Solution (*.sln)|*.sln</para>
        /// </remarks>
        public static FileType VisualStudioSolutionFileType { get; private set; }

        /// <summary>
        /// Titles come from resources, so they can be localized. Extensions are stored without a
        /// leading dot, as FileType.Matches expects.
        /// </summary>
        static CommonFileTypes() {
            SsisCompiledProjectFileType = new FileType(Resources.FileType_SsisCompiledProject, "ispac");
            SsisConfigFileType = new FileType(Resources.FileType_SsisConfiguration, "dtsConfig");
            SsisPackageFileType = new FileType(Resources.FileType_SsisPackage, "dtsx");
            SsisProjectFileType = new FileType(Resources.FileType_SsisProject, "dtproj");
            VisualStudioSolutionFileType = new FileType(Resources.FileType_VisualStudioSolution, "sln");
        }
    }
}
