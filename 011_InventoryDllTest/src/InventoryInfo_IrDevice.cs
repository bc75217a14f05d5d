/*
 * Queries Win32_InfraredDevice through WMI and returns the instances as an XmlDocument, and
 * separately stores infrared device values handed in as name/value pairs. CollectInfo writes only
 * XML. SetSingleInfo writes only the fields behind the read-only properties, and every element
 * name CollectInfo produces, uppercased, is one of its keys.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// To collect Win32_InfraredDevice information.
    /// </summary>
    public class InventoryInfo_IrDevice : InventoryInfo_Base
    {
        #region Private variables
        /// <summary>
        /// Empty until SetSingleInfo assigns them; CollectInfo leaves them untouched.
        /// </summary>
        private string _strAvailability = "";
        private string _strDevID = "";
        private string _strMan = "";
        private string _strName = "";
        private string _strStatus = "";
        #endregion

        #region Public properties
        public string Availability { get { return this._strAvailability; } }
        public string DeviceID { get { return this._strDevID; } }
        public string Manufacturer { get { return this._strMan; } }
        public string Name { get { return this._strName; } }
        public string Status { get { return this._strStatus; } }
        #endregion

        public InventoryInfo_IrDevice()
            : base()
        {
        }

        ~InventoryInfo_IrDevice()
        {
        }

        /// <summary>
        /// Save single record to its corresponding variable.
        /// </summary>
        /// <param name="s">Variable name</param>
        /// <param name="val">Variable value</param>
        public override void SetSingleInfo(string s, string val)
        {
            // After uppercasing, "DeviceID" becomes "DEVICEID" and matches the enum name. Keys
            // with no match change nothing, and a null key throws here.
            s = s.ToUpper();
            if (s == EInventoryItem_IRDEVICE.AVAILABILITY.ToString())
                this._strAvailability = val;
            if (s == EInventoryItem_IRDEVICE.DEVICEID.ToString())
                this._strDevID = val;
            if (s == EInventoryItem_IRDEVICE.MANUFACTURER.ToString())
                this._strMan = val;
            if (s == EInventoryItem_IRDEVICE.NAME.ToString())
                this._strName = val;
            if (s == EInventoryItem_IRDEVICE.STATUS.ToString())
                this._strStatus = val;
        }

        /// <summary>
        /// Collect Infrared devices (Win32_InfraredDevice) information into XML.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            // List all IrDevices (regardless of whether it exists or not.)
            ObjectQuery oQuery = new ObjectQuery("select * from Win32_InfraredDevice");
            // Searches within the base-class scope _OMS.
            ManagementObjectSearcher oSearcher = new ManagementObjectSearcher(this._OMS, oQuery);

            // Prepare return value.
            XmlDocument rtn_value = null;
            XmlElement root = null;

            // Retrieve all returned information.
            ManagementObjectCollection oReturnCollection = oSearcher.Get();
            // Null comes back when no infrared device is reported.
            if (oReturnCollection.Count > 0)
            {
                rtn_value = new XmlDocument();
                // So we start collecting information here.
                if (oReturnCollection.Count > 1)
                {
                    // More than one device needs a wrapper root named "IRDEVICE", since the
                    // document can hold only one document element.
                    root = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    rtn_value.AppendChild(root);
                    XMLHelper.XmlSetAttribute(rtn_value, root, "name", EInventoryItem_WMIClass.IRDEVICE.ToString());
                }
                int iCount = 1;
                string strCountIndex = "";
                XmlElement child = null;
                foreach (ManagementObject oInfo in oReturnCollection)
                {
                    if (root != null)
                    {
                        child = rtn_value.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // With two devices the children are ELEMENTs named "IRDEVICE 1" and
                        // "IRDEVICE 2". With one device the suffix stays empty and an ITEM named
                        // "IRDEVICE" is the document element. child is not reset between passes,
                        // but both branches reassign it.
                        strCountIndex = " " + iCount.ToString();
                    }
                    else
                        child = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    XMLHelper.XmlSetAttribute(rtn_value, child, "name",
                                              EInventoryItem_WMIClass.IRDEVICE.ToString() + strCountIndex);
                    if (root != null)
                        root.AppendChild(child);
                    else
                        rtn_value.AppendChild(child);

                    // Availability
                    try
                    {
                        // Unboxing a null Availability throws NullReferenceException, which is
                        // caught so the element is omitted. Other exceptions, such as
                        // InvalidCastException for a non-ushort value, propagate.
                        ushort u = (ushort)oInfo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Availability",
                                                         WMICodeTranslator.TranslateAvailability(u));
                    }
                    catch (NullReferenceException) { }
                    // DeviceID
                    try
                    {
                        // For this and the remaining blocks, a null property makes ToString throw,
                        // which drops just that element; the rest of the instance is still
                        // written.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "DeviceID",
                                                                      oInfo["DeviceID"].ToString(), "name",
                                                                      "Device ID");
                    }
                    catch (NullReferenceException) { }
                    // Manufacturer
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Manufacturer", oInfo["Manufacturer"].ToString()); }
                    catch (NullReferenceException) { }
                    // Name
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Name", oInfo["Name"].ToString()); }
                    catch (NullReferenceException) { }
                    // Status
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Status", oInfo["Status"].ToString()); }
                    catch (NullReferenceException) { }

                    iCount++;
                }
            }

            // Either null or a document with a single ITEM root.
            return (rtn_value);
        }
    }
}
