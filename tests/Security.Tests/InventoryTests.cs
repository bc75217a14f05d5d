using System;
using System.IO;
using System.Linq;
using System.Xml;
using InventoryDllTest;
using Microsoft.Win32;
using Xunit;

// 011 InventoryDllTest: I1 collect, I2 load into Inventory / InventoryManager, I3 search (QueryManager).
// InventoryManager is one per process, so these tests run one after another in this class.
public class InventoryTests : IDisposable
{
    public InventoryTests() { InventoryManager.Instance.InvList.Clear(); }
    public void Dispose() { InventoryManager.Instance.InvList.Clear(); }

    private static XmlDocument Xml(string s) { var d = new XmlDocument(); d.LoadXml(s); return d; }

    private static string NewFolder()
    {
        string dir = Path.Combine(Path.GetTempPath(), "inv-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        return dir;
    }

    // Two PCs: PC1 with two network adapters, PC2 with one.
    private static void LoadTwoPCs()
    {
        InventoryManager.Instance.InvList.Add(new Inventory(Xml(
            "<ROOT name='PC1'><HARDWARE><ITEM name='NETWORKADAPTER'>" +
            "<ELEMENT name='NETWORKADAPTER 1'><Name>Intel Pro</Name></ELEMENT>" +
            "<ELEMENT name='NETWORKADAPTER 2'><Name>Realtek</Name></ELEMENT></ITEM></HARDWARE></ROOT>")));
        InventoryManager.Instance.InvList.Add(new Inventory(Xml(
            "<ROOT name='PC2'><HARDWARE><ITEM name='NETWORKADAPTER'><Name>INTEL PRO</Name></ITEM></HARDWARE></ROOT>")));
    }

    private static string Search(EQueryType type, string input)
    {
        var qm = new QueryManager();
        qm.Add(type, "NETWORKADAPTER", "NAME", input);
        return string.Join(" | ", qm.QueryResultsList.Single().SingleResults
            .Select(r => r.ReturnedString + ":" + string.Join(",", r.PCNames)));
    }

    [Fact] // I1
    public void CollectInfoWritesThisMachinesComputerSystem()
    {
        XmlDocument doc = new InventoryInfo_ComputerSystem().CollectInfo();
        Assert.Equal("COMPUTERSYSTEM", doc.DocumentElement.GetAttribute("name"));
        Assert.Equal(Environment.MachineName, doc.DocumentElement["Name"].InnerText, ignoreCase: true);
    }

    [Fact] // I1 products, from the Uninstall key of Mono's registry (seeded here); nameless entries are left out
    public void ProductCollectsTheUninstallKey()
    {
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", NewFolder());
        using (RegistryKey u = Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Uninstall"))
        {
            using (RegistryKey k = u.CreateSubKey("editor")) { k.SetValue("DisplayName", "Text Editor"); k.SetValue("Publisher", "Lab"); k.SetValue("DisplayVersion", "2.1"); }
            using (RegistryKey k = u.CreateSubKey("{patch}")) { k.SetValue("DisplayName", "{patch}"); }
        }
        XmlDocument doc = new InventoryInfo_Product().CollectInfo();
        var inv = new Inventory(doc);
        Assert.Equal("Text Editor|Lab|2.1|no install path found", string.Join(",", inv.Product.Select(p => p.Name + "|" + p.Vendor + "|" + p.Version + "|" + p.InstallLocation)));
    }

    [Fact] // I2: collected XML back through SetSingleInfo, one device per ELEMENT, group values as one value each
    public void InventoryLoadsCollectedXml()
    {
        XmlDocument cs = new InventoryInfo_ComputerSystem().CollectInfo();
        string dir = NewFolder();
        string file = Path.Combine(dir, "pc.xml");
        var root = Xml("<ROOT name='PC1'><HARDWARE/></ROOT>");
        root.DocumentElement["HARDWARE"].AppendChild(root.ImportNode(cs.DocumentElement, true));
        root.Save(file);
        var loaded = new XmlDocument();
        loaded.Load(file);
        var inv = new Inventory(loaded);
        InventoryManager.Instance.InvList.Add(inv);
        Assert.Equal("PC1", InventoryManager.Instance.InvList.Single().PCName);
        Assert.Equal(cs.DocumentElement["Name"].InnerText, inv.ComputerSystem.Single().Name);
        Assert.Equal(cs.DocumentElement["TotalPhysicalMemory"].InnerText, inv.ComputerSystem.Single().TotalPhysicalMemory);
    }

    [Fact] // values written under WMI's names are read back under the members' names
    public void SetSingleInfoTakesTheNamesCollectInfoWrites()
    {
        var inv = new Inventory(Xml(
            "<ROOT name='PC1'><ITEM name='BIOS'><IdentificationCode>ID-7</IdentificationCode><ACPISUPPORT>True</ACPISUPPORT></ITEM>" +
            "<ITEM name='NETWORKADAPTER'><ELEMENT name='NETWORKADAPTER 1'><DefaultIPGateways><DefaultIPGateway_1>10.0.0.1</DefaultIPGateway_1></DefaultIPGateways>" +
            "<IPAddresses><Ip1>10.0.0.5</Ip1><Ip2>fe80::1</Ip2></IPAddresses><TcpNumConnections>50</TcpNumConnections></ELEMENT></ITEM>" +
            "<ITEM name='MEMORY'><ELEMENT name='MEMORY 1'><MemoryType>DDR3</MemoryType></ELEMENT></ITEM>" +
            "<ITEM name='SYSTEMENCLOSURE'><NumberOfPowerCords>2</NumberOfPowerCords></ITEM>" +
            "<ITEM name='PRINTER'><TTOption>Download</TTOption></ITEM></ROOT>"));
        Assert.Equal("ID-7", inv.BIOS[0].IDCode);
        Assert.Equal("True", inv.BIOS[0].ACPISupport);
        Assert.Equal("10.0.0.1", inv.NetworkAdapter[0].DefaultIPGateways);
        Assert.Equal("10.0.0.5", inv.NetworkAdapter[0].IPAddress);
        Assert.Equal("50", inv.NetworkAdapter[0].TcpNumberOfConnections);
        Assert.Equal("DDR3", inv.MemoryBank[0].MemoryType);
        Assert.Equal("", inv.MemoryBank[0].Model);
        Assert.Equal("2", inv.SystemEnclosure[0].NumberOfPowerCords);
        Assert.Equal("Download", inv.Printer[0].TrueTypeOption);
    }

    [Fact] // I3 and ClearAll
    public void FindAllListsEachValueWithItsPCs()
    {
        LoadTwoPCs();
        var qm = new QueryManager();
        qm.Add(EQueryType.QueryType_FINDALL, "NETWORKADAPTER", "NAME", null);
        Assert.Equal(new[] { "Intel Pro", "Realtek", "INTEL PRO" }, qm.QueryResultsList[0].SingleResults.Select(r => r.ReturnedString));
        qm.ClearAll();
        Assert.Empty(qm.QueryResultsList);
    }

    [Fact] // every value of each PC, case ignored, all PCs in one entry
    public void MatchExactComparesEveryValueOfEachPC()
    {
        LoadTwoPCs();
        Assert.Equal("INTEL PRO:PC1,PC2", Search(EQueryType.QueryType_MATCHEXACT, "intel pro"));
        Assert.Equal("Realtek:PC1", Search(EQueryType.QueryType_MATCHEXACT, "Realtek"));
    }

    [Fact] // contained text, case ignored, one entry per exact value
    public void MatchSequenceGroupsByExactValue()
    {
        LoadTwoPCs();
        Assert.Equal("Intel Pro:PC1 | INTEL PRO:PC2", Search(EQueryType.QueryType_MATCHSEQ, "pro"));
        Assert.Equal("Intel Pro:PC1 | Realtek:PC1 | INTEL PRO:PC2", Search(EQueryType.QueryType_MATCHSEQ, "e"));
    }

    [Fact] // every value that differs from the input
    public void AvoidExactListsEveryOtherValue()
    {
        LoadTwoPCs();
        Assert.Equal("Realtek:PC1", Search(EQueryType.QueryType_AVOIDEXACT, "intel pro"));
    }

    [Fact] // every value that lacks the input text
    public void AvoidSequenceListsValuesWithoutTheText()
    {
        LoadTwoPCs();
        Assert.Equal("Intel Pro:PC1 | INTEL PRO:PC2", Search(EQueryType.QueryType_AVOIDSEQ, "tek"));
    }

    [Fact] // no input searches as the empty text
    public void NullInputSearchesAsEmptyText()
    {
        LoadTwoPCs();
        Assert.Equal("", Search(EQueryType.QueryType_MATCHEXACT, null));
        Assert.Equal("", Search(EQueryType.QueryType_AVOIDSEQ, null));
    }
}
