/*
 * Looks up and sets up the IIS configuration for the LanraLor web front end. Each method opens its
 * own ServerManager and disposes it on return, so no state is shared between calls. The pool check
 * and pool creation act on the same pool name, and creation stages the pool with .NET 4 and the
 * integrated pipeline before committing it. The path lookup reads the physical path of the
 * /LanraLor application under Default Web Site, or builds a path under the default web root when
 * the IIS management files are absent. Every method traces exceptions and swallows them, so
 * callers see only false or null.
 */
namespace LanraLor.Install.IISHelper{
    using System;
    using System.Diagnostics;
    using Microsoft.Web.Administration;
    using System.IO;

    public static class InstallHelper2
    {
        public static bool IsLanraLorAppPoolAvailable()
        {
            try
            {
                using ServerManager serverManager = new ServerManager();
                foreach (ApplicationPool pool in serverManager.ApplicationPools)
                {
                    // The third argument makes the match case-insensitive, so a pool named
                    // "sellaviоapppool" also counts as present.
                    if (String.Compare(pool.Name, "LanraLorAppPool", true) == 0)
                        return true;
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine("Exception in IsLanraLorAppPoolAvailable: " + e.ToString());
            }

            // Reached both when no pool matches and when enumeration threw, so the caller cannot
            // tell absence from failure.
            return false;
        }

        public static void CreateLanraLorAppPool()
        {
            try
            {
                using ServerManager serverManager = new ServerManager();
                // Add only stages the pool in memory; nothing reaches the configuration until
                // CommitChanges below.
                ApplicationPool applicationPool = serverManager.ApplicationPools.Add("LanraLorAppPool");
                if (applicationPool != null)
                {
                    applicationPool.ManagedRuntimeVersion = "v4.0";
                    applicationPool.ManagedPipelineMode = ManagedPipelineMode.Integrated;
                }
                // Writes the pool and both settings together; a failure here is only traced,
                // leaving the pool uncreated.
                serverManager.CommitChanges();
            }
            catch (Exception e)
            {
                Trace.WriteLine("Exception in CreateLanraLorAppPool: " + e.ToString());
            }
        }


        /// <summary>
        /// LanraLor IIS Location - for Windows Installer Custom Action
        /// </summary>
        /// <returns>The LanraLor IIS path, or null if it cannot be determined.</returns>
        public static string GetLanraLorIISPath()
        {
            try
            {
                // E.g. with a system directory of C:\Windows\System32 this is
                // C:\Windows\System32\inetsrv\appcmd.exe; both files must exist before
                // ServerManager is used.
                string appCmdPath = Environment.SystemDirectory + @"\inetsrv\appcmd.exe";
                string msAdminDll = Environment.SystemDirectory + @"\inetsrv\Microsoft.Web.Administration.dll";

                if (File.Exists(appCmdPath) && File.Exists(msAdminDll))
                {
                    Trace.WriteLine("LanraLor using IIS ServerManager");
                    //Determine the Default Site physical location

                    using ServerManager sMan = new ServerManager();
                    if (sMan != null)
                    {
                        Site defaultSite = sMan.Sites["Default Web Site"];
                        if (defaultSite != null)
                        {
                            Microsoft.Web.Administration.Application lanralorApp = defaultSite.Applications["/LanraLor"];
                            if (lanralorApp != null)
                            {
                                // The root virtual directory's path is returned as stored, without
                                // expanding any environment variables in it; a missing root
                                // directory throws and ends in the catch.
                                string lanralorPhysPath = lanralorApp.VirtualDirectories["/"].Attributes["physicalPath"].Value.ToString();
                                if (lanralorPhysPath != null)
                                {
                                    Trace.WriteLine("LanraLor Web Application Physical Path: " + lanralorPhysPath);
                                    return lanralorPhysPath;
                                }

                            }
                        }
                        else
                        {
                            Trace.WriteLine("Failed to get default web site.  Check Default Web Site exists in IIS");
                        }
                    }
                    else
                    {
                        Trace.WriteLine("Failed to create Server Manager object");
                    }
                }
                else
                {
                    // E.g. SystemDrive "C:" gives C:\inetpub\wwwroot, and the returned
                    // C:\inetpub\wwwroot\lanralor need not exist yet.
                    string wwwroot = Environment.GetEnvironmentVariable("SystemDrive");
                    if (wwwroot != null)
                    {
                        wwwroot = wwwroot + @"\inetpub\wwwroot";

                        if (Directory.Exists(wwwroot))
                        {
                            return wwwroot + "\\lanralor";
                        }
                    }
                }
            }
            catch (Exception e)
            {

                Trace.WriteLine("Failed to find IIS LanraLor path: " + e.ToString());
            }


            // Also returned when the site or application is missing or the web root directory does
            // not exist.
            return null;
        }



    }
}
