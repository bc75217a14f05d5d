/*
 * Reads the WMI class Win32_BIOS into an XML document, and separately stores individual BIOS
 * values by key so string properties can return them. CollectInfo queries through the scope held
 * in the inherited _OMS field. It writes children for identification code, manufacturer, name,
 * release date, status and version, then one child per code in the BIOSCharacteristics array, each
 * with the text "True". SetSingleInfo is a separate path: it uppercases a key, matches it against
 * EInventoryItem_BIOS member names and stores the value in one backing field. The properties
 * change only through SetSingleInfo, never through CollectInfo.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    public class InventoryInfo_BIOS : InventoryInfo_Base
    {
        /// <summary>
        /// Every property, including the support flags, is a string that returns its backing field
        /// unchanged, so callers receive exactly the text that was passed to SetSingleInfo and must
        /// interpret it themselves.
        /// </summary>
        public string Name { get { return _strName; } }
        public string IDCode { get { return _strIDCode; } }
        public string Manufacturer { get { return _strMan; } }
        public string Version { get { return _strVersion; } }
        public string ReleaseDate { get { return _strRelDate; } }
        public string Status { get { return _strStatus; } }
        public string ISASupport { get { return _strISASupport; } }
        public string MCASupport { get { return _strMCASupport; } }
        public string EISASupport { get { return _strEISASupport; } }
        public string PCISupport { get { return _strPCISupport; } }
        public string PCMCIASupport { get { return _strPCMCIASupport; } }
        public string PNPSupport { get { return _strPNPSupport; } }
        public string APMSupport { get { return _strAPMSupport; } }
        public string Upgradable { get { return _strUpgradable; } }
        public string ShadowingAllowed { get { return _strShadowingAllowed; } }
        public string VLVESASupport { get { return _strVLVESASupport; } }
        public string ESCDSupport { get { return _strESCDSupport; } }
        public string CDBootSupport { get { return _strCDBootSupport; } }
        public string SelectableBootSupport { get { return _strSelectableBootSupport; } }
        public string IsROMSocketed { get { return _strIsROMSocketed; } }
        public string PCMCIABootSupport { get { return _strPCMCIABootSupport; } }
        public string EDDSpecSupport { get { return _strEDDSpecSupport; } }
        public string FloppyNECSupport { get { return _strFloppyNECSupport; } }
        public string FloppyToshibaSupport { get { return _strFloppyToshibaSupport; } }
        public string Floppy360kSupport { get { return _strFloppy360kSupport; } }
        public string Floppy1200kSupport { get { return _strFloppy1200kSupport; } }
        public string Floppy720kSupport { get { return _strFloppy720kSupport; } }
        public string Floppy2880kSupport {get { return _strFloppy2880kSupport ; } }
        public string PrintScreenSupport { get { return _strPrintScreenSupport; } }
        public string KeyboardSupport { get { return _strKeyboardSupport; } }
        public string SerialSupport { get { return _strSerialSupport; } }
        public string PrinterSupport { get { return _strPrinterSupport; } }
        public string CGAVideoSupport { get { return _strCGAVideoSupport; } }
        public string NECPC98 { get { return _strNECPC98; } }
        public string ACPISupport { get { return _strACPISupport; } }
        public string USBLegacySupport { get { return _strUSBLegacySupport; } }
        public string AGPSupport { get { return _strAGPSupport; } }
        public string I20BootSupport { get { return _strI20BootSupport; } }
        public string LS120BootSupport { get { return _strLS120BootSupport; } }
        public string ATAPIZipDriveBootSupport { get { return _strATAPIZipDriveBootSupport; } }
        public string IEEE1394BootSupport { get { return _strIEEE1394BootSupport; } }
        public string SmartBatterySupport { get { return _strSmartBatterySupport; } }

        /// <summary>
        /// All 42 fields start as empty strings, which is what a property returns until
        /// SetSingleInfo receives its key.
        /// </summary>
        private string _strMan = ""; 
        private string _strIDCode = ""; 
        private string _strName = ""; 
        private string _strVersion = ""; 
        private string _strRelDate = ""; 
        private string _strStatus = "";
        private string _strISASupport = "";
        private string _strMCASupport = "";
        private string _strEISASupport = "";
        private string _strPCISupport = "";
        private string _strPCMCIASupport = "";
        private string _strPNPSupport = "";
        private string _strAPMSupport = "";
        private string _strUpgradable = "";
        private string _strShadowingAllowed = "";
        private string _strVLVESASupport = "";
        private string _strESCDSupport = "";
        private string _strCDBootSupport = "";
        private string _strSelectableBootSupport = "";
        private string _strIsROMSocketed = "";
        private string _strPCMCIABootSupport = "";
        private string _strEDDSpecSupport ="";
        private string _strFloppyNECSupport = "";
        private string _strFloppyToshibaSupport = "";
        private string _strFloppy360kSupport = "";
        private string _strFloppy1200kSupport = "";
        private string _strFloppy720kSupport = "";
        private string _strFloppy2880kSupport = "";
        private string _strPrintScreenSupport = "";
        private string _strKeyboardSupport = "";
        private string _strSerialSupport = "";
        private string _strPrinterSupport = "";
        private string _strCGAVideoSupport = "";
        private string _strNECPC98 = "";
        private string _strACPISupport = "";
        private string _strUSBLegacySupport = "";
        private string _strAGPSupport = "";
        private string _strI20BootSupport = "";
        private string _strLS120BootSupport = "";
        private string _strATAPIZipDriveBootSupport = "";
        private string _strIEEE1394BootSupport = "";
        private string _strSmartBatterySupport ="" ;
        
        public InventoryInfo_BIOS() {}
        ~InventoryInfo_BIOS() {}

        /// <summary>
        /// Checks 42 keys, each with its own if, so all comparisons run even after a match.
        /// Matching is case-insensitive for the caller because s is uppercased first, while the
        /// enum names are compared exactly as ToString returns them. A key matching nothing leaves
        /// the object unchanged; a null key throws at ToUpper.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            s = s.ToUpper();
            if (s == EInventoryItem_BIOS.MANUFACTURER.ToString())
            {
                _strMan = val;
            }
            if (s == EInventoryItem_BIOS.NAME.ToString())
            {
                _strName = val;
            }
            if (s == EInventoryItem_BIOS.RELEASEDATE.ToString())
            {
                _strRelDate = val;
            }
            if (s == EInventoryItem_BIOS.STATUS.ToString())
            {
                _strStatus = val;
            }
            if (s == EInventoryItem_BIOS.VERSION.ToString())
            {
                _strVersion = val;
            }
            // Accepts a second spelling besides the IDCODE member name. "IDENTIFICATIONCODE" is
            // the uppercased form of the IdentificationCode element that CollectInfo writes, so
            // that element name can be passed straight back in.
            if (s == EInventoryItem_BIOS.IDCODE.ToString() || s == "IDENTIFICATIONCODE")
            {
                _strIDCode = val;
            }
            if (s == EInventoryItem_BIOS.ISASUPPORT.ToString())
            {
                _strISASupport = val;
            }
            if (s == EInventoryItem_BIOS.MCASUPPORT.ToString())
            {
                _strMCASupport = val;
            }
            if (s == EInventoryItem_BIOS.EISASUPPORT.ToString())
            {
                _strEISASupport = val;
            }
            if (s == EInventoryItem_BIOS.PCISUPPORT.ToString())
            {
                _strPCISupport = val;
            }
            if (s == EInventoryItem_BIOS.PCMCIASUPPORT.ToString())
            {
                _strPCMCIASupport = val;
            }
            if (s == EInventoryItem_BIOS.PNPSUPPORT.ToString())
            {
                _strPNPSupport = val;
            }
            if (s == EInventoryItem_BIOS.APMSUPPORT.ToString())
            {
                _strAPMSupport = val;
            }
            if (s == EInventoryItem_BIOS.UPGRADABLE.ToString())
            {
                _strUpgradable = val;
            }
            // The SHADOWING key fills the field behind ShadowingAllowed. Because the key and the
            // property name differ, callers must pass the enum member name, not the property name.
            if (s == EInventoryItem_BIOS.SHADOWING.ToString())
            {
                _strShadowingAllowed = val;
            }
            if (s == EInventoryItem_BIOS.VLVESASUPPORT.ToString())
            {
                _strVLVESASupport = val;
            }
            if (s == EInventoryItem_BIOS.ESCDSUPPORT.ToString())
            {
                _strESCDSupport = val;
            }
            if (s == EInventoryItem_BIOS.CDBOOTSUPPORT.ToString())
            {
                _strCDBootSupport = val;
            }
            if (s == EInventoryItem_BIOS.SELECTABLEBOOTSUPPORT.ToString())
            {
                _strSelectableBootSupport = val;
            }
            if (s == EInventoryItem_BIOS.ISROMSOCKETED.ToString())
            {
                _strIsROMSocketed = val;
            }
            if (s == EInventoryItem_BIOS.PCMCIABOOTSUPPORT.ToString())
            {
                _strPCMCIABootSupport = val;
            }
            if (s == EInventoryItem_BIOS.EDDSPECSUPPORT.ToString())
            {
                _strEDDSpecSupport = val;
            }
            if (s == EInventoryItem_BIOS.FLOPPYNECSUPPORT.ToString())
            {
                _strFloppyNECSupport = val;
            }
            if (s == EInventoryItem_BIOS.FLOPPYTOSHIBASUPPORT.ToString())
            {
                _strFloppyToshibaSupport = val;
            }
            if (s == EInventoryItem_BIOS.FLOPPY360KSUPPORT.ToString())
            {
                _strFloppy360kSupport = val;
            }
            if (s == EInventoryItem_BIOS.FLOPPY1200KSUPPORT.ToString())
            {
                _strFloppy1200kSupport = val;
            }
            if (s == EInventoryItem_BIOS.FLOPPY720KSUPPORT.ToString())
            {
                _strFloppy720kSupport = val;
            }
            if (s == EInventoryItem_BIOS.FLOPPY2880KSUPPORT.ToString())
            {
                _strFloppy2880kSupport = val;
            }
            // Likewise, the PRINTSCREEN key fills the field behind PrintScreenSupport, so the
            // property name itself would not match.
            if (s == EInventoryItem_BIOS.PRINTSCREEN.ToString())
            {
                _strPrintScreenSupport = val;
            }
            if (s == EInventoryItem_BIOS.KEYBOARDSUPPORT.ToString())
            {
                _strKeyboardSupport = val;
            }
            if (s == EInventoryItem_BIOS.SERIALSUPPORT.ToString())
            {
                _strSerialSupport = val;
            }
            if (s == EInventoryItem_BIOS.PRINTERSUPPORT.ToString())
            {
                _strPrinterSupport = val;
            }
            if (s == EInventoryItem_BIOS.CGAVIDEOSUPPORT.ToString())
            {
                _strCGAVideoSupport = val;
            }
            if (s == EInventoryItem_BIOS.NECPC98.ToString())
            {
                _strNECPC98 = val;
            }
            if (s == EInventoryItem_BIOS.ACPISUPPORT.ToString())
            {
                _strACPISupport = val;
            }
            if (s == EInventoryItem_BIOS.USBLEGACYSUPPORT.ToString())
            {
                _strUSBLegacySupport = val;
            }
            if (s == EInventoryItem_BIOS.AGPSUPPORT.ToString())
            {
                _strAGPSupport = val;
            }
            if (s == EInventoryItem_BIOS.I20BOOTSUPPORT.ToString())
            {
                _strI20BootSupport = val;
            }
            if (s == EInventoryItem_BIOS.LS120BOOTSUPPORT.ToString())
            {
                _strLS120BootSupport = val;
            }
            if (s == EInventoryItem_BIOS.ATAPIZIPDRIVEBOOTSUPPORT.ToString())
            {
                _strATAPIZipDriveBootSupport = val;
            }
            if (s == EInventoryItem_BIOS.IEEE1394BOOTSUPPORT.ToString())
            {
                _strIEEE1394BootSupport = val;
            }
            if (s == EInventoryItem_BIOS.SMARTBATTERYSUPPORT.ToString())
            {
                _strSmartBatterySupport = val;
            }

        }

        /// <summary>
        /// Returns null when Win32_BIOS yields no instance. One instance becomes a single ITEM
        /// element named BIOS; several become ELEMENT children "BIOS 1", "BIOS 2" under an ITEM
        /// root named BIOS.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            ObjectQuery q = new ObjectQuery("select * from Win32_BIOS");
            ManagementObjectSearcher s = new ManagementObjectSearcher(_OMS, q);
            XmlDocument xd = null;
            XmlElement mainElement = null;

            ManagementObjectCollection objs = s.Get();

            if (objs.Count > 0)
            {
                xd = new XmlDocument();

                // The shared root exists only when there are two or more instances, because an
                // XmlDocument accepts a single document element.
                if (objs.Count > 1)
                {
                    mainElement = xd.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    xd.AppendChild(mainElement);
                    XMLHelper.XmlSetAttribute(xd, mainElement, "name", EInventoryItem_WMIClass.BIOS.ToString());
                }

                int objindx = 1;
                string id = "";
                // Each instance's element is attached to the document or to the root before its
                // children are added; the children below are then appended to that element.
                foreach (ManagementObject obj in objs)
                {
                    XmlElement mainItem = null;
                    if (mainElement != null)
                    {
                        mainItem = xd.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        id = " " + objindx.ToString();
                    }
                    else
                    {
                        mainItem = xd.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }

                    XMLHelper.XmlSetAttribute(xd, mainItem, "name", EInventoryItem_WMIClass.BIOS.ToString() + id);

                    if (mainElement != null)
                    {
                        mainElement.AppendChild(mainItem);
                    }
                    else
                    {
                        xd.AppendChild(mainItem);
                    }

                    // Every property below is wrapped in its own try, so a null value drops only
                    // that one child while the rest are still written. Only NullReferenceException
                    // is caught.
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "IdentificationCode", obj["IdentificationCode"].ToString(), "name", "Identification code");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Manufacturer", obj["Manufacturer"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Name", obj["Name"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    // The raw ReleaseDate string goes through WMICodeTranslator.TranslateDate
                    // before it is written. A null value throws at ToString, and the child is left
                    // out.
                    try
                    {
                        String d = obj["ReleaseDate"].ToString();
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "ReleaseDate", WMICodeTranslator.TranslateDate(d), "name", "Release date");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Status", obj["Status"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Version", obj["Version"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    // BIOSCharacteristics is read as a UInt16 array. Each code is mapped by
                    // TranslateBiosFeats, and the ToString of the result becomes an element name
                    // with "True" as its text. An array of three codes therefore adds three such
                    // children, and a repeated code adds repeated elements. A null array makes
                    // foreach throw NullReferenceException, which is caught here, so no feature
                    // children appear.
                    try
                    {
                        UInt16[] biosFeats = (UInt16[])obj["BIOSCharacteristics"];
                        foreach (UInt16 feat in biosFeats)
                        {
                            XMLHelper.XmlCreateChildTextNode(xd, mainItem, WMICodeTranslator.TranslateBiosFeats(feat).ToString(), "True");
                        }
                    }
                    catch (NullReferenceException e) { }

                    // Counts instances from 1, giving the suffix used when several BIOS instances
                    // share the root.
                    objindx++;
                }
            }

            return xd;
        }
    }/*BiosInfoCollector*/
}
