/*
 * Reads Win32_PortConnector instances through WMI into an XmlDocument and, separately, keeps port
 * connector values set as name/value pairs. CollectInfo writes only XML, and SetSingleInfo writes
 * only the fields behind the read-only properties. Each element name CollectInfo writes,
 * uppercased, matches one of SetSingleInfo's keys.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// To collect Win32_PortConnector information.
    /// </summary>
    public class InventoryInfo_PortConnector : InventoryInfo_Base
    {
        #region Private variables
        /// <summary>
        /// All four fields start empty and are written only by SetSingleInfo.
        /// </summary>
        private string _strIntRefDes = "";
        private string _strName = "";
        private string _strPoweredOn = "";
        private string _strStatus = "";
        #endregion

        #region Public properties
        public string IntRefDes { get { return this._strIntRefDes; } }
        public string Name { get { return this._strName; } }
        public string PoweredOn { get { return this._strPoweredOn; } }
        public string Status { get { return this._strStatus; } }
        #endregion

        public InventoryInfo_PortConnector()
            : base()
        {
        }

        ~InventoryInfo_PortConnector()
        {
        }

        /// <summary>
        /// Save single record to its corresponding variable.
        /// </summary>
        /// <param name="s">Variable name</param>
        /// <param name="val">Variable value</param>
        public override void SetSingleInfo(string s, string val)
        {
            // After uppercasing, "InternalReferenceDesignator" matches INTERNALREFERENCEDESIGNATOR
            // and fills IntRefDes. An unmatched key changes nothing, and a null key throws.
            s = s.ToUpper();
            if (s == EInventoryItem_PORTCONNECTOR.INTERNALREFERENCEDESIGNATOR.ToString())
                this._strIntRefDes = val;
            if (s == EInventoryItem_PORTCONNECTOR.NAME.ToString())
                this._strName = val;
            if (s == EInventoryItem_PORTCONNECTOR.POWEREDON.ToString())
                this._strPoweredOn = val;
            if (s == EInventoryItem_PORTCONNECTOR.STATUS.ToString())
                this._strStatus = val;
        }

        /// <summary>
        /// Collect PortConnector (Win32_PortConnector) information into XML.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            // List all PortConnectors (regardless of whether it exists or not.)
            ObjectQuery oQuery = new ObjectQuery("select * from Win32_PortConnector");
            // Queried within the base-class scope _OMS.
            ManagementObjectSearcher oSearcher = new ManagementObjectSearcher(this._OMS, oQuery);

            // Prepare return value.
            XmlDocument rtn_value = null;
            XmlElement root = null;

            // Retrieve all returned information.
            ManagementObjectCollection oReturnCollection = oSearcher.Get();
            // When no connectors are reported, the method returns null.
            if (oReturnCollection.Count > 0)
            {
                rtn_value = new XmlDocument();
                // So we start collecting information here.
                if (oReturnCollection.Count > 1)
                {
                    // Two or more connectors get a wrapper root named "PORTCONNECTOR", since a
                    // document allows only one document element.
                    root = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    rtn_value.AppendChild(root);
                    XMLHelper.XmlSetAttribute(rtn_value, root, "name", EInventoryItem_WMIClass.PORTCONNECTOR.ToString());
                }
                int iCount = 1;
                string strCountIndex = "";
                XmlElement child = null;
                foreach (ManagementObject oInfo in oReturnCollection)
                {
                    // child is cleared on each pass, and both branches reassign it.
                    child = null;
                    if (root != null)
                    {
                        child = rtn_value.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // Four connectors give ELEMENT children named "PORTCONNECTOR 1" to
                        // "PORTCONNECTOR 4"; one connector becomes a single ITEM named
                        // "PORTCONNECTOR".
                        strCountIndex = " " + iCount.ToString();
                    }
                    else
                        child = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    XMLHelper.XmlSetAttribute(rtn_value, child, "name",
                                              EInventoryItem_WMIClass.PORTCONNECTOR.ToString() + strCountIndex);
                    if (root != null)
                        root.AppendChild(child);
                    else
                        rtn_value.AppendChild(child);

                    // InternalReferenceDesignator
                    try
                    {
                        // A null property makes ToString throw NullReferenceException, so only
                        // that element is left out and the rest of the connector is still written.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "InternalReferenceDesignator",
                                                                      oInfo["InternalReferenceDesignator"].ToString(),
                                                                      "name",
                                                                      "Internal name");
                    }
                    catch (NullReferenceException) { }
                    // Name
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Name", oInfo["Name"].ToString()); }
                    catch (NullReferenceException) { }
                    // PoweredOn
                    try
                    {
                        // PoweredOn is written as its ToString text, with no translation.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "PoweredOn",
                                                                      oInfo["PoweredOn"].ToString(), "name",
                                                                      "Is powered on?");
                    }
                    catch (NullReferenceException) { }
                    // Status
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Status", oInfo["Status"].ToString()); }
                    catch (NullReferenceException) { }

                    iCount++;
                }
            }

            // Null, or a document rooted at a single ITEM.
            return (rtn_value);
        }
    }
}
