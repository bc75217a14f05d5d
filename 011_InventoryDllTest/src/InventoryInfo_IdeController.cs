/*
 * Queries WMI for every IDE controller and turns each one into an XML element, returning the
 * document, or null when WMI reports none. CollectInfo writes each property it reads straight into
 * the XML and never fills the private fields. Those fields are set only through SetSingleInfo, one
 * named value at a time, and the read-only properties hand them back. Any property that WMI leaves
 * null is simply left out of that controller's element.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    ///<summary>
    /// Inventory information for an IDE Controller - Win32_IDEController class
    /// </summary>
    public class InventoryInfo_IdeController : InventoryInfo_Base
    {

        /// <summary>
        /// All values are kept as strings, whatever WMI type the trailing comment names. Each
        /// starts as an empty string until SetSingleInfo assigns it.
        /// </summary>
        private string _strAvailability = ""; // uint16
        private string _strCaption = ""; // string
        private string _strDevID = ""; // string
        private string _strMan = ""; // string
        private string _strMaxControl = ""; // uint32
        private string _strName = ""; // string
        private string _strProto = ""; // uint16
        private string _strStatus = ""; // string

        public InventoryInfo_IdeController()
        {

        }//EoM

        ~InventoryInfo_IdeController()
        {

        }//EoM

        #region Properties

        public string Availability
        {
            get { return _strAvailability; }
        }

        public string Caption
        {
            get { return _strCaption; }
        }

        public string DeviceID
        {
            get { return _strDevID; }
        }

        public string Manufacturer
        {
            get { return _strMan; }
        }

        public string MaxNumberControlled
        {
            get { return _strMaxControl; }
        }

        public string Name
        {
            get { return _strName; }
        }

        public string ProtocolSupported
        {
            get { return _strProto; }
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
            // Upper-casing lets any casing match, because an enum member's ToString returns its
            // name, for example "STATUS". A null strItem throws here.
            strItem = strItem.ToUpper();

            // The checks are separate ifs with no else. A name that matches nothing is ignored,
            // and every field keeps its earlier value.
            if (strItem == EInventoryItem_IDECONTROLLER.AVAILABILITY.ToString()) { _strAvailability = strVal; }
            if (strItem == EInventoryItem_IDECONTROLLER.CAPTION.ToString()) { _strCaption = strVal; }
            if (strItem == EInventoryItem_IDECONTROLLER.DEVICEID.ToString()) { _strDevID = strVal; }
            if (strItem == EInventoryItem_IDECONTROLLER.MANUFACTURER.ToString()) { _strMan = strVal; }
            // Two spellings are accepted for this field. "MaxNumberControlled" upper-cases to
            // MAXNUMBERCONTROLLED and sets _strMaxControl, just as the enum name MAXCONTROL does.
            if (strItem == EInventoryItem_IDECONTROLLER.MAXCONTROL.ToString() || strItem == "MAXNUMBERCONTROLLED") { _strMaxControl = strVal; }
            if (strItem == EInventoryItem_IDECONTROLLER.NAME.ToString()) { _strName = strVal; }
            // PROTOCOLSUPPORTED, the WMI property name, is accepted as well as the enum name
            // PROTOCOL.
            if (strItem == EInventoryItem_IDECONTROLLER.PROTOCOL.ToString() ||
                strItem == "PROTOCOLSUPPORTED") { _strProto = strVal; }
            if (strItem == EInventoryItem_IDECONTROLLER.STATUS.ToString()) { _strStatus = strVal; }

        }//EoM

        /// <summary>
        /// Retrieve inventory information and return as XMLDocument
        /// </summary>
        /// <returns>XMLDocument</returns>
        public override XmlDocument CollectInfo()
        {
            // Build the query for the WMI class
            ObjectQuery objQuery = new ObjectQuery("select * from Win32_IDEController");

            // Index counter
            int i = 1;

            // A string to accommodate for item numbering if more that one instance is found
            string elmName = "";

            // Run the query
            ManagementObjectSearcher objManagementSearcher =
                   new ManagementObjectSearcher(_OMS, objQuery);

            // Both stay null when the query finds nothing, so the method then returns null and not
            // an empty document.
            XmlDocument xmlDoc = null;
            XmlElement xmlRoot = null;

            // If we have any results
            ManagementObjectCollection queryResults = objManagementSearcher.Get();

            // A document is created only when there is at least one result.
            if (queryResults.Count > 0)
            {
                // Instanciate the XMLDoc
                xmlDoc = new XmlDocument();

                // The root node UNIT if multiple nodes are created, or additional <item> for shortened XML
                if (queryResults.Count > 1)
                    {
                        // An XML document can hold only one root element. So when there are two or
                        // more controllers, an ITEM wrapper named IDECONTROLLER holds them as
                        // ELEMENT children.
                        xmlRoot = xmlDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                        xmlDoc.AppendChild(xmlRoot);
                        XMLHelper.XmlSetAttribute(xmlDoc, xmlRoot, "name", EInventoryItem_WMIClass.IDECONTROLLER.ToString());
                    }

                // Loop through all found item and create node
                foreach (ManagementObject obj in queryResults)
                {
                    XmlElement xmlE = null;
                    if (xmlRoot != null)
                    {
                        xmlE = xmlDoc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // Numbering is used only under the wrapper. The second controller is named
                        // "IDECONTROLLER 2", while a lone controller keeps elmName empty and is
                        // named just "IDECONTROLLER".
                        elmName = " " + i.ToString();
                    }
                    else
                    {
                        xmlE = xmlDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }
                    XMLHelper.XmlSetAttribute(xmlDoc, xmlE, "name", EInventoryItem_WMIClass.IDECONTROLLER.ToString() + elmName);


                    // Without a wrapper, this single ITEM element becomes the document's root.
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
                        // The indexer returns an object. Unboxing a null value to ushort throws
                        // NullReferenceException, which the catch swallows so that no Availability
                        // child is written. Exceptions of any other type are not caught and leave
                        // CollectInfo.
                        ushort Availability = (ushort)obj["Availability"];
                        XMLHelper.XmlCreateChildTextNode(xmlDoc, xmlE, "Availability", WMICodeTranslator.TranslateAvailability(Availability));
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        // A null Caption makes ToString throw NullReferenceException, so the
                        // Caption child is skipped and the loop goes on with the next property.
                        XMLHelper.XmlCreateChildTextNode(xmlDoc, xmlE, "Caption", obj["Caption"].ToString());
                    }
                    catch (NullReferenceException)
                    { }


                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        // This child also gets a name attribute holding the readable label "Device
                        // ID".
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDoc, xmlE,
                            "DeviceID", obj["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(xmlDoc, xmlE, "Manufacturer", obj["Manufacturer"].ToString());
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        // MaxNumberControlled is written as the raw value's text, with no
                        // translation, plus a descriptive name attribute.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDoc, xmlE,
                             "MaxNumberControlled", obj["MaxNumberControlled"].ToString(), "name", "Maximum number of directly addressable devices supported");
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
                        // The numeric protocol code is passed through WMICodeTranslator, and the
                        // translated text is written instead of the number.
                        ushort protoSup = (ushort)obj["ProtocolSupported"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDoc, xmlE, 
                            "ProtocolSupported", WMICodeTranslator.TranslateProtocolSupported(protoSup), "name", "Protocol supported");
                    }
                    catch (NullReferenceException)
                    { }

                    //[status] LOGGED BY PROPERTIES
                    try
                    {
                        // Status is written as the text WMI returns.
                        XMLHelper.XmlCreateChildTextNode(xmlDoc, xmlE, "Status", obj["Status"].ToString());
                    }
                    catch (NullReferenceException)
                    { }

                    // The counter rises once for each controller, so numbering starts at 1 and
                    // matches the order of the results.
                    i++;

                }//foreach
            }
            // The caller must handle a null result, which means no IDE controller was found.
            return xmlDoc;

        }//EoM

        #endregion

    }//EoC

}//EoN
