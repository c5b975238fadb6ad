using System;
using System.Reflection;
using GarbeNix.LegiTest.LegiTestToolRegistration;
using Microsoft.Win32;
using Xunit;

// Under Mono, Registry.CurrentUser is kept in files under ~/.mono/registry. Each test uses its own
// Visual Studio version key and deletes it afterwards.
public class RegistrationProgramTests : IDisposable
{
    private const string CSharpProject = "{FAE04EC1-301F-11D3-BF4B-00C04F79EFBC}";
    private const string ToolGuid = "{6D3F1C2A-7B4E-4F1A-9C3D-2E5B8A9F0C11}";
    private readonly string _version = "99." + Guid.NewGuid().ToString("N").Substring(0, 8);
    private string ConfigPath => @"Software\Microsoft\VisualStudio\" + _version + "_Config";

    public RegistrationProgramTests()
    {
        Registry.CurrentUser.CreateSubKey(ConfigPath + @"\CLSID").Close();
        Registry.CurrentUser.CreateSubKey(ConfigPath + @"\Generators\" + CSharpProject).Close();
    }

    public void Dispose()
    {
        Registry.CurrentUser.DeleteSubKeyTree(ConfigPath, false);
    }

    private static void RunMain(params string[] args)
    {
        var main = typeof(CustomToolRegistryHelper).Assembly
            .GetType("EmbeddedAssemblyLoader.RegistrationProgram")
            .GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static);
        try
        {
            main.Invoke(null, new object[] { args });
        }
        catch (TargetInvocationException e)
        {
            throw e.InnerException;
        }
    }

    private string[] Arguments(params string[] leading)
    {
        var args = new[]
        {
            _version, "LegiTestCustomTool", ToolGuid, "GarbeNix.LegiTest.VsExtension, Version=1.0.0.0",
            "GarbeNix.LegiTest.VsExtension.LegiTestCustomTool", "file:///opt/legitest/GarbeNix.LegiTest.VsExtension.dll",
            "/opt/legitest/mscoree.dll", "Both", "LegiTest Generator Tool for Visual Studio", "True", "True", "False", ".LegiTest"
        };
        var all = new string[leading.Length + args.Length];
        leading.CopyTo(all, 0);
        args.CopyTo(all, leading.Length);
        return all;
    }

    [Fact]
    public void ThirteenArgumentsRegisterTheClassAndTheCSharpGenerator()
    {
        RunMain(Arguments());

        using (var classKey = Registry.CurrentUser.OpenSubKey(ConfigPath + @"\CLSID\" + ToolGuid))
        {
            Assert.Equal("GarbeNix.LegiTest.VsExtension.LegiTestCustomTool", classKey.GetValue(string.Empty));
            Assert.Equal("file:///opt/legitest/GarbeNix.LegiTest.VsExtension.dll", classKey.GetValue("CodeBase"));
            Assert.Equal("Both", classKey.GetValue("ThreadingModel"));
        }
        var projectPath = ConfigPath + @"\Generators\" + CSharpProject;
        using (var toolKey = Registry.CurrentUser.OpenSubKey(projectPath + @"\LegiTestCustomTool"))
        {
            Assert.Equal("LegiTest Generator Tool for Visual Studio", toolKey.GetValue(string.Empty));
            Assert.Equal(ToolGuid, toolKey.GetValue("CLSID"));
            Assert.Equal(1, toolKey.GetValue("GeneratesDesignTimeSource"));
        }
        using (var extensionKey = Registry.CurrentUser.OpenSubKey(projectPath + @"\.legitest"))
        {
            Assert.Equal("LegiTestCustomTool", extensionKey.GetValue(string.Empty));
        }
    }

    [Fact]
    public void LeadingProgramPathIsSkipped()
    {
        RunMain(Arguments("LegiTestToolRegistration.exe"));

        Assert.NotNull(Registry.CurrentUser.OpenSubKey(ConfigPath + @"\CLSID\" + ToolGuid));
    }

    [Fact]
    public void TooFewArgumentsFailWithoutWritingKeys()
    {
        var args = Arguments();
        Array.Resize(ref args, 12);

        Assert.Throws<IndexOutOfRangeException>(() => RunMain(args));
        Assert.Null(Registry.CurrentUser.OpenSubKey(ConfigPath + @"\CLSID\" + ToolGuid));
    }
}
