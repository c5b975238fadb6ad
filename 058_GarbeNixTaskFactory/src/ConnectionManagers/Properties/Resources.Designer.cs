// The string table of the connection managers (the texts the resource names call for).
namespace GarbeNix.TaskFactory.ConnectionManagers.Properties
{
    using System.Globalization;
    using System.Resources;

    internal class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("GarbeNix.TaskFactory.ConnectionManagers.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static string ExceptionApiKeyRequired => ResourceManager.GetString("ExceptionApiKeyRequired", Culture);
        internal static string ExceptionApiSecretRequired => ResourceManager.GetString("ExceptionApiSecretRequired", Culture);
        internal static string ExceptionTokenRequired => ResourceManager.GetString("ExceptionTokenRequired", Culture);
        internal static string ExceptionTokenSecretRequired => ResourceManager.GetString("ExceptionTokenSecretRequired", Culture);
        internal static string InputUrlRequired => ResourceManager.GetString("InputUrlRequired", Culture);
        internal static string ExceptionErrorMessageInvalidElement => ResourceManager.GetString("ExceptionErrorMessageInvalidElement", Culture);
        internal static string LmCsConnectionStringAttributeName => ResourceManager.GetString("LmCsConnectionStringAttributeName", Culture);
        internal static string LmCsConnectionTitle => ResourceManager.GetString("LmCsConnectionTitle", Culture);
        internal static string Path_Slash => ResourceManager.GetString("Path_Slash", Culture);
        internal static string Question => ResourceManager.GetString("Question", Culture);
        internal static string TwitterParameterAdd => ResourceManager.GetString("TwitterParameterAdd", Culture);
        internal static string TwitterParameterAnd => ResourceManager.GetString("TwitterParameterAnd", Culture);
        internal static string TwitterParameterLookup => ResourceManager.GetString("TwitterParameterLookup", Culture);
        internal static string TwitterUrl => ResourceManager.GetString("TwitterUrl", Culture);
        internal static string ddl_Author => ResourceManager.GetString("ddl_Author", Culture);
        internal static string ddl_ContentType => ResourceManager.GetString("ddl_ContentType", Culture);
        internal static string ddl_Created => ResourceManager.GetString("ddl_Created", Culture);
        internal static string ddl_Editor => ResourceManager.GetString("ddl_Editor", Culture);
        internal static string ddl_File_x0020_Size => ResourceManager.GetString("ddl_File_x0020_Size", Culture);
        internal static string ddl_File_x0020_Type => ResourceManager.GetString("ddl_File_x0020_Type", Culture);
        internal static string ddl_Guid => ResourceManager.GetString("ddl_Guid", Culture);
        internal static string ddl_Id => ResourceManager.GetString("ddl_Id", Culture);
        internal static string ddl_Modified => ResourceManager.GetString("ddl_Modified", Culture);
        internal static string ddl_ServerUrl => ResourceManager.GetString("ddl_ServerUrl", Culture);
    }
}
