/*
 * Reads Win32_Fan instances from WMI into an XML document, and separately stores single fan values
 * by key so the read-only properties can return them. CollectInfo uses the same layout as the
 * other inventory collectors and returns null when no fan is found. SetSingleInfo accepts its enum
 * member names, and for two fields it also accepts the uppercased XML element names that
 * CollectInfo writes.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    public class InventoryInfo_Fan : InventoryInfo_Base
    {
        public string Cooling { get { return _strCooling; } }
        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strDevID; } }
        public string Name { get { return _strName; } }
        public string PNPDeviceID { get { return _strPNPDevID; } }
        public string Status { get { return _strStatus; } }
        public string VariableSpeed { get { return _strVarSpeed; } }

        /// <summary>
        /// All seven fields start as empty strings and change only through SetSingleInfo.
        /// </summary>
        private string _strCooling = "";
        private string _strAvailability = "";
        private string _strDevID = "";
        private string _strName = "";
        private string _strPNPDevID = "";
        private string _strStatus = "";
        private string _strVarSpeed = "";

        public InventoryInfo_Fan() {}
        ~InventoryInfo_Fan() {}

        public override void SetSingleInfo(string s, string val)
        {
            // Uppercasing first makes the comparisons below case-insensitive for the caller; a
            // null key throws here.
            s = s.ToUpper();

            // "ACTIVECOOLING" is the uppercased ActiveCooling element name, so either it or the
            // COOLING member name fills the Cooling field.
            if (s == EInventoryItem_FAN.COOLING.ToString() || s == "ACTIVECOOLING")
            {
                _strCooling = val;
            }
            if (s == EInventoryItem_FAN.AVAILABILITY.ToString())
            {
                _strAvailability = val;
            }
            if (s == EInventoryItem_FAN.DEVICEID.ToString())
            {
                _strDevID = val;
            }
            if (s == EInventoryItem_FAN.NAME.ToString())
            {
                _strName = val;
            }
            if (s == EInventoryItem_FAN.PNPDEVICEID.ToString())
            {
                _strPNPDevID = val;
            }
            if (s == EInventoryItem_FAN.STATUS.ToString())
            {
                _strStatus = val;
            }
            // "VARIABLESPEED" matches the uppercased VariableSpeed element, giving a second key
            // besides the VARSPEED member for the same field.
            if (s == EInventoryItem_FAN.VARSPEED.ToString() || s == "VARIABLESPEED")
            {
                _strVarSpeed = val;
            }
        }

        /// <summary>
        /// Returns null when there is no fan. One fan becomes a lone ITEM named FAN; several become
        /// ELEMENT children "FAN 1", "FAN 2" under an ITEM root named FAN.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            ObjectQuery q = new ObjectQuery("select * from Win32_Fan");
            ManagementObjectSearcher s = new ManagementObjectSearcher(_OMS, q);
            XmlDocument xd = null;
            XmlElement mainElement = null;

            ManagementObjectCollection objs = s.Get();

            if (objs.Count > 0)
            {
                xd = new XmlDocument();

                if (objs.Count > 1)
                {
                    mainElement = xd.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    xd.AppendChild(mainElement);
                    XMLHelper.XmlSetAttribute(xd, mainElement, "name", EInventoryItem_WMIClass.FAN.ToString());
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

                    XMLHelper.XmlSetAttribute(xd, mainItem, "name", EInventoryItem_WMIClass.FAN.ToString() + id);

                    if (mainElement != null)
                    {
                        mainElement.AppendChild(mainItem);
                    }
                    else
                    {
                        xd.AppendChild(mainItem);
                    }

                    // ActiveCooling and VariableSpeed are written as the ToString of their WMI
                    // values, each with a readable label in a name attribute. A null value skips
                    // only that child.
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "ActiveCooling", obj["ActiveCooling"].ToString(), "name", "Device provides active cooling");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        // Unboxing a null Availability throws NullReferenceException, so the
                        // Availability child is skipped for any fan that reports none.
                        UInt16 avail = (UInt16) obj["Availability"];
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
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "PNPDeviceID", obj["PNPDeviceID"].ToString(), "name", "Windows Plug and Play device identifier");
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xd, mainItem, "Status", obj["Status"].ToString());
                    }
                    catch (NullReferenceException e) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xd, mainItem, "VariableSpeed", obj["VariableSpeed"].ToString(), "name", "Fan supports variable speeds");
                    }
                    catch (NullReferenceException e) { }

                    // Advanced once per fan, so suffixes follow enumeration order.
                    objindx++;
                }
            }

            return xd;
        }
    }/*InventoryInfo_Fan*/
}
