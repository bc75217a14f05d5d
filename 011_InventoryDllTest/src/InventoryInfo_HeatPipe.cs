/*
 * Reads Win32_HeatPipe instances through WMI into an XmlDocument, and separately holds heat pipe
 * values set one name/value pair at a time. CollectInfo builds one XML element per instance, with
 * a child element for each property present, and writes no fields. SetSingleInfo writes the fields
 * that the read-only properties return and touches no XML. Each element name CollectInfo writes,
 * once uppercased, matches a key SetSingleInfo accepts.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// To collect Win32_HeatPipe information.
    /// </summary>
    public class InventoryInfo_HeatPipe : InventoryInfo_Base
    {
        #region Private variables
        /// <summary>
        /// Fields start empty and change only through SetSingleInfo.
        /// </summary>
        private string _strCooling = "";
        private string _strAvailability = "";
        private string _strDevID = "";
        private string _strName = "";
        private string _strPNPDevID = "";
        private string _strStatus = "";
        #endregion

        #region Public properties
        public string Cooling { get { return this._strCooling; } }
        public string Availability { get { return this._strAvailability; } }
        public string DeviceID { get { return this._strDevID; } }
        public string Name { get { return this._strName; } }
        public string PNPDeviceID { get { return this._strPNPDevID; } }
        public string Status { get { return this._strStatus; } }
        #endregion

        public InventoryInfo_HeatPipe()
            : base()
        {
        }

        ~InventoryInfo_HeatPipe()
        {
        }

        /// <summary>
        /// Save single record to its corresponding variable.
        /// </summary>
        /// <param name="s">Variable name</param>
        /// <param name="val">Variable value</param>
        public override void SetSingleInfo(string s, string val)
        {
            // Uppercasing first lets mixed-case names such as "PNPDeviceID" match the uppercase
            // enum names. Unmatched keys are ignored, and a null key throws.
            s = s.ToUpper();
            // The ACTIVECOOLING alias lets the WMI property name fill the same field as the
            // COOLING key: SetSingleInfo("ActiveCooling", "True") sets Cooling to "True".
            if (s == EInventoryItem_HEATPIPE.COOLING.ToString() || s == "ACTIVECOOLING")
                this._strCooling = val;
            if (s == EInventoryItem_HEATPIPE.AVAILABILITY.ToString())
                this._strAvailability = val;
            if (s == EInventoryItem_HEATPIPE.DEVICEID.ToString())
                this._strDevID = val;
            if (s == EInventoryItem_HEATPIPE.NAME.ToString())
                this._strName = val;
            if (s == EInventoryItem_HEATPIPE.PNPDEVICEID.ToString())
                this._strPNPDevID = val;
            if (s == EInventoryItem_HEATPIPE.STATUS.ToString())
                this._strStatus = val;
        }

        /// <summary>
        /// Collect Heat pipe (liquid-based cooling device.) (Win32_HeatPipe) information into XML.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            // List all HeatPipes (regardless of whether it exists or not.)
            ObjectQuery oQuery = new ObjectQuery("select * from Win32_HeatPipe");
            // Searches within the base-class scope _OMS, the same way the other collectors do.
            ManagementObjectSearcher oSearcher = new ManagementObjectSearcher(this._OMS, oQuery);

            // Prepare return value.
            XmlDocument rtn_value = null;
            XmlElement root = null;

            // Retrieve all returned information.
            ManagementObjectCollection oReturnCollection = oSearcher.Get();
            // With zero instances, rtn_value stays null and that null is returned.
            if (oReturnCollection.Count > 0)
            {
                rtn_value = new XmlDocument();
                // So we start collecting information here.
                if (oReturnCollection.Count > 1)
                {
                    // Several heat pipes need a wrapper root named "HEATPIPE", because a document
                    // takes only one document element.
                    root = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    rtn_value.AppendChild(root);
                    XMLHelper.XmlSetAttribute(rtn_value, root, "name", EInventoryItem_WMIClass.HEATPIPE.ToString());
                }
                int iCount = 1;
                string strCountIndex = "";
                XmlElement child = null;
                foreach (ManagementObject oInfo in oReturnCollection)
                {
                    // child is reset on each pass, and both branches below reassign it before use.
                    child = null;
                    if (root != null)
                    {
                        child = rtn_value.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // Two heat pipes give ELEMENT children named "HEATPIPE 1" and "HEATPIPE
                        // 2". A single one keeps the empty suffix and becomes an ITEM named
                        // "HEATPIPE".
                        strCountIndex = " " + iCount.ToString();
                    }
                    else
                        child = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    XMLHelper.XmlSetAttribute(rtn_value, child, "name",
                                              EInventoryItem_WMIClass.HEATPIPE.ToString() + strCountIndex);
                    if (root != null)
                        root.AppendChild(child);
                    else
                        rtn_value.AppendChild(child);

                    // ActiveCooling
                    try
                    {
                        // A null property makes ToString throw NullReferenceException, which skips
                        // only this element.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "ActiveCooling",
                                                                     oInfo["ActiveCooling"].ToString(),
                                                                     "name", "Device provides active cooling");
                    }
                    catch (NullReferenceException) { }
                    // Availability
                    try
                    {
                        // A null Availability fails the unboxing with NullReferenceException and
                        // is skipped. A non-ushort value would throw InvalidCastException, which
                        // is not caught.
                        ushort u = (ushort)oInfo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Availability",
                                                         WMICodeTranslator.TranslateAvailability(u));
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
                    // Name
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Name", oInfo["Name"].ToString()); }
                    catch (NullReferenceException) { }
                    // PNPDeviceID
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "PNPDeviceID",
                                                                      oInfo["PNPDeviceID"].ToString(), "name",
                                                                      "Windows Plug and Play device identifier");
                    }
                    catch (NullReferenceException) { }
                    // Status
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Status", oInfo["Status"].ToString()); }
                    catch (NullReferenceException) { }

                    iCount++;
                }
            }

            // Null when no instance was found.
            return (rtn_value);
        }
    }
}
