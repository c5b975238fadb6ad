using A;
using System;
using System.IO;
using System.IO.Compression;
using System.Management;
using System.Reflection;
using System.Windows;

namespace AssemblyLoading
{
  /// <summary>
  /// Runs its static constructor once per AppDomain. It hooks resource and assembly resolution so
  /// that the assembly named "&lt;this assembly's simple name&gt;&amp;" is served from this
  /// assembly's manifest resources.
  /// </summary>
  internal class EmbeddedAssemblyLoader
  {
    private static readonly System.Reflection.Assembly resourceAssembly;

    static EmbeddedAssemblyLoader()
    {
      // Answers only resource names that match exactly and case-sensitively. Returning null lets
      // other handlers, or the normal failure, take over.
      AppDomain.CurrentDomain.ResourceResolve += delegate (Object sender, ResolveEventArgs args)
      {
        // This is null if resolution fires before the last line of the static constructor has
        // assigned the field.
        if (resourceAssembly != null)
        {
          foreach (String resourceName in resourceAssembly.GetManifestResourceNames())
          {
            if (resourceName == args.Name)
            {
              return resourceAssembly;
            }
          }
        }
        return null;
      };
      // This handler must be registered before the Assembly.Load below. That name cannot be found
      // on disk and is only satisfied here.
      AppDomain.CurrentDomain.AssemblyResolve += delegate (Object sender, ResolveEventArgs args)
      {
        Assembly executingAssembly = Assembly.GetExecutingAssembly();
        String embeddedName = GetEmbeddedName(executingAssembly);
        if (args.Name.StartsWith(embeddedName))
        {
          // This is null when no resource has exactly this name. The value is passed on unchanged.
          Stream resourceStream = executingAssembly.GetManifestResourceStream(embeddedName);
          Byte[] assemblyBytes = EmbeddedResourceDecoder.Decode(97, resourceStream);
          return System.Reflection.Assembly.Load(assemblyBytes);
        }
        return null;
      };
      Assembly currentAssembly = Assembly.GetExecutingAssembly();
      String currentEmbeddedName = GetEmbeddedName(currentAssembly);
      // An exception here surfaces to callers as TypeInitializationException, and the type stays
      // unusable in this AppDomain.
      resourceAssembly = Assembly.Load(currentEmbeddedName);
    }

    public EmbeddedAssemblyLoader()
    {

    }

    /// <summary>
    /// This is intentionally empty. Calling it forces the static constructor, and so the handler
    /// registration, to run.
    /// </summary>
    internal static void EnsureInitialized()
    {

    }

    private static String GetEmbeddedName(Assembly assembly)
    {
      String name = assembly.FullName;
      Int32 commaIndex = name.IndexOf(',');
      if (commaIndex >= 0)
      {
        name = name.Substring(0, commaIndex);
      }
      return name + '&';
    }

  }
}
