/*
 * Reads Win32_POTSModem instances through WMI and renders each as XML, and separately keeps modem
 * values filled in by name/value pairs. CollectInfo writes a child element for each property
 * present, passing codes and dates through WMICodeTranslator, and ends each instance with the
 * CountriesSupported array; it writes none of the fields. SetSingleInfo writes only the fields
 * behind the read-only properties. Each scalar element name CollectInfo writes, once uppercased,
 * is one of its keys, while the country entries match none.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// To collect Win32_POTSModem information.
    /// </summary>
    public class InventoryInfo_POTSModem : InventoryInfo_Base
    {
        #region Private variables
        /// <summary>
        /// Each of the 17 fields starts as "" and changes only through SetSingleInfo.
        /// </summary>
        private string _strAnswerMode = "";
        private string _strAttachedTo = "";
        private string _strAvailability = "";
        private string _strDeviceID = "";
        private string _strDeviceType = "";
        private string _strDialType = "";
        private string _strDriverDate = "";
        private string _strModel = "";
        private string _strModemInfPath = "";
        private string _strPortSubClass = "";
        private string _strPrefix = "";
        private string _strProviderName = "";
        private string _strRingsBeforeAnswer = "";
        private string _strStatus = "";
        private string _strStringFormat = "";
        private string _strSupportsCallback = "";
        private string _strTimeOfLastReset = "";
        #endregion

        #region Public properties
        public string AnswerMode { get { return this._strAnswerMode; } }
        public string AttachedTo { get { return this._strAttachedTo; } }
        public string Availability { get { return this._strAvailability; } }
        public string DeviceID { get { return this._strDeviceID; } }
        public string DeviceType { get { return this._strDeviceType; } }
        public string DialType { get { return this._strDialType; } }
        public string DriverDate { get { return this._strDriverDate; } }
        public string Model { get { return this._strModel; } }
        public string ModemInfPath { get { return this._strModemInfPath; } }
        public string PortSubClass { get { return this._strPortSubClass; } }
        public string Prefix { get { return this._strPrefix; } }
        public string ProviderName { get { return this._strProviderName; } }
        public string RingsBeforeAnswer { get { return this._strRingsBeforeAnswer; } }
        public string Status { get { return this._strStatus; } }
        public string StringFormat { get { return this._strStringFormat; } }
        public string SupportsCallback { get { return this._strSupportsCallback; } }
        public string TimeOfLastReset { get { return this._strTimeOfLastReset; } }
        #endregion

        public InventoryInfo_POTSModem()
            : base()
        {
        }

        ~InventoryInfo_POTSModem()
        {
        }

        /// <summary>
        /// Save single record to its corresponding variable.
        /// </summary>
        /// <param name="s">Variable name</param>
        /// <param name="val">Variable value</param>
        public override void SetSingleInfo(string s, string val)
        {
            // Uppercasing makes the lookup ignore case against these all-uppercase enum names:
            // SetSingleInfo("RingsBeforeAnswer", "2") lands in _strRingsBeforeAnswer. A null key
            // throws, and an unknown key is ignored.
            s = s.ToUpper();
            // These are independent ifs with no aliases. Enum member names are distinct, so at
            // most one field is assigned per call.
            if (s == EInventoryItem_POTSMODEM.ANSWERMODE.ToString())
                this._strAnswerMode = val;
            if (s == EInventoryItem_POTSMODEM.ATTACHEDTO.ToString())
                this._strAttachedTo = val;
            if (s == EInventoryItem_POTSMODEM.AVAILABILITY.ToString())
                this._strAvailability = val;
            if (s == EInventoryItem_POTSMODEM.DEVICEID.ToString())
                this._strDeviceID = val;
            if (s == EInventoryItem_POTSMODEM.DEVICETYPE.ToString())
                this._strDeviceType = val;
            if (s == EInventoryItem_POTSMODEM.DIALTYPE.ToString())
                this._strDialType = val;
            if (s == EInventoryItem_POTSMODEM.DRIVERDATE.ToString())
                this._strDriverDate = val;
            if (s == EInventoryItem_POTSMODEM.MODEL.ToString())
                this._strModel = val;
            if (s == EInventoryItem_POTSMODEM.MODEMINFPATH.ToString())
                this._strModemInfPath = val;
            if (s == EInventoryItem_POTSMODEM.PORTSUBCLASS.ToString())
                this._strPortSubClass = val;
            if (s == EInventoryItem_POTSMODEM.PREFIX.ToString())
                this._strPrefix = val;
            if (s == EInventoryItem_POTSMODEM.PROVIDERNAME.ToString())
                this._strProviderName = val;
            if (s == EInventoryItem_POTSMODEM.RINGSBEFOREANSWER.ToString())
                this._strRingsBeforeAnswer = val;
            if (s == EInventoryItem_POTSMODEM.STATUS.ToString())
                this._strStatus = val;
            if (s == EInventoryItem_POTSMODEM.STRINGFORMAT.ToString())
                this._strStringFormat = val;
            if (s == EInventoryItem_POTSMODEM.SUPPORTSCALLBACK.ToString())
                this._strSupportsCallback = val;
            if (s == EInventoryItem_POTSMODEM.TIMEOFLASTRESET.ToString())
                this._strTimeOfLastReset = val;
        }

        /// <summary>
        /// Collect POTS modem (Win32_POTSModem) information into XML.
        /// </summary>
        public override System.Xml.XmlDocument CollectInfo()
        {
            // List all POTS modems (regardless of whether it exists or not.)
            ObjectQuery oQuery = new ObjectQuery("select * from Win32_POTSModem");
            // The search runs in the base-class scope _OMS and returns every property of every
            // instance.
            ManagementObjectSearcher oSearcher = new ManagementObjectSearcher(this._OMS, oQuery);

            // Prepare return value.
            XmlDocument rtn_value = null;
            XmlElement root = null;

            // Retrieve all returned information.
            ManagementObjectCollection oReturnCollection = oSearcher.Get();
            // If no modem is reported, null is returned instead of a document.
            if (oReturnCollection.Count > 0)
            {
                rtn_value = new XmlDocument();
                // So we start collecting information here.
                if (oReturnCollection.Count > 1)
                {
                    // Two or more modems are wrapped in an ITEM root named "POTSMODEM", because an
                    // XmlDocument may have only one document element.
                    root = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    rtn_value.AppendChild(root);
                    XMLHelper.XmlSetAttribute(rtn_value, root, "name", EInventoryItem_WMIClass.POTSMODEM.ToString());
                }
                int iCount = 1;
                string strCountIndex = "";
                XmlElement child = null;
                foreach (ManagementObject oInfo in oReturnCollection)
                {
                    // child is cleared on each pass, and both branches below reassign it before
                    // use.
                    child = null;
                    if (root != null)
                    {
                        child = rtn_value.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // Three modems give ELEMENT children named "POTSMODEM 1" to "POTSMODEM 3";
                        // a lone modem is an ITEM named "POTSMODEM" with no number.
                        strCountIndex = " " + iCount.ToString();
                    }
                    else
                        child = rtn_value.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    XMLHelper.XmlSetAttribute(rtn_value, child, "name",
                                              EInventoryItem_WMIClass.POTSMODEM.ToString() + strCountIndex);
                    if (root != null)
                        root.AppendChild(child);
                    else
                        rtn_value.AppendChild(child);

                    // AnswerMode
                    try
                    {
                        // AnswerMode, like Availability and DialType, arrives as a boxed ushort
                        // and is turned into text by WMICodeTranslator. A null value fails the
                        // unboxing with NullReferenceException and the element is skipped. A value
                        // of another type throws an uncaught InvalidCastException.
                        ushort u = (ushort)oInfo["AnswerMode"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "AnswerMode",
                                                                      WMICodeTranslator.TranslateAnswerMode(u),
                                                                      "name",
                                                                      "Auto-answer/call-back setting for the modem");
                    }
                    catch (NullReferenceException) { }
                    // AttachedTo
                    try
                    {
                        // String-valued properties follow one pattern: ToString on a null value
                        // throws NullReferenceException, which drops only that element.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "AttachedTo",
                                                                      oInfo["AttachedTo"].ToString(), "name",
                                                                      "Port to which this modem is attached");
                    }
                    catch (NullReferenceException) { }
                    // Availability
                    try
                    {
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
                    // DeviceType
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "DeviceType",
                                                                      oInfo["DeviceType"].ToString(), "name",
                                                                      "Physical type of the modem");
                    }
                    catch (NullReferenceException) { }
                    // DialType
                    try
                    {
                        // The dial type code goes through WMICodeTranslator.TranslateDialTone, and
                        // that result is the element text.
                        ushort u = (ushort)oInfo["DialType"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "DialType",
                                                                      WMICodeTranslator.TranslateDialTone(u),
                                                                      "name",
                                                                      "Type of dialing method used");
                    }
                    catch (NullReferenceException) { }
                    // DriverDate
                    try
                    {
                        // The date is converted to its string form first, so a null value fails at
                        // ToString before the translator is reached. The translator's result
                        // becomes the element text.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "DriverDate",
                                                                     WMICodeTranslator.TranslateDate(oInfo["DriverDate"].ToString()),
                                                                     "name", "Date of the modem driver");
                    }
                    catch (NullReferenceException) { }
                    // Model
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Model", oInfo["Model"].ToString()); }
                    catch (NullReferenceException) { }
                    // ModemInfPath
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "ModemInfPath",
                                                                      oInfo["ModemInfPath"].ToString(), "name",
                                                                      "Path to this modem's .inf file");
                    }
                    catch (NullReferenceException) { }
                    // PortSubClass
                    try
                    {
                        // PortSubClass is passed to its translator as a string, not as a ushort
                        // like the codes above.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "PortSubClass",
                                                                     WMICodeTranslator.TranslateModemPort(oInfo["PortSubClass"].ToString()),
                                                                     "name", "Definition of the port used for this modem");
                    }
                    catch (NullReferenceException) { }
                    // Prefix
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "Prefix",
                                                                      oInfo["Prefix"].ToString(), "name",
                                                                      "Dialing prefix used to access an outside line");
                    }
                    catch (NullReferenceException) { }
                    // ProviderName
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "ProviderName",
                                                                      oInfo["ProviderName"].ToString(), "name",
                                                                      "Provider name");
                    }
                    catch (NullReferenceException) { }
                    // RingsBeforeAnswer
                    try
                    {
                        // The ring count is written exactly as ToString returns it, with no
                        // translation.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "RingsBeforeAnswer",
                                                                      oInfo["RingsBeforeAnswer"].ToString(), "name",
                                                                      "Number of rings before the modem answers an incoming call");
                    }
                    catch (NullReferenceException) { }
                    // Status
                    try { XMLHelper.XmlCreateChildTextNode(rtn_value, child, "Status", oInfo["Status"].ToString()); }
                    catch (NullReferenceException) { }
                    // StringFormat
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "StringFormat",
                                                                      oInfo["StringFormat"].ToString(), "name",
                                                                      "Type of characters used for text passed through the modem");
                    }
                    catch (NullReferenceException) { }
                    // SupportsCallback
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "SupportsCallback",
                                                                      oInfo["SupportsCallback"].ToString(), "name",
                                                                      "Modem supports call-back");
                    }
                    catch (NullReferenceException) { }
                    // TimeOfLastReset
                    try
                    {
                        // Handled like DriverDate: the string form is taken first, then passed to
                        // TranslateDate.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child, "TimeOfLastReset",
                                                                      WMICodeTranslator.TranslateDate(oInfo["TimeOfLastReset"].ToString()),
                                                                      "name", "Date and time the modem was last reset");
                    }
                    catch (NullReferenceException) { }
                    // CountriesSupported[]
                    try
                    {
                        // iCount2 numbers countries from 1 and restarts for each modem.
                        int iCount2 = 1;
                        // A missing array makes countries null, so GetLength throws
                        // NullReferenceException on the next line and the catch skips the whole
                        // country list. An empty array writes nothing.
                        string[] countries = (string[])oInfo["CountriesSupported"];
                        if (countries.GetLength(0) > 0)
                        {
                            // The heading element is written once, before the entries.
                            XMLHelper.XmlCreateChildNodeWithAttribute(rtn_value, child, "CountriesSupported",
                                                                      "name", "Countries supported:");
                            foreach (string C in countries)
                            {
                                // Entries are created under child, not under the heading, so they
                                // sit beside it. For {"A", "B"} the output is CountriesSupported,
                                // then Country1 with text "A" and name "Country 1", then Country2
                                // with "B".
                                XMLHelper.XmlCreateChildTextNodeWithAttribute(rtn_value, child,
                                                                              "Country" + iCount2.ToString(),
                                                                              C, "name",
                                                                              "Country " + iCount2.ToString());
                                iCount2++;
                            }
                        }
                    }
                    catch (NullReferenceException) { }

                    // Advances the instance number used for the next element's suffix.
                    iCount++;
                }
            }

            // Null when no modem exists; otherwise the built document.
            return (rtn_value);
        }
    }
}
