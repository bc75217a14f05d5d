/*
 * Describes keyboards in two ways: string properties filled one key at a time through
 * SetSingleInfo, and CollectInfo, which queries WMI's Win32_Keyboard class and builds a new
 * XmlDocument from the results. The two paths share no state, because CollectInfo writes only XML
 * and never touches the backing fields. CollectInfo returns null when no keyboard is found. It
 * returns a single ITEM root when there is one keyboard, and an ITEM root holding numbered ELEMENT
 * children when there are several. A WMI property that comes back null is left out of the XML
 * instead of failing the whole collection.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// Collecting and providing keyboard inventory information
    /// </summary>
    public class InventoryInfo_Keyboard : InventoryInfo_Base
    {
        /// <summary>
        /// The backing fields start as empty strings and change only through SetSingleInfo, so each
        /// property reads "" until its key has been set.
        /// </summary>
        private string _strAvailability = "";
        private string _strDevID = "";
        private string _strLayout = "";
        private string _strName = "";
        private string _strNumFuncKey = "";
        private string _strStatus = "";

        /// <summary>
        /// Device's attribute: Availability
        /// </summary>
        public string Availability
        {
            get { return _strAvailability; }
        }
        /// <summary>
        /// Device's attribute: Device ID
        /// </summary>
        public string DeviceID
        {
            get { return _strDevID; }
        }
        /// <summary>
        /// Device's attribute: Layout
        /// </summary>
        public string Layout
        {
            get { return _strLayout; }
        }
        /// <summary>
        /// Device's attribute: Name
        /// </summary>
        public string Name
        {
            get { return _strName; }
        }
        /// <summary>
        /// Device's attribute: Number of functional keys
        /// </summary>
        public string NumberOfFunctionKeys
        {
            get { return _strNumFuncKey; }
        }
        /// <summary>
        /// Device's attribute: Status
        /// </summary>
        public string Status
        {
            get { return _strStatus; }
        }

        /// <summary>
        ///Constructor
        /// </summary>
        public InventoryInfo_Keyboard()
        {
        }

        /// <summary>
        /// Destructor
        /// </summary>
        ~InventoryInfo_Keyboard()
        {
        }

        /// <summary>
        /// Set value of specified property. 
        /// </summary>
        /// <param name="s"></param>
        /// <param name="val"></param>
        public override void SetSingleInfo(string s, string val)
        {
            // Uppercasing makes the match case-insensitive against the enum member names; a null
            // key throws here, and a key that matches no branch changes nothing.
            s = s.ToUpper();            
            if (s == EInventoryItem_KEYBOARD.AVAILABILITY.ToString())
            {
                _strAvailability = val;
            }

            if (s == EInventoryItem_KEYBOARD.DEVICEID.ToString())
            {
                _strDevID = val;
            }

            if (s == EInventoryItem_KEYBOARD.LAYOUT.ToString())
            {
                _strLayout = val;
            }

            if (s == EInventoryItem_KEYBOARD.NAME.ToString())
            {
                _strName = val;
            }

            // Two spellings reach this field: the enum name and "NUMBEROFFUNCTIONKEYS", which is
            // what the element name "NumberOfFunctionKeys" written by CollectInfo becomes once
            // uppercased.
            if ((s == EInventoryItem_KEYBOARD.NUMFUNCKEYS.ToString()) || (s == "NUMBEROFFUNCTIONKEYS"))
            {
                _strNumFuncKey = val;
            }

            if (s == EInventoryItem_KEYBOARD.STATUS.ToString())
            {
                _strStatus = val;
            }
        }

        /// <summary>
        /// Compile keyboard's information
        /// </summary>
        /// <returns></returns>
        public override XmlDocument CollectInfo()
        {
            ObjectQuery wmiQuery = new ObjectQuery("select * from Win32_Keyboard");
            // The query runs against the management scope held in _OMS.
            ManagementObjectSearcher mngtSearcher = new ManagementObjectSearcher(_OMS, wmiQuery);

            XmlDocument outXMLDoc = null;
            XmlElement itemElem = null;

            ManagementObjectCollection moc = mngtSearcher.Get();

            // With zero results outXMLDoc stays null and is returned as null, so callers must
            // handle a null document.
            if (moc.Count > 0)
            {
                outXMLDoc = new XmlDocument();

                // An XmlDocument allows only one root element, so several keyboards need a shared
                // ITEM parent named "KEYBOARD"; a single keyboard gets no wrapper.
                if (moc.Count > 1)
                {
                    itemElem = outXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    outXMLDoc.AppendChild(itemElem);
                    XMLHelper.XmlSetAttribute(outXMLDoc, itemElem, "name", EInventoryItem_WMIClass.KEYBOARD.ToString());
                }

                // analyze each object resulted in query
                int idx = 1;
                string name = "";

                foreach (ManagementObject mo in moc)
                {
                    XmlElement _rootElem = null;

                    if (itemElem != null)
                    {
                        _rootElem = outXMLDoc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // The suffix is set only in the wrapped case, which gives names such as
                        // "KEYBOARD 1" and "KEYBOARD 2" for two keyboards; with one keyboard name
                        // stays "" and the element is named just "KEYBOARD".
                        name = " " + idx;
                    }
                    else
                    {
                        _rootElem = outXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }
                    XMLHelper.XmlSetAttribute(outXMLDoc, _rootElem, "name", EInventoryItem_WMIClass.KEYBOARD.ToString() + name);

                    if (itemElem != null)
                    {
                        itemElem.AppendChild(_rootElem);
                    }
                    else
                    {
                        // A lone keyboard's element becomes the document root itself.
                        outXMLDoc.AppendChild(_rootElem);
                    }

                    try
                    {
                        // Unboxing a null WMI value to UInt16 throws NullReferenceException, and
                        // the catch turns that into leaving the Availability node out; the node
                        // holds WMICodeTranslator's text, not the number.
                        UInt16 Availability = (UInt16)mo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Availability", WMICodeTranslator.TranslateAvailability(Availability));
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        // Each property has its own try, so a missing value skips only that child
                        // node; only NullReferenceException is caught, so any other exception from
                        // a lookup ends CollectInfo.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "DeviceID", mo["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Layout", mo["Layout"].ToString());
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Name", mo["Name"].ToString());
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "NumberOfFunctionKeys", mo["NumberOfFunctionKeys"].ToString(), "name", "Number of function keys");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Status", mo["Status"].ToString());
                    }
                    catch (NullReferenceException) { }

                    // idx advances for every keyboard but appears in names only when the wrapper
                    // exists.
                    idx++;
                }
            }

            return outXMLDoc;
        }
    }
}
