using System;
using System.Collections.Generic;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// One PC's inventory: its name and, for each category, one InventoryInfo object per device.
    /// It is filled from the XML that the collectors' CollectInfo writes (an ITEM named after the
    /// EInventoryItem_WMIClass member, holding one child per property, or one ELEMENT per device),
    /// under a ROOT whose name attribute is the PC name (HARDWARE and SOFTWARE group the items).
    /// </summary>
    public class Inventory
    {
        private string _strPCName = "";

        public string PCName { get { return _strPCName; } }

        public List<InventoryInfo_BaseBoard> BaseBoard = new List<InventoryInfo_BaseBoard>();
        public List<InventoryInfo_Battery> Battery = new List<InventoryInfo_Battery>();
        public List<InventoryInfo_BIOS> BIOS = new List<InventoryInfo_BIOS>();
        public List<InventoryInfo_CDROM> CDROM = new List<InventoryInfo_CDROM>();
        public List<InventoryInfo_ComputerSystem> ComputerSystem = new List<InventoryInfo_ComputerSystem>();
        public List<InventoryInfo_DiskDrive> DiskDrive = new List<InventoryInfo_DiskDrive>();
        public List<InventoryInfo_Display> Display = new List<InventoryInfo_Display>();
        public List<InventoryInfo_Fan> Fan = new List<InventoryInfo_Fan>();
        public List<InventoryInfo_HeatPipe> HeatPipe = new List<InventoryInfo_HeatPipe>();
        public List<InventoryInfo_IdeController> IdeController = new List<InventoryInfo_IdeController>();
        public List<InventoryInfo_IEEE1394Controller> One_Three_Nine_Four = new List<InventoryInfo_IEEE1394Controller>();
        public List<InventoryInfo_IrDevice> IrDevice = new List<InventoryInfo_IrDevice>();
        public List<InventoryInfo_Keyboard> Keyboard = new List<InventoryInfo_Keyboard>();
        public List<InventoryInfo_Memory> MemoryBank = new List<InventoryInfo_Memory>();
        public List<InventoryInfo_NetworkAdapter> NetworkAdapter = new List<InventoryInfo_NetworkAdapter>();
        public List<InventoryInfo_OS> OperatingSystem = new List<InventoryInfo_OS>();
        public List<InventoryInfo_ParallelPort> ParallelPort = new List<InventoryInfo_ParallelPort>();
        public List<InventoryInfo_PcmciaController> PcmciaController = new List<InventoryInfo_PcmciaController>();
        public List<InventoryInfo_PointingDevice> PointingDevice = new List<InventoryInfo_PointingDevice>();
        public List<InventoryInfo_PortableBattery> PortableBattery = new List<InventoryInfo_PortableBattery>();
        public List<InventoryInfo_PortConnector> PortConnector = new List<InventoryInfo_PortConnector>();
        public List<InventoryInfo_POTSModem> POTSModem = new List<InventoryInfo_POTSModem>();
        public List<InventoryInfo_Printer> Printer = new List<InventoryInfo_Printer>();
        public List<InventoryInfo_Processor> Processor = new List<InventoryInfo_Processor>();
        public List<InventoryInfo_Product> Product = new List<InventoryInfo_Product>();
        public List<InventoryInfo_Refrigeration> Refrigeration = new List<InventoryInfo_Refrigeration>();
        public List<InventoryInfo_ScsiController> ScsiController = new List<InventoryInfo_ScsiController>();
        public List<InventoryInfo_SerialPort> SerialPort = new List<InventoryInfo_SerialPort>();
        public List<InventoryInfo_Sound> Sound = new List<InventoryInfo_Sound>();
        public List<InventoryInfo_SystemEnclosure> SystemEnclosure = new List<InventoryInfo_SystemEnclosure>();
        public List<InventoryInfo_UsbController> UsbController = new List<InventoryInfo_UsbController>();
        public List<InventoryInfo_VideoAdapter> VideoAdapter = new List<InventoryInfo_VideoAdapter>();

        /// <summary>Reads an inventory document; a ROOT without a name takes the ComputerSystem's name.</summary>
        public Inventory(XmlDocument doc)
        {
            foreach (XmlElement item in doc.GetElementsByTagName(EInventoryItem_Main.ITEM.ToString()))
            {
                EInventoryItem_WMIClass cls;
                if (!Enum.TryParse(item.GetAttribute("name").Split(' ')[0], out cls) || cls == EInventoryItem_WMIClass.NONE) continue;
                XmlNodeList devices = item.GetElementsByTagName(EInventoryItem_Main.ELEMENT.ToString());
                if (devices.Count == 0)
                {
                    Load(cls, item);
                }
                foreach (XmlElement device in devices)
                {
                    Load(cls, device);
                }
            }
            if (doc.DocumentElement != null) _strPCName = doc.DocumentElement.GetAttribute("name");
            if (_strPCName == "" && ComputerSystem.Count > 0) _strPCName = ComputerSystem[0].Name;
        }

        private void Load(EInventoryItem_WMIClass cls, XmlElement device)
        {
            InventoryInfo_Base info = Add(cls);
            foreach (XmlNode prop in device.ChildNodes)
            {
                if (!(prop is XmlElement)) continue;
                // A group (IPAddresses, DefaultIPGateways, ...) gives each of its values under its own name.
                if (prop.SelectSingleNode("*") == null) info.SetSingleInfo(prop.Name, prop.InnerText);
                foreach (XmlNode value in prop.SelectNodes("*")) info.SetSingleInfo(prop.Name, value.InnerText);
            }
        }

        /// <summary>A new collector of the class, added to its list.</summary>
        private InventoryInfo_Base Add(EInventoryItem_WMIClass cls)
        {
            switch (cls)
            {
                case EInventoryItem_WMIClass.BASEBOARD: return Add(BaseBoard);
                case EInventoryItem_WMIClass.BATTERY: return Add(Battery);
                case EInventoryItem_WMIClass.BIOS: return Add(BIOS);
                case EInventoryItem_WMIClass.CDROM: return Add(CDROM);
                case EInventoryItem_WMIClass.COMPUTERSYSTEM: return Add(ComputerSystem);
                case EInventoryItem_WMIClass.DISKDRIVE: return Add(DiskDrive);
                case EInventoryItem_WMIClass.DISPLAY: return Add(Display);
                case EInventoryItem_WMIClass.FAN: return Add(Fan);
                case EInventoryItem_WMIClass.HEATPIPE: return Add(HeatPipe);
                case EInventoryItem_WMIClass.IDECONTROLLER: return Add(IdeController);
                case EInventoryItem_WMIClass.IEEE1394CONTROLLER: return Add(One_Three_Nine_Four);
                case EInventoryItem_WMIClass.IRDEVICE: return Add(IrDevice);
                case EInventoryItem_WMIClass.KEYBOARD: return Add(Keyboard);
                case EInventoryItem_WMIClass.MEMORY: return Add(MemoryBank);
                case EInventoryItem_WMIClass.NETWORKADAPTER: return Add(NetworkAdapter);
                case EInventoryItem_WMIClass.OS: return Add(OperatingSystem);
                case EInventoryItem_WMIClass.PARALLELPORT: return Add(ParallelPort);
                case EInventoryItem_WMIClass.PCMCIA: return Add(PcmciaController);
                case EInventoryItem_WMIClass.POINTINGDEVICE: return Add(PointingDevice);
                case EInventoryItem_WMIClass.PORTABLEBATTERY: return Add(PortableBattery);
                case EInventoryItem_WMIClass.PORTCONNECTOR: return Add(PortConnector);
                case EInventoryItem_WMIClass.POTSMODEM: return Add(POTSModem);
                case EInventoryItem_WMIClass.PRINTER: return Add(Printer);
                case EInventoryItem_WMIClass.PROCESSOR: return Add(Processor);
                case EInventoryItem_WMIClass.PRODUCT: return Add(Product);
                case EInventoryItem_WMIClass.REFRIGERATION: return Add(Refrigeration);
                case EInventoryItem_WMIClass.SCSICONTROLLER: return Add(ScsiController);
                case EInventoryItem_WMIClass.SERIALPORT: return Add(SerialPort);
                case EInventoryItem_WMIClass.SOUND: return Add(Sound);
                case EInventoryItem_WMIClass.SYSTEMENCLOSURE: return Add(SystemEnclosure);
                case EInventoryItem_WMIClass.USBCONTROLLER: return Add(UsbController);
                case EInventoryItem_WMIClass.VIDEOADAPTER: return Add(VideoAdapter);
            }
            return null;
        }

        private static T Add<T>(List<T> list) where T : InventoryInfo_Base, new()
        {
            T info = new T();
            list.Add(info);
            return info;
        }
    }
}
