/*
 * Checks InstallHelper2 against the XML-backed IIS stub. Each test points IIS_STUB_CONFIG at a
 * file in a fresh temporary folder, and where needed points SystemDrive at that folder, then
 * asserts on what the helper returns or writes. The two path tests decide whether appcmd.exe and
 * Microsoft.Web.Administration.dll exist under inetsrv. With them present the test expects the
 * configured physical path, and with them absent it expects a folder under the drive's wwwroot.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using LanraLor.Install.IISHelper;
using Xunit;

// All tests share process-wide state (environment variables, the /inetsrv folder), so they sit in one
// class and xunit runs them one after another. Run under Mono with MONO_IOMAP=all.
public class InstallHelper2Tests
{
    // Under Mono Environment.SystemDirectory is "", so these map to /inetsrv/... with MONO_IOMAP=all.
    private static readonly string InetSrv = Environment.SystemDirectory + @"\inetsrv";

    /// <summary>
    /// Restoring in the finally block puts the old values back even when an assertion throws, so
    /// the next test starts clean. Passing null removes the variable while the body runs.
    /// </summary>
    private static void WithEnv(string config, string systemDrive, Action body)
    {
        string oldConfig = Environment.GetEnvironmentVariable("IIS_STUB_CONFIG");
        string oldDrive = Environment.GetEnvironmentVariable("SystemDrive");
        Environment.SetEnvironmentVariable("IIS_STUB_CONFIG", config);
        Environment.SetEnvironmentVariable("SystemDrive", systemDrive);
        try { body(); }
        finally
        {
            Environment.SetEnvironmentVariable("IIS_STUB_CONFIG", oldConfig);
            Environment.SetEnvironmentVariable("SystemDrive", oldDrive);
        }
    }

    private static string TempDir()
    {
        // The GUID in "N" form is 32 hex digits, so each test gets its own folder and never sees
        // files left by another test.
        string dir = Path.Combine(Path.GetTempPath(), "iishelper-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        return dir;
    }

    [Fact]
    public void CreateLanraLorAppPool_MakesPoolAvailable()
    {
        string dir = TempDir();
        string config = Path.Combine(dir, "iis.xml");
        WithEnv(config, null, () =>
        {
            // The config file does not exist yet, so the stub starts from an empty configuration
            // and finds no pool.
            Assert.False(InstallHelper2.IsLanraLorAppPoolAvailable());
            InstallHelper2.CreateLanraLorAppPool();
            Assert.True(InstallHelper2.IsLanraLorAppPoolAvailable());

            // Single() fails if the helper wrote no pool or more than one.
            XElement pool = XDocument.Load(config).Descendants("applicationPools").Elements("add").Single();
            Assert.Equal("LanraLorAppPool", (string)pool.Attribute("name"));
            Assert.Equal("v4.0", (string)pool.Attribute("managedRuntimeVersion"));
            Assert.Equal("Integrated", (string)pool.Attribute("managedPipelineMode"));
        });
        Directory.Delete(dir, true);
    }

    [Fact]
    public void GetLanraLorIISPath_ReadsApplicationPhysicalPath_WhenIisFilesExist()
    {
        string dir = TempDir();
        string config = Path.Combine(dir, "iis.xml");
        // Builds the smallest configuration holding Default Web Site, application /LanraLor and
        // its root virtual directory with a physical path.
        new XDocument(new XElement("configuration", new XElement("system.applicationHost",
            new XElement("sites", new XElement("site", new XAttribute("name", "Default Web Site"),
                new XElement("application", new XAttribute("path", "/LanraLor"),
                    new XElement("virtualDirectory", new XAttribute("path", "/"),
                        new XAttribute("physicalPath", @"D:\web\lanralor")))))))).Save(config);

        // Records what already existed, so the cleanup removes only the folder and files this test
        // created.
        bool madeDir = !Directory.Exists(InetSrv);
        Directory.CreateDirectory(InetSrv);
        string[] files = { InetSrv + @"\appcmd.exe", InetSrv + @"\Microsoft.Web.Administration.dll" };
        string[] made = files.Where(f => !File.Exists(f)).ToArray();
        foreach (string f in made) File.WriteAllText(f, "");
        try
        {
            WithEnv(config, null, () => Assert.Equal(@"D:\web\lanralor", InstallHelper2.GetLanraLorIISPath()));
        }
        finally
        {
            foreach (string f in made) File.Delete(f);
            if (madeDir) Directory.Delete(InetSrv);
            Directory.Delete(dir, true);
        }
    }

    [Fact]
    public void GetLanraLorIISPath_FallsBackToWebRoot_WhenIisFilesAbsent()
    {
        string drive = TempDir();
        Directory.CreateDirectory(drive + @"\inetpub\wwwroot");
        string aside = Directory.Exists(InetSrv) ? InetSrv + "-aside-" + Guid.NewGuid().ToString("N") : null;
        if (aside != null) Directory.Move(InetSrv, aside);
        try
        {
            WithEnv(Path.Combine(drive, "iis.xml"), drive,
                () => Assert.Equal(drive + @"\inetpub\wwwroot\lanralor", InstallHelper2.GetLanraLorIISPath()));
        }
        finally
        {
            if (aside != null) Directory.Move(aside, InetSrv);
            Directory.Delete(drive, true);
        }
    }
}
