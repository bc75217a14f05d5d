/*
 * Reads every Win32_PhysicalMemory instance through WMI into an XML document, and separately
 * stores memory properties set by key so the string getters can return them. CollectInfo builds
 * one element per memory module, with one child for each WMI property it could read, and returns
 * null when the query finds nothing. SetSingleInfo fills the private fields from a key/value pair
 * and accepts both the enum names and the element names that CollectInfo writes. The two methods
 * share no state: CollectInfo never fills the fields, and the getters only show what SetSingleInfo
 * was given.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    public class InventoryInfo_Memory : InventoryInfo_Base
    {
        #region BaseClass

        public InventoryInfo_Memory() { }

        ~InventoryInfo_Memory() { }

        #endregion

        #region Members

        /// <summary>
        /// Every field starts as an empty string, so a getter returns "" rather than null for any
        /// property SetSingleInfo has not set.
        /// </summary>
        private string _strLabel = "";
        private string _strCap = "";
        private string _strForm = "";
        private string _strHotSwap = "";
        private string _strMan = "";
        private string _strType = "";
        private string _strModel = "";
        private string _strName = "";
        private string _strSerial = "";
        private string _strSpeed = "";
        #endregion

        /// <summary>
        /// Get Info functions
        /// </summary>
        #region InfoFunctions
        /// <summary>
        /// Bank label
        /// 
        /// </summary>
        public string Label { get { return _strLabel; } }
        /// <summary>
        /// Capacity, bytes
        /// 
        /// </summary>
        public string Capacity { get { return _strCap; } }
        /// <summary>
        /// Form
        /// 
        /// </summary>
        public string FormFactor { get { return _strForm; } }
        /// <summary>
        /// Is hotswap, if true – no reboot or power off when replacing.
        ///  
        /// </summary>
        public string HotSwapable { get { return _strHotSwap; } }
        /// <summary>
        /// Manufacturer
        /// 
        /// </summary>
        public string Manufacturer { get { return _strMan; } }
        /// <summary>
        /// Type
        /// 
        /// </summary>
        public string MemoryType { get { return _strType; } }
        /// <summary>
        /// Model
        /// 
        /// </summary>
        public string Model { get { return _strModel; } }
        /// <summary>
        /// Name
        /// 
        /// </summary>
        public string Name { get { return _strName; } }
        /// <summary>
        /// S/N
        /// 
        /// </summary>
        public string Serial { get { return _strSerial; } }
        /// <summary>
        /// Speed, MHz.
        /// 
        /// </summary>
        public string Speed { get { return _strSpeed; } }

        #endregion

        /// <summary>
        /// Set single property of the instance
        /// </summary>
        /// <param name="s">Field to set</param>
        /// <param name="val">Value of field</param>
        public override void SetSingleInfo(string s, string val)
        {
            // Uppercasing makes the match case-insensitive, so "Size", "size" and "SIZE" all reach
            // the capacity branch; a null key throws here.
            s = s.ToUpper();
            // Each test is a separate if rather than else-if, and an unknown key fails every test
            // and changes nothing. SIZE is the element name CollectInfo uses for Capacity.
            if (s == EInventoryItem_MEMORY.CAPACITY.ToString() || s == "SIZE")
                _strCap = val;
            if (s == EInventoryItem_MEMORY.FORMFACTOR.ToString())
                _strForm = val;
            // HOTSWAPPABLE is the spelling of the element CollectInfo writes, which differs from
            // the enum name by one letter.
            if (s == EInventoryItem_MEMORY.HOTSWAPABLE.ToString() || s == "HOTSWAPPABLE")
                _strHotSwap = val;
            // BANKLABEL, and SERIALNUMBER further down, likewise match the BankLabel and
            // SerialNumber elements once they are uppercased.
            if (s == EInventoryItem_MEMORY.LABEL.ToString() || s == "BANKLABEL")
                _strLabel = val;
            if (s == EInventoryItem_MEMORY.MANUFACTURER.ToString())
                _strMan = val;
            if (s == EInventoryItem_MEMORY.MODEL.ToString())
                _strModel = val;
            if (s == EInventoryItem_MEMORY.NAME.ToString())
                _strName = val;
            if (s == EInventoryItem_MEMORY.SERIAL.ToString() || s == "SERIALNUMBER")
                _strSerial = val;
            if (s == EInventoryItem_MEMORY.SPEED.ToString())
                _strSpeed = val;
            // "MEMORYTYPE" matches the "MemoryType" element name that CollectInfo writes.
            if (s == EInventoryItem_MEMORY.TYPE.ToString() || s == "MEMORYTYPE")
                _strType = val;
        }

        public override XmlDocument CollectInfo()
        {
            // Queries all physical memory modules through the scope held in the inherited _OMS
            // field.
            ObjectQuery q = new ObjectQuery("select * from Win32_PhysicalMemory");
            ManagementObjectSearcher s = new ManagementObjectSearcher(this._OMS, q);
            XmlDocument doc = null;
            XmlElement root = null;
            ManagementObjectCollection objColl = s.Get();
            // With no instances doc stays null, so callers get null rather than an empty document.
            if (objColl.Count > 0)
            {
                doc = new XmlDocument();
                // With one module, that module's element is itself the document root; with
                // several, a wrapping ITEM root named MEMORY holds one ELEMENT per module. Example
                // with three modules: ITEM name="MEMORY" containing ELEMENT children named "MEMORY
                // 1", "MEMORY 2" and "MEMORY 3".
                if (objColl.Count > 1)
                {
                    root = doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    doc.AppendChild(root);
                    XMLHelper.XmlSetAttribute(doc, root, "name", EInventoryItem_WMIClass.MEMORY.ToString());
                }
                // n numbers modules from 1; a stays empty in the single-module case, so that
                // element is named just MEMORY.
                int n = 1;
                string a = "";
                foreach (ManagementObject o in objColl)
                {
                    XmlElement item = null;
                    if (root != null)
                    {
                        item = doc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        a = " " + n.ToString();
                    }
                    else
                        item = doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    XMLHelper.XmlSetAttribute(doc, item, "name",
                        EInventoryItem_WMIClass.MEMORY.ToString() + a);
                    if (root != null)
                        root.AppendChild(item);
                    else
                        doc.AppendChild(item);

                    // Each property has its own try, so a missing value, which makes ToString
                    // throw NullReferenceException, drops only that child and the rest are still
                    // written.
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "BankLabel", o["BankLabel"].ToString(), "name", "Bank label"); }
                    catch (NullReferenceException) { }
                    #region Capacity
                    // Capacity is written under the element name Size, which is why SetSingleInfo
                    // also accepts SIZE.
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "Size", o["Capacity"].ToString(), "name", "Capacity, bytes"); }
                    catch (NullReferenceException) { }
                    #endregion
                    #region FormFactor
                    try
                    {
                        // Unboxing a null property to ushort throws NullReferenceException, which
                        // is caught below; the numeric code is turned into text by
                        // WMICodeTranslator before it is written.
                        ushort i = (ushort)o["FormFactor"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "FormFactor", WMICodeTranslator.TranslateMemoryFormFactor(i), "name", "Form factor");
                    }
                    catch (NullReferenceException) { }
                    #endregion
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "HotSwappable", o["HotSwappable"].ToString(), "name", "Is hot-swappable ?"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNode(doc, item, "Manufacturer", o["Manufacturer"].ToString()); }
                    catch (NullReferenceException) { }
                    #region MemoryType
                    try
                    {
                        // Same handling as FormFactor, but translated with TranslateMemoryType.
                        ushort i = (ushort)o["MemoryType"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "MemoryType", WMICodeTranslator.TranslateMemoryType(i), "name", "Memory type");
                    }
                    catch (NullReferenceException) { }
                    #endregion
                    try
                    { XMLHelper.XmlCreateChildTextNode(doc, item, "Model", o["Model"].ToString()); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNode(doc, item, "Name", o["Name"].ToString()); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "SerialNumber", o["SerialNumber"].ToString(), "name", "Serial number"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "Speed", o["Speed"].ToString(), "name", "Speed, MHz"); }
                    catch (NullReferenceException) { }
                    // n advances for every module, so the suffixes follow the order in which WMI
                    // enumerates the results.
                    n++;
                }
            }
            return doc;
        }
    }
}
