/*
 * Reads the WMI classes Win32_ParallelPort and Win32_CDROMDrive and turns each class's instances
 * into an XML document. Separately, it stores single string values by key so that read-only
 * properties can return them. Both classes follow one pattern. CollectInfo queries through the
 * scope held in the inherited _OMS field, builds one element per instance with one child per
 * property, and returns null when nothing is found. SetSingleInfo has no link to CollectInfo: it
 * only fills the backing fields that the properties return, and those fields stay empty strings
 * until a matching key arrives.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    public class InventoryInfo_ParallelPort : InventoryInfo_Base
    {
        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strDevID; } }
        public string Name { get { return _strName; } }
        public string Status { get { return _strStatus; } }

        /// <summary>
        /// Every backing field starts as an empty string, so a property read before SetSingleInfo
        /// has matched its key returns "" rather than null.
        /// </summary>
        private string _strAvailability = "";
        private string _strDevID = "";
        private string _strName = "";
        private string _strStatus = "";

        public InventoryInfo_ParallelPort() {}
        ~InventoryInfo_ParallelPort() {}

        /// <summary>
        /// Uppercases the key, then compares it with the name of each EInventoryItem_PARALLELPORT
        /// member, so "DeviceID" and "deviceid" both reach the DEVICEID branch. The checks are
        /// separate ifs rather than else-if, so every comparison runs. A key that matches no member
        /// changes nothing, and a null key throws at ToUpper.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            s = s.ToUpper();
            if (s == EInventoryItem_PARALLELPORT.AVAILABILITY.ToString())
            {
                _strAvailability = val;
            }
            if (s == EInventoryItem_PARALLELPORT.DEVICEID.ToString())
            {
                _strDevID = val;
            }
            if (s == EInventoryItem_PARALLELPORT.NAME.ToString())
            {
                _strName = val;
            }
            if (s == EInventoryItem_PARALLELPORT.STATUS.ToString())
            {
                _strStatus = val;
            }
        }

        /// <summary>
        /// Returns null when the query finds no instance. A single instance becomes a lone ITEM
        /// document element whose name attribute is "PARALLELPORT". Two or more instances become
        /// ELEMENT children named "PARALLELPORT 1", "PARALLELPORT 2" and so on, under an ITEM root
        /// of that name.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            ObjectQuery q = new ObjectQuery("select * from Win32_ParallelPort");
            ManagementObjectSearcher s = new ManagementObjectSearcher(_OMS, q);
            XmlDocument xd = null;
            XmlElement mainElement = null;

            ManagementObjectCollection objs = s.Get();

            if (objs.Count > 0)
            {
                xd = new XmlDocument();

                // A shared root is needed for several instances because an XmlDocument holds only
                // one document element; appending a second ITEM directly to xd would throw.
                if (objs.Count > 1)
                {
                    mainElement = xd.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    xd.AppendChild(mainElement);
                    XMLHelper.XmlSetAttribute(xd, mainElement, "name", EInventoryItem_WMIClass.PARALLELPORT.ToString());
                }

                // objindx counts instances from 1. In the single-instance case id stays empty, so
                // the name attribute gets no suffix.
                int objindx = 1;
                string id = "";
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

                    XMLHelper.XmlSetAttribute(xd, mainItem, "name", EInventoryItem_WMIClass.PARALLELPORT.ToString() + id);

                    if (mainElement != null)
                    {
                        mainElement.AppendChild(mainItem);
                    }
                    else
                    {
                        xd.AppendChild(mainItem);
                    }

                    // Each property has its own try, so a missing value drops only that child.
                    // Unboxing a null Availability to UInt16, or calling ToString on a null value,
                    // throws NullReferenceException, which is swallowed here. Any other exception
                    // type leaves CollectInfo.
                    try
                    {
                        // The numeric Availability code is turned into text by
                        // WMICodeTranslator.TranslateAvailability before it is written.
                        UInt16 avail = (UInt16)obj["Availability"];
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Availability", WMICodeTranslator.TranslateAvailability(avail));
                    }
                    catch (NullReferenceException e) {}

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "DeviceID", obj["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Name", obj["Name"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Status", obj["Status"].ToString());
                    }
                    catch (NullReferenceException e) { }
                    // Incremented after every instance, whether or not its properties were
                    // written, so the name suffixes follow enumeration order with no gaps.
                    objindx++;
                }
            }

            return xd;
        }

    }

    /// <summary>
    /// Same shape as the parallel-port class, but for Win32_CDROMDrive, with ten keyed fields
    /// instead of four.
    /// </summary>
    public class InventoryInfo_CDROM : InventoryInfo_Base
    {
        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strID; } }
        public string Drive { get { return _strDrive; } }
        public string DriveIntegrity { get { return _strDriveInteg; } }
        public string Manufacturer { get { return _strMan; } }
        public string MaxMediaSize { get { return _strMaxMedSize; } }
        public string MediaType { get { return _strMediaType; } }
        public string Name { get { return _strName; } }
        public string Size { get { return _strSize; } }
        public string Status { get { return _strStatus; } }

        private string _strAvailability = "";
        private string _strID = "";
        private string _strDrive = "";
        private string _strDriveInteg = "";
        private string _strMan = "";
        private string _strMaxMedSize = "";
        private string _strMediaType = "";
        private string _strName = "";
        private string _strSize = "";
        private string _strStatus = "";

        public InventoryInfo_CDROM() { }
        ~InventoryInfo_CDROM() { }

        /// <summary>
        /// Compares the uppercased key against each EInventoryItem_CDROM member name and replaces
        /// only the field that matches. Because one instance holds one set of values, storing
        /// values for a second drive overwrites those of the first.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            s = s.ToUpper();
            if (s == EInventoryItem_CDROM.AVAILABILITY.ToString())
            {
                _strAvailability = val;
            }
            if (s == EInventoryItem_CDROM.DEVICEID.ToString())
            {
                _strID = val;
            }
            if (s == EInventoryItem_CDROM.DRIVE.ToString())
            {
                _strDrive = val;
            }
            if (s == EInventoryItem_CDROM.DRIVEINTEGRITY.ToString())
            {
                _strDriveInteg = val;
            }
            if (s == EInventoryItem_CDROM.MANUFACTURER.ToString())
            {
                _strMan = val;
            }
            if (s == EInventoryItem_CDROM.MAXMEDIASIZE.ToString())
            {
                _strMaxMedSize = val;
            }
            if (s == EInventoryItem_CDROM.MEDIATYPE.ToString())
            {
                _strMediaType = val;
            }
            if (s == EInventoryItem_CDROM.NAME.ToString())
            {
                _strName = val;
            }
            if (s == EInventoryItem_CDROM.SIZE.ToString())
            {
                _strSize = val;
            }
            if (s == EInventoryItem_CDROM.STATUS.ToString())
            {
                _strStatus = val;
            }
        }

        /// <summary>
        /// Follows the same layout rules as the parallel-port collector. It returns null when there
        /// are no drives, writes a lone ITEM named CDROM for one drive, and otherwise writes
        /// ELEMENT children "CDROM 1", "CDROM 2" under an ITEM root named CDROM.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            ObjectQuery q = new ObjectQuery("select * from Win32_CDROMDrive");
            ManagementObjectSearcher s = new ManagementObjectSearcher(_OMS, q);
            XmlDocument xd = null;
            XmlElement mainElement = null;

            ManagementObjectCollection objs = s.Get();

            if (objs.Count > 0)
            {
                xd = new XmlDocument();

                // With exactly one drive, mainElement stays null, and each branch below that tests
                // it writes the drive's element directly as the document element.
                if (objs.Count > 1)
                {
                    mainElement = xd.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    xd.AppendChild(mainElement);
                    XMLHelper.XmlSetAttribute(xd, mainElement, "name", EInventoryItem_WMIClass.CDROM.ToString());
                }

                int objindx = 1;
                string id = "";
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

                    XMLHelper.XmlSetAttribute(xd, mainItem, "name", EInventoryItem_WMIClass.CDROM.ToString() + id);

                    if (mainElement != null)
                    {
                        mainElement.AppendChild(mainItem);
                    }
                    else
                    {
                        xd.AppendChild(mainItem);
                    }

                    // Children are written in a fixed order, and any one whose value is null is
                    // left out. Several children also carry a name attribute with a readable
                    // label, for example the label on MaxMediaSize states that the unit is
                    // kilobytes.
                    try
                    {
                        UInt16 avail = (UInt16)obj["Availability"];
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Availability", WMICodeTranslator.TranslateAvailability(avail));
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "DeviceID", obj["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        // Drive, Manufacturer, MediaType, Name, Size and Status are written as the
                        // ToString of the raw WMI value, without translation; only Availability
                        // goes through a translator.
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Drive", obj["Drive"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "DriveIntegrity", obj["DriveIntegrity"].ToString(), "name", "Files can be accurately read from the CD device");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Manufacturer", obj["Manufacturer"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "MaxMediaSize", obj["MaxMediaSize"].ToString(), "name", "Maximum media size supported, kilobytes");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "MediaType", obj["MediaType"].ToString(), "name", "Media type");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Name", obj["Name"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Size", obj["Size"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Status", obj["Status"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    // Advanced for every drive, so the third drive found is always named "CDROM 3"
                    // in the multi-instance layout.
                    objindx++;
                }
            }

            return xd;
        }
    }/*CDROMInfoCollector*/
}
