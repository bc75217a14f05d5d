/*
 * Reads Win32_DiskDrive instances through WMI into an XmlDocument. It also keeps a separate set of
 * disk drive values that callers fill one name/value pair at a time. The two paths share nothing.
 * CollectInfo queries the scope in the base-class field _OMS and writes only the XML it returns.
 * SetSingleInfo writes only the private fields that the read-only properties expose. Uppercased,
 * the element names CollectInfo writes match SetSingleInfo's keys for most values; "MaxMediaSize"
 * is the one that matches none.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// To collect Win32_DiskDrive information.
    /// </summary>
    public class InventoryInfo_DiskDrive : InventoryInfo_Base
    {
        #region Private variables
        /// <summary>
        /// Every field starts as an empty string, so a property reads "" until SetSingleInfo
        /// assigns a matching key; CollectInfo never writes these fields.
        /// </summary>
        private string _strAvailability = "";
        private string _strBytes = "";
        private string _strDevID = "";
        private string _strIndex = "";
        private string _strInterface = "";
        private string _strMan = "";
        /// <summary>
        /// Filled by both the MAXSIZE key and the SIZE alias, so whichever of the two is set last
        /// wins.
        /// </summary>
        private string _strMaxSize = "";
        private string _strMediaType = "";
        private string _strModel = "";
        private string _strName = "";
        private string _strStatus = "";
        #endregion

        #region Public properties
        public string Availability { get { return this._strAvailability; } }
        public string Bytes { get { return this._strBytes; } }
        public string DeviceID { get { return this._strDevID; } }
        public string Index { get { return this._strIndex; } }
        public string Interface { get { return this._strInterface; } }
        public string Manufacturer { get { return this._strMan; } }
        public string MaxSize { get { return this._strMaxSize; } }
        public string MediaType { get { return this._strMediaType; } }
        public string Model { get { return this._strModel; } }
        public string Name { get { return this._strName; } }
        public string Status { get { return this._strStatus; } }
        #endregion

        public InventoryInfo_DiskDrive()
            : base()
        {
        }

        ~InventoryInfo_DiskDrive()
        {
        }

        /// <summary>
        /// Save single record to its corresponding variable.
        /// </summary>
        /// <param name="s">Variable name</param>
        /// <param name="val">Variable value</param>
        public override void SetSingleInfo(string s, string val)
        {
            // Uppercasing lets mixed-case names match the all-uppercase enum names and aliases:
            // "InterfaceType" becomes "INTERFACETYPE" and hits the alias below. A null s throws
            // here, and a key that matches nothing is silently ignored.
            s = s.ToUpper();
            if (s == EInventoryItem_DISKDRIVE.AVAILABILITY.ToString())
                this._strAvailability = val;
            // These are separate ifs rather than an else chain, so every comparison runs. The
            // extra literals let the names BytesPerSector, InterfaceType and Size reach the same
            // fields as the shorter enum keys.
            if (s == EInventoryItem_DISKDRIVE.BYTES.ToString() || s == "BYTESPERSECTOR")
                this._strBytes = val;
            if (s == EInventoryItem_DISKDRIVE.DEVICEID.ToString())
                this._strDevID = val;
            if (s == EInventoryItem_DISKDRIVE.INDEX.ToString())
                this._strIndex = val;
            if (s == EInventoryItem_DISKDRIVE.INTERFACE.ToString() || s == "INTERFACETYPE")
                this._strInterface = val;
            if (s == EInventoryItem_DISKDRIVE.MANUFACTURER.ToString())
                this._strMan = val;
            // With this alias, SetSingleInfo("Size", "500107862016") stores the capacity text in
            // _strMaxSize, the field behind MaxSize.
            if (s == EInventoryItem_DISKDRIVE.MAXSIZE.ToString() || s == "SIZE")
                this._strMaxSize = val;
            if (s == EInventoryItem_DISKDRIVE.MEDIATYPE.ToString())
                this._strMediaType = val;
            if (s == EInventoryItem_DISKDRIVE.MODEL.ToString())
                this._strModel = val;
            if (s == EInventoryItem_DISKDRIVE.NAME.ToString())
                this._strName = val;
            if (s == EInventoryItem_DISKDRIVE.STATUS.ToString())
                this._strStatus = val;
        }

        /// <summary>
        /// Collect diskdrive (Win32_DiskDrive) information into XML.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            // List all diskdrives (regardless of whether it exists or not.)
            ObjectQuery oQuery = new ObjectQuery("select * from Win32_DiskDrive");
            // The searcher runs against the scope held in the base-class field _OMS; "select *"
            // brings back every property of every instance.
            ManagementObjectSearcher oSearcher = new ManagementObjectSearcher(this._OMS, oQuery);

            // Prepare return value.
            XmlDocument rtn_value = null;
            XmlElement root = null;

            // Retrieve all returned information.
            ManagementObjectCollection oReturnCollection = oSearcher.Get();
            // When there are no instances the method returns null rather than an empty document,
            // so callers must test the result before using it.
            if (oReturnCollection.Count > 0)
            {
                rtn_value = new XmlDocument();
                // So we start collecting information here.
                if (oReturnCollection.Count > 1)
                {
                    // With more than one drive, a wrapper ITEM element named "DISKDRIVE" becomes
                    // the document element. An XmlDocument accepts only one root, so appending a
                    // second element directly to the document would throw.
                    root = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    rtn_value.AppendChild(root);
                    XMLHelper.XmlSetAttribute(rtn_value, root, "name", EInventoryItem_WMIClass.DISKDRIVE.ToString());
                }
                // iCount numbers instances from 1, and strCountIndex carries that number as a name
                // suffix. With a single drive, root stays null, the suffix stays empty and the
                // lone ITEM element itself is the document element.
                int iCount = 1;
                string strCountIndex = "";
                XmlElement child = null;
                foreach (ManagementObject oInfo in oReturnCollection)
                {
                    if (root != null)
                    {
                        child = rtn_value.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        strCountIndex = " " + iCount.ToString();
                    }
                    else
                        child = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    // For three drives this gives ELEMENT children named "DISKDRIVE 1" to
                    // "DISKDRIVE 3" under the root; for one drive it gives a single ITEM named
                    // "DISKDRIVE".
                    XMLHelper.XmlSetAttribute(rtn_value, child, "name",
                                              EInventoryItem_WMIClass.DISKDRIVE.ToString() + strCountIndex);
                    if (root != null)
                        root.AppendChild(child);
                    else
                        rtn_value.AppendChild(child);

                    // Availability
                    try
                    {
                        // Unboxing a null Availability into ushort throws NullReferenceException,
                        // and the catch turns that into no Availability element. A value of
                        // another type would throw InvalidCastException, which is not caught and
                        // leaves the method.
                        ushort u = (ushort)oInfo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Availability",
                                                         WMICodeTranslator.TranslateAvailability(u));
                    }
                    catch (NullReferenceException) { }
                    // BytesPerSector
                    try
                    {
                        // Each block below follows the same pattern: a null value makes ToString
                        // throw NullReferenceException, so only that element is skipped and the
                        // rest are still written. The order of these blocks is the order of the
                        // child elements.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "BytesPerSector",
                                                                      oInfo["BytesPerSector"].ToString(), "name",
                                                                      "Bytes per sector");
                    }
                    catch (NullReferenceException) { }
                    // DeviceID
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "DeviceID",
                                                                      oInfo["DeviceID"].ToString(), "name",
                                                                      "Device ID");
                    }
                    catch (NullReferenceException) { }
                    // Index
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Index", oInfo["Index"].ToString()); }
                    catch (NullReferenceException) { }
                    // InterfaceType
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "InterfaceType",
                                                                      oInfo["InterfaceType"].ToString(), "name",
                                                                      "Interface type");
                    }
                    catch (NullReferenceException) { }
                    // Manufacturer
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Manufacturer", oInfo["Manufacturer"].ToString()); }
                    catch (NullReferenceException) { }
                    // MaxMediaSize
                    try
                    {
                        // The "name" attribute carries a readable label; here it records the unit
                        // as kilobytes, while Size below is labelled in bytes.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "MaxMediaSize",
                                                                      oInfo["MaxMediaSize"].ToString(), "name",
                                                                      "Maximum media size supported, kilobytes");
                    }
                    catch (NullReferenceException) { }
                    // MediaType
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "MediaType",
                                                                      oInfo["MediaType"].ToString(), "name",
                                                                      "Media type");
                    }
                    catch (NullReferenceException) { }
                    // Model
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Model", oInfo["Model"].ToString()); }
                    catch (NullReferenceException) { }
                    // Name
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Name", oInfo["Name"].ToString()); }
                    catch (NullReferenceException) { }
                    // Size
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "Size",
                                                                      oInfo["Size"].ToString(), "name",
                                                                      "Capacity, bytes");
                    }
                    catch (NullReferenceException) { }
                    // Status
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Status", oInfo["Status"].ToString()); }
                    catch (NullReferenceException) { }

                    iCount++;
                }
            }

            // Either null when no drives are found, or a document whose root is the single ITEM or
            // the wrapper ITEM.
            return (rtn_value);
        }
    }
}
