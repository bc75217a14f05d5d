/*
 * Describes pointing devices in the same two ways: SetSingleInfo fills string properties one key
 * at a time, and CollectInfo queries WMI's Win32_PointingDevice class and turns each result into
 * XML. The two paths are independent, because CollectInfo writes only XML and leaves the backing
 * fields alone. CollectInfo returns null when there are no devices or when reading the result
 * count raises a ManagementException. Otherwise it returns one ITEM root for a single device, or
 * an ITEM root holding numbered ELEMENT children for several. Availability, DeviceInterface and
 * PointingType are turned into text through WMICodeTranslator, and the other values are written
 * with ToString.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// Collecting and providing pointing device inventrory information
    /// </summary>
    public class InventoryInfo_PointingDevice : InventoryInfo_Base
    {
        /// <summary>
        /// All fields begin as "" and are written only by SetSingleInfo, so an unset property reads
        /// as an empty string, not null.
        /// </summary>
        private string _strAvailability = "";
        private string _strDevID = "";
        private string _strDevInter = "";
        private string _strHardType = "";
        private string _strMan = "";
        private string _strName = "";
        private string _strNumButton = "";
        private string _strType = "";
        private string _strRes = "";
        private string _strSampleRate = "";
        private string _strStatus = "";

        /// <summary>
        /// Device's attribute: Availability
        /// </summary>
        public string Availability
        {
            get { return _strAvailability; }
        }
        /// <summary>
        /// Device's attribute: DeviceID
        /// </summary>
        public string DeviceID
        {
            get { return _strDevID; }
        }
        /// <summary>
        /// Device's attribute: Device interface
        /// </summary>
        public string DeviceInterface
        {
            get { return _strDevInter; }
        }
        /// <summary>
        /// Device's attribute: Hardware type
        /// </summary>
        public string HardwareType
        {
            get { return _strHardType; }
        }
        /// <summary>
        /// Device's attribute: Manufacturer
        /// </summary>
        public string Manufacturer
        {
            get { return _strMan; }
        }
        /// <summary>
        /// Device's attribute: Name
        /// </summary>
        public string Name
        {
            get { return _strName; }
        }
        /// <summary>
        /// Device's attribute: Number of buttons
        /// </summary>
        public string NumberOfButtons
        {
            get { return _strNumButton; }
        }
        /// <summary>
        /// Device's attribute: Pointingtype
        /// </summary>
        public string PointingType
        {
            get { return _strType; }
        }
        /// <summary>
        /// Device's attribute: Resolution
        /// </summary>
        public string Resolution
        {
            get { return _strRes; }
        }
        /// <summary>
        /// Device's attribute: Samplerate
        /// </summary>
        public string SampleRate
        {
            get { return _strSampleRate; }
        }
        /// <summary>
        /// Device's attribute: Status
        /// </summary>
        public string Status
        {
            get { return _strStatus; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public InventoryInfo_PointingDevice()
        {
        }

        /// <summary>
        /// Destructor
        /// </summary>
        ~InventoryInfo_PointingDevice()
        {
        }

        /// <summary>
        /// Set value of specified property. 
        /// </summary>
        /// <param name="s"></param>
        /// <param name="val"></param>
        public override void SetSingleInfo(string s, string val)
        {
            // The key is uppercased before it is compared with the enum member names, so matching
            // is case-insensitive; a null key throws here, and an unrecognised key changes
            // nothing.
            s = s.ToUpper();
            if (s == EInventoryItem_POINTINGDEVICE.AVAILABILITY.ToString())
            {
                _strAvailability = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.DEVICEID.ToString())
            {
                _strDevID = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.DEVICEINTERFACE.ToString())
            {
                _strDevInter = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.HARDWARETYPE.ToString())
            {
                _strHardType = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.MANUFACTURER.ToString())
            {
                _strMan = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.NAME.ToString())
            {
                _strName = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.NUMBEROFBUTTONS.ToString())
            {
                _strNumButton = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.RESOLUTION.ToString())
            {
                _strRes = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.SAMPLERATE.ToString())
            {
                _strSampleRate = val;
            }

            if (s == EInventoryItem_POINTINGDEVICE.STATUS.ToString())
            {
                _strStatus = val;
            }

            // Both TYPE and "POINTINGTYPE" fill the field behind PointingType; the second is what
            // the element name "PointingType" written by CollectInfo becomes once uppercased.
            if ((s == EInventoryItem_POINTINGDEVICE.TYPE.ToString()) || (s == "POINTINGTYPE"))
            {
                _strType = val;
            }
        }

        /// <summary>
        /// Compile pointing device's information
        /// </summary>
        /// <returns></returns>
        public override XmlDocument CollectInfo()
        {
            XmlDocument outXMLDoc = null;

            string strQuery = "select * from Win32_PointingDevice";
            ObjectQuery wmiQuery = new ObjectQuery(strQuery);
            // The query is bound to the management scope held in _OMS.
            ManagementObjectSearcher mngtSearcher = new ManagementObjectSearcher(_OMS, wmiQuery);
            ManagementObjectCollection moc = mngtSearcher.Get();

            moc = mngtSearcher.Get();
            try
            {
                // Reading Count enumerates the results, so a ManagementException raised while WMI
                // runs the query is caught here, and the method returns null, the same value an
                // empty result gives.
                _ = moc.Count;
            }
            catch (ManagementException)
            {
                return null;
            }

            XmlElement itemElem = null;

            // With zero devices outXMLDoc is never created and null is returned.
            if (moc.Count > 0)
            {
                outXMLDoc = new XmlDocument();

                // XmlDocument accepts only one root element, so two or more devices are grouped
                // under an ITEM element named "POINTINGDEVICE"; a single device skips the wrapper.
                if (moc.Count > 1)
                {
                    itemElem = outXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    outXMLDoc.AppendChild(itemElem);
                    XMLHelper.XmlSetAttribute(outXMLDoc, itemElem, "name", EInventoryItem_WMIClass.POINTINGDEVICE.ToString());
                }

                // analyze each object resulted in query
                int idx = 1;
                string name = "";

                foreach (ManagementObject mo in moc)
                {
                    // _rootElem is reassigned at the top of each pass, so every device gets a
                    // fresh element.
                    if (itemElem != null)
                    {
                        _rootElem = outXMLDoc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // For three devices this yields "POINTINGDEVICE 1", "POINTINGDEVICE 2" and
                        // "POINTINGDEVICE 3" under the wrapper; with one device name stays "" and
                        // the root is named just "POINTINGDEVICE".
                        name = " " + idx;
                    }
                    else
                    {
                        _rootElem = outXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }
                    XMLHelper.XmlSetAttribute(outXMLDoc, _rootElem, "name", EInventoryItem_WMIClass.POINTINGDEVICE.ToString() + name);

                    if (itemElem != null)
                    {
                        itemElem.AppendChild(_rootElem);
                    }
                    else
                    {
                        // A lone device's element becomes the document root.
                        outXMLDoc.AppendChild(_rootElem);
                    }

                    // Each value has its own try, so one null WMI property drops just that child
                    // node; other exception types are not caught and end the method.
                    try
                    {
                        // Unboxing a null value to UInt16 raises NullReferenceException, and that
                        // is how a missing Availability gets skipped.
                        UInt16 Availability = (UInt16)mo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Availability", WMICodeTranslator.TranslateAvailability(Availability));
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "DeviceID", mo["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        // DeviceInterface follows the same unbox-and-translate pattern and writes
                        // the translator's text instead of the raw code, plus a "name" attribute
                        // holding a readable label.
                        UInt16 DeviceInterface = (UInt16)mo["DeviceInterface"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "DeviceInterface", WMICodeTranslator.TranslateMouseInterface(DeviceInterface), "name", "Device interface");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        // HardwareType, like NumberOfButtons and Resolution, is written as the raw
                        // ToString of the WMI value, with no translation.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "HardwareType", mo["HardwareType"].ToString(), "name", "Hardware type");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Manufacturer", mo["Manufacturer"].ToString());
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Name", mo["Name"].ToString());
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "NumberOfButtons", mo["NumberOfButtons"].ToString(), "name", "Number of buttons");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        // PointingType is unboxed as UInt16 like Availability, so a null value
                        // skips the node, and the code is written through TranslateMouseType.
                        UInt16 PointingType = (UInt16)mo["PointingType"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "PointingType", WMICodeTranslator.TranslateMouseType(PointingType), "name", "Pointing device type");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Resolution", mo["Resolution"].ToString());
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        // The label gives the unit as hertz, but the value itself is written
                        // unchanged.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "SampleRate", mo["SampleRate"].ToString(), "name", "Sampling rate, Hz");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Status", mo["Status"].ToString());
                    }
                    catch (NullReferenceException) { }

                    // idx counts every device but reaches the XML only through the name suffix in
                    // the wrapped case.
                    idx++;
                }
            }
            // The document is built anew on each call, and nothing is kept between calls.
            return outXMLDoc;
        }
    }
}
