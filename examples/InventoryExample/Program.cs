// 011 InventoryDllTest example (jobs I1-I3): collects this PC's inventory in all 32 categories, saves
// it, loads it and any other saved inventories into InventoryManager and runs one QueryManager search.
using System;
using System.Xml;
using InventoryDllTest;

class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 5)
        {
            Console.Error.WriteLine("usage: InventoryExample OUT.xml MATCHEXACT|MATCHSEQ|AVOIDEXACT|AVOIDSEQ|FINDALL CLASS MEMBER INPUT [OTHER.xml ...]");
            return 2;
        }

        // I1: every collector, its XML under ROOT (named after this PC) / HARDWARE or SOFTWARE.
        InventoryInfo_Base[] collectors = {
            new InventoryInfo_BaseBoard(), new InventoryInfo_Battery(), new InventoryInfo_BIOS(), new InventoryInfo_CDROM(),
            new InventoryInfo_ComputerSystem(), new InventoryInfo_DiskDrive(), new InventoryInfo_Display(), new InventoryInfo_Fan(),
            new InventoryInfo_HeatPipe(), new InventoryInfo_IdeController(), new InventoryInfo_IEEE1394Controller(),
            new InventoryInfo_IrDevice(), new InventoryInfo_Keyboard(), new InventoryInfo_Memory(), new InventoryInfo_NetworkAdapter(),
            new InventoryInfo_ParallelPort(), new InventoryInfo_PcmciaController(), new InventoryInfo_PointingDevice(),
            new InventoryInfo_PortableBattery(), new InventoryInfo_PortConnector(), new InventoryInfo_POTSModem(),
            new InventoryInfo_Printer(), new InventoryInfo_Processor(), new InventoryInfo_Refrigeration(),
            new InventoryInfo_ScsiController(), new InventoryInfo_SerialPort(), new InventoryInfo_Sound(),
            new InventoryInfo_SystemEnclosure(), new InventoryInfo_UsbController(), new InventoryInfo_VideoAdapter(),
            new InventoryInfo_OS(), new InventoryInfo_Product() };
        XmlDocument doc = new XmlDocument();
        XmlElement root = doc.CreateElement("ROOT");
        root.SetAttribute("name", Environment.MachineName);
        doc.AppendChild(root);
        XmlElement hardware = (XmlElement)root.AppendChild(doc.CreateElement("HARDWARE"));
        XmlElement software = (XmlElement)root.AppendChild(doc.CreateElement("SOFTWARE"));
        foreach (InventoryInfo_Base c in collectors)
        {
            string cls = c.GetType().Name.Substring("InventoryInfo_".Length);
            XmlDocument part;
            try { part = c.CollectInfo(); }
            catch (Exception e) { Console.WriteLine(cls + ": not collected (" + e.GetType().Name + ": " + e.Message + ")"); continue; }
            if (part == null) { Console.WriteLine(cls + ": none"); continue; }
            XmlElement group = c is InventoryInfo_OS || c is InventoryInfo_Product ? software : hardware;
            group.AppendChild(doc.ImportNode(part.DocumentElement, true));
            foreach (XmlElement device in part.SelectNodes("/ITEM[not(ELEMENT)] | /ITEM/ELEMENT"))
            {
                Console.Write(device.GetAttribute("name") + ":");
                foreach (XmlElement p in device.SelectNodes("*")) Console.Write(" " + p.Name + "=" + p.InnerText + ";");
                Console.WriteLine();
            }
        }
        doc.Save(args[0]);
        Console.WriteLine("saved " + args[0]);

        // I2: the saved inventories, through each collector's SetSingleInfo.
        for (int i = 0; i < args.Length; i = i == 0 ? 5 : i + 1)
        {
            XmlDocument saved = new XmlDocument();
            saved.Load(args[i]);
            Inventory inv = new Inventory(saved);
            InventoryManager.Instance.InvList.Add(inv);
            Console.WriteLine("loaded " + inv.PCName + " from " + args[i]);
        }

        // I3: one search over all loaded PCs.
        QueryManager qm = new QueryManager();
        qm.Add((EQueryType)Enum.Parse(typeof(EQueryType), "QueryType_" + args[1].ToUpper()), args[2], args[3], args[4]);
        foreach (QueryResult r in qm.QueryResultsList)
        {
            Console.WriteLine("search " + r.QueryType + " " + r.Info + "." + r.MemberToSearch + " \"" + r.InputString + "\": "
                + r.SingleResults.Count + " result(s)");
            foreach (SingleQueryResult s in r.SingleResults)
                Console.WriteLine("  \"" + s.ReturnedString + "\" on " + string.Join(", ", s.PCNames));
        }
        return 0;
    }
}
