using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    ///<summary>
    /// Inventory information for an Serial Port ports on the machine - Win32_SerialPort class
    /// </summary>
    public class InventoryInfo_SerialPort : InventoryInfo_Base
    {
 
        /// <summary>
        /// Every field holds its value as text, and the note beside each one gives the type the
        /// management interface reports for that property. Each field stays empty until
        /// SetSingleInfo assigns it.
        /// </summary>
        private string _strAvailability = ""; // uint16
        private string _strDevID = ""; // string
        private string _strMaxBaudRate = ""; // uint32
        private string _strName = ""; // string
        private string _strProtocolSupported = ""; // uint16
        private string _strProviderType = ""; // uint16
        private string _strStatus = ""; // string

        public InventoryInfo_SerialPort()
        {

        }//EoM

        /// <summary>
        /// The finalizer body is empty, so instances are never released any differently than they
        /// would be without it.
        /// </summary>
        ~InventoryInfo_SerialPort()
        {

        }//EoM

        #region Properties

        public string Availability
        {
            get { return _strAvailability; }
        }

        public string DeviceID
        {
            get { return _strDevID; }
        }

        public string MaxBaudRate
        {
            get { return _strMaxBaudRate; }
        }

        public string Name
        {
            get { return _strName; }
        }

        public string ProtocolSupported
        {
            get { return _strProtocolSupported; }
        }

        public string ProviderType
        {
            get { return _strProviderType; }
        }

        public string Status
        {
            get { return _strStatus; }
        }

        #endregion



        #region InventoryInfo_Base members

        ///<summary>
        /// Set the retrieved information to the matching property
        /// </summary>
        ///<param name="strItem">
        /// Information name as string
        /// </param>
        ///<param name="strVal">
        /// Information value
        /// </param>
        public override void SetSingleInfo(string strItem, string strVal)
        {
            // Item names are compared in upper case, so "Name", "name" and "NAME" all reach the
            // same field. A null item name throws here, before any comparison runs.
            strItem = strItem.ToUpper();

            // The checks run one after another with no else, so an item matching none of them
            // leaves every field unchanged. If two names ever matched the same text, the later
            // assignment would win.
            if (strItem == EInventoryItem_SERIALPORT.AVAILABILITY.ToString()) { _strAvailability = strVal; }
            if (strItem == EInventoryItem_SERIALPORT.DEVICEID.ToString()) { _strDevID = strVal; }
            if (strItem == EInventoryItem_SERIALPORT.MAXBAUDRATE.ToString()) { _strMaxBaudRate = strVal; }
            if (strItem == EInventoryItem_SERIALPORT.NAME.ToString()) { _strName = strVal; }
            if (strItem == EInventoryItem_SERIALPORT.PROTOCOLSUPPORTED.ToString()) { _strProtocolSupported = strVal; }
            if (strItem == EInventoryItem_SERIALPORT.PROVIDERTYPE.ToString()) { _strProviderType = strVal; }
            if (strItem == EInventoryItem_SERIALPORT.STATUS.ToString()) { _strStatus = strVal; }

        }//EoM

        /// <summary>
        /// Retrieve inventory information and return as XMLDocument
        /// </summary>
        /// <returns>XMLDocument</returns>
        public override XmlDocument CollectInfo()
        {
            // Build the query for the WMI class
            ObjectQuery objQuery = new ObjectQuery("select * from Win32_SerialPort");

            // Index counter
            int i = 1;

            // A string to accommodate for item numbering if more that one instance is found
            string elmName = "";

            // Run the query
            ManagementObjectSearcher objManagementSearcher =
                   new ManagementObjectSearcher(_OMS, objQuery);

            // The document stays null when the query returns no instances, so callers must handle
            // a null return.
            XmlDocument xmlDoc = null;
            XmlElement xmlRoot = null;

            // If we have any results
            ManagementObjectCollection queryResults = objManagementSearcher.Get();

            // Count is evaluated on the query result before the loop runs, and it is read again on
            // the next line.
            if (queryResults.Count > 0)
            {
                // Instanciate the XMLDoc
                xmlDoc = new XmlDocument();
                
                // The root node UNIT if multiple nodes are created, or additional <item> for shortened XML
                if (queryResults.Count > 1)
                {
                    // A wrapper node is added only when there is more than one port. With exactly
                    // one port, that port's own node becomes the document element.
                    xmlRoot = xmlDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    xmlDoc.AppendChild(xmlRoot);
                    XMLHelper.XmlSetAttribute(xmlDoc, xmlRoot, "name", EInventoryItem_WMIClass.SERIALPORT.ToString());
                }

                // Loop through all found item and create node
                foreach (ManagementObject obj in queryResults)
                {
                    XmlElement xmlE = null;
                    if (xmlRoot != null)
                    {
                        xmlE = xmlDoc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // Numbering appears only under a wrapper. With three ports the names read
                        // "SERIALPORT 1", "SERIALPORT 2" and "SERIALPORT 3", while a lone port is
                        // named plain "SERIALPORT".
                        elmName = " " + i.ToString();
                    }
                    else
                    {
                        xmlE = xmlDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }
                    XMLHelper.XmlSetAttribute(xmlDoc, xmlE, "name", EInventoryItem_WMIClass.SERIALPORT.ToString() + elmName);


                    if (xmlRoot != null)
                    {
                        xmlRoot.AppendChild(xmlE);
                    }
                    else
                    {
                        xmlDoc.AppendChild(xmlE);
                    }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        // A missing property comes back as null. Unboxing null to ushort throws
                        // NullReferenceException, so the catch below skips only this child node,
                        // and the element carries no Availability entry.
                        ushort Availability = (ushort)obj["Availability"];
                        XMLHelper.XmlCreateChildTextNode(xmlDoc, xmlE, "Availability", WMICodeTranslator.TranslateAvailability(Availability));
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        // Calling ToString on a null property throws NullReferenceException, and
                        // the empty catch then leaves this child out. Any other exception type
                        // still escapes the method.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDoc, xmlE,
                            "DeviceID", obj["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (NullReferenceException)
                    { }


                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDoc, xmlE,
                             "MaxBaudRate", obj["MaxBaudRate"].ToString(), "name", "Maximum baud rate, bits per second");
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xmlDoc, xmlE, "Name", obj["Name"].ToString());
                    }
                    catch (NullReferenceException)
                    { }

  
                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        // The cast requires the boxed value to be exactly a ushort. A boxed value
                        // of any other type throws InvalidCastException, which this catch does not
                        // handle.
                        ushort protoSup = (ushort)obj["ProtocolSupported"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDoc, xmlE, 
                            "ProtocolSupported", WMICodeTranslator.TranslateProtocolSupported(protoSup), "name", "Protocol supported");
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDoc, xmlE,
                            "ProviderType", obj["ProviderType"].ToString(), "name", "Provider type");
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xmlDoc, xmlE, "Status", obj["Status"].ToString());
                    }
                    catch (NullReferenceException)
                    { }

                    // The counter advances for every instance, but its value is used only when a
                    // wrapper node exists.
                    i++;

                }//foreach
            }
            return xmlDoc;

        }//EoM

        #endregion

    }//EoC

}//EoN
