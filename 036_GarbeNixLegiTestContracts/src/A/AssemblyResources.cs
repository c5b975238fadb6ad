using System;
using System.Reflection;

namespace A
{
  /// <summary>
  /// Utility class that resolves encrypted assembly references
  /// </summary>
  internal class AssemblyResources
  {
    /// <summary>
    /// Holds the assembly loaded from the embedded resource; HandleResourceResolve searches its
    /// manifest resources and returns null while it is unset.
    /// </summary>
    static private readonly Assembly Resources;

    /// <summary>
    /// Type initializes the <see cref="AssemblyResources"/> class.
    /// </summary>
    static AssemblyResources()
    {
      // Both handlers are attached before the Load below, because that Load can only succeed
      // through HandleAssemblyResolve.
      AppDomain.CurrentDomain.ResourceResolve += HandleResourceResolve;
      AppDomain.CurrentDomain.AssemblyResolve += HandleAssemblyResolve;

      var asm = Assembly.GetExecutingAssembly();

      // For an assembly named "Foo, Version=..." this yields "Foo&", which no file on disk
      // matches, so the runtime falls back to AssemblyResolve.
      string resourceName = GetResourceNameWithSeparator(asm);
      Resources = Assembly.Load(resourceName);
    }

    /// <summary>
    /// Ensures that the type initializer has run.
    /// </summary>
    internal static void Initialize()
    {
    }

    /// <summary>
    /// Handles the resolution of encrypted assemblies.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="args">The <see cref="System.ResolveEventArgs"/> instance containing the event data.</param>
    /// <returns>The handled assemlby resource.</returns>
    private static Assembly HandleAssemblyResolve(object sender, ResolveEventArgs args)
    {
      var asm = Assembly.GetExecutingAssembly();
      string resourceName = GetResourceNameWithSeparator(asm);

      // Only names beginning with "<simple name>&" are served here; every other request returns
      // null so that other resolvers can try.
      if (args.Name.StartsWith(resourceName))
      {
        var stream = asm.GetManifestResourceStream(resourceName);

        // The manifest resource is named exactly like the requested prefix, so the resource name
        // and the load name must stay in step with GetResourceNameWithSeparator.
        byte[] buf = Encoder.ReadOptimized(97, stream);

        return Assembly.Load(buf);
      }

      return null;
    }

    /// <summary>
    /// Gets the resource name from the assmbly.
    /// </summary>
    /// <param name="assembly">The assembly.</param>
    /// <returns>The resource name.</returns>
    private static string GetResourceNameWithSeparator(Assembly assembly)
    {
      var asmName = assembly.FullName;

      // strip everything after ','
      int sepIndex = asmName.IndexOf(',');
      if (sepIndex >= 0)
        asmName = asmName.Substring(0, sepIndex);
      return asmName + '&';
    }

    /// <summary>
    /// Handles the encrypted resource items.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="args">The <see cref="System.ResolveEventArgs"/> instance containing the event data.</param>
    /// <returns>The resource item.</returns>
    private static Assembly HandleResourceResolve(object sender, ResolveEventArgs args)
    {
      // This can run during the type initializer, before Resources has been assigned.
      if (Resources != null)
      {
        // search the resource name inside the resource assembly
        foreach (var x in Resources.GetManifestResourceNames())
        {
          // The comparison is exact and case-sensitive, and the first match returns the whole
          // resource assembly.
          if (x == args.Name)
            return Resources;
        }
        // there is no assembly that contains the requested resource
        return null;
      }
      else
      {
        // resource assembly has not been loaded
        return Resources;
      }
    }
  }
}
