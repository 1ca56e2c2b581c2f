// Stand-in for IIS's management API (Microsoft.Web.Administration). It keeps application pools, sites
// and applications in an XML file shaped like IIS's applicationHost.config, at $IIS_STUB_CONFIG
// (default $STUBS_RUN/iis.xml). Only the members the LanraLor IIS helper calls are here.
namespace Microsoft.Web.Administration
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;

    public enum ManagedPipelineMode { Integrated = 0, Classic = 1 }

    public class ServerManager : IDisposable
    {
        private readonly string path;
        private XDocument doc;

        public ServerManager()
        {
            path = Environment.GetEnvironmentVariable("IIS_STUB_CONFIG");
            if (String.IsNullOrEmpty(path))
                path = Path.Combine(Environment.GetEnvironmentVariable("STUBS_RUN") ?? ".", "iis.xml");
            doc = File.Exists(path) ? XDocument.Load(path) : new XDocument(new XElement("configuration"));
            XElement host = Child(doc.Root, "system.applicationHost");
            ApplicationPools = new ApplicationPoolCollection(Child(host, "applicationPools"));
            Sites = new SiteCollection(Child(host, "sites"));
        }

        public ApplicationPoolCollection ApplicationPools { get; private set; }
        public SiteCollection Sites { get; private set; }

        public void CommitChanges()
        {
            string dir = Path.GetDirectoryName(Path.GetFullPath(path));
            Directory.CreateDirectory(dir);
            doc.Save(path);
        }

        // Lets go of the loaded configuration; changes not committed are dropped.
        public void Dispose()
        {
            doc = null;
            ApplicationPools = null;
            Sites = null;
        }

        // Returns the named child element, creating it in memory when absent.
        private static XElement Child(XElement parent, string name)
        {
            XElement e = parent.Element(name);
            if (e == null)
            {
                e = new XElement(name);
                parent.Add(e);
            }
            return e;
        }

        // The child element whose key attribute matches value, ignoring case as IIS does; null when absent.
        internal static XElement Find(XElement parent, string child, string key, string value)
        {
            return parent.Elements(child).FirstOrDefault(e => String.Equals((string)e.Attribute(key), value, StringComparison.OrdinalIgnoreCase));
        }
    }

    public class ApplicationPoolCollection : IEnumerable<ApplicationPool>
    {
        private readonly XElement element;

        internal ApplicationPoolCollection(XElement element) { this.element = element; }

        /// <summary>
        /// This appends a pool element even when a pool with that name already exists. IIS, unlike
        /// this stub, refuses a second pool with the same name.
        /// </summary>
        public ApplicationPool Add(string name)
        {
            XElement e = new XElement("add", new XAttribute("name", name));
            element.Add(e);
            return new ApplicationPool(e);
        }

        public IEnumerator<ApplicationPool> GetEnumerator()
        {
            return element.Elements("add").Select(e => new ApplicationPool(e)).ToList().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class ApplicationPool
    {
        private readonly XElement element;

        internal ApplicationPool(XElement element) { this.element = element; }

        public string Name
        {
            get { return (string)element.Attribute("name"); }
        }

        public string ManagedRuntimeVersion
        {
            get { return (string)element.Attribute("managedRuntimeVersion"); }
            set { element.SetAttributeValue("managedRuntimeVersion", value); }
        }

        public ManagedPipelineMode ManagedPipelineMode
        {
            get
            {
                string v = (string)element.Attribute("managedPipelineMode");
                return v == null ? ManagedPipelineMode.Integrated : (ManagedPipelineMode)Enum.Parse(typeof(ManagedPipelineMode), v);
            }
            set { element.SetAttributeValue("managedPipelineMode", value.ToString()); }
        }
    }

    public class SiteCollection
    {
        private readonly XElement element;

        internal SiteCollection(XElement element) { this.element = element; }

        public Site this[string name]
        {
            get
            {
                XElement e = ServerManager.Find(element, "site", "name", name);
                return e == null ? null : new Site(e);
            }
        }
    }

    public class Site
    {
        internal Site(XElement element) { Applications = new ApplicationCollection(element); }

        public ApplicationCollection Applications { get; private set; }
    }

    public class ApplicationCollection
    {
        private readonly XElement element;

        internal ApplicationCollection(XElement element) { this.element = element; }

        public Application this[string path]
        {
            get
            {
                XElement e = ServerManager.Find(element, "application", "path", path);
                return e == null ? null : new Application(e);
            }
        }
    }

    public class Application
    {
        internal Application(XElement element) { VirtualDirectories = new VirtualDirectoryCollection(element); }

        public VirtualDirectoryCollection VirtualDirectories { get; private set; }
    }

    public class VirtualDirectoryCollection
    {
        private readonly XElement element;

        internal VirtualDirectoryCollection(XElement element) { this.element = element; }

        // Null when absent, so a caller dereferencing it fails as with a missing directory in IIS.
        public VirtualDirectory this[string path]
        {
            get
            {
                XElement e = ServerManager.Find(element, "virtualDirectory", "path", path);
                return e == null ? null : new VirtualDirectory(e);
            }
        }
    }

    public class VirtualDirectory
    {
        internal VirtualDirectory(XElement element) { Attributes = new ConfigurationAttributeCollection(element); }

        public ConfigurationAttributeCollection Attributes { get; private set; }
    }

    public class ConfigurationAttributeCollection
    {
        private readonly XElement element;

        internal ConfigurationAttributeCollection(XElement element) { this.element = element; }

        public ConfigurationAttribute this[string name]
        {
            get
            {
                XAttribute a = element.Attribute(name);
                return a == null ? null : new ConfigurationAttribute(a);
            }
        }
    }

    public class ConfigurationAttribute
    {
        private readonly XAttribute attribute;

        internal ConfigurationAttribute(XAttribute attribute) { this.attribute = attribute; }

        public object Value
        {
            get { return attribute.Value; }
        }
    }
}
