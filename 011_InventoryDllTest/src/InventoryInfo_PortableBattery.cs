/*
 * Reads every Win32_PortableBattery instance through WMI into an XML document, and separately
 * stores battery properties set by key for the string getters. CollectInfo returns null when no
 * battery is found, puts a lone battery's element at the document root, and otherwise wraps
 * numbered elements in a common root. Each WMI property becomes a child element named after it and
 * is written as raw text, except Availability, whose numeric code is translated first.
 * SetSingleInfo and CollectInfo share no state; the private fields change only through
 * SetSingleInfo.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    public class InventoryInfo_PortableBattery : InventoryInfo_Base
    {
        #region BaseClass

        public InventoryInfo_PortableBattery() { }

        ~InventoryInfo_PortableBattery() { }

        #endregion

        #region Members
        /// <summary>
        /// All fields start empty, so a getter never returns null unless SetSingleInfo was handed a
        /// null value.
        /// </summary>
        private string _strAvailability = "";
        private string _strBatStat = "";
        private string _strChemistry = "";
        private string _strDesignCap = "";
        private string _strDesignVolt = "";
        private string _strDevID = "";
        private string _strMan = "";
        private string _strName = "";
        private string _strEstCharge = "";
        private string _strEstRunTime = "";
        private string _strLife = "";
        private string _strFullChargeCap = "";
        private string _strMaxRechargeTime = "";
        private string _strTimeOnBattery = "";
        private string _strTimeToFullCharge = "";
        #endregion

        /// <summary>
        /// Get Info functions
        /// </summary>
        #region InfoFunctions
        /// <summary>
        /// State of device
        /// 
        /// </summary>
        public string Availability { get { return _strAvailability; } }
        /// <summary>
        /// Status of battery
        /// 
        /// </summary>
        public string BatteryStatus { get { return _strBatStat; } }
        /// <summary>
        /// Battery chemistry
        /// 
        /// </summary>
        public string Chemistry { get { return _strChemistry; } }
        /// <summary>
        /// Design capacity
        /// 
        /// </summary>
        public string DesignCapacity { get { return _strDesignCap; } }
        /// <summary>
        /// Design voltage
        /// 
        /// </summary>
        public string DesignVoltage { get { return _strDesignVolt; } }
        /// <summary>
        /// Device id
        /// 
        /// </summary>
        public string DeviceID { get { return _strDevID; } }
        /// <summary>
        /// Manufacturer
        /// 
        /// </summary>
        public string Manufacturer { get { return _strMan; } }
        /// <summary>
        /// Name of device
        /// 
        /// </summary>
        public string Name { get { return _strName; } }

        /// <summary>
        /// Estimated charge remaining
        /// 
        /// </summary>
        public string EstimatedChargeRemaining { get { return _strEstCharge; } }
        /// <summary>
        /// Estimated runtime
        /// 
        /// </summary>
        public string EstimatedRunTime { get { return _strEstRunTime; } }
        /// <summary>
        /// Expected battery's lifetime
        /// 
        /// </summary>
        public string ExpectedLife { get { return _strLife; } }
        /// <summary>
        /// Full charge capacity
        /// 
        /// </summary>
        public string FullChargeCapacity { get { return _strFullChargeCap; } }
        /// <summary>
        /// Max recharge time
        /// 
        /// </summary>
        public string MaxRechargeTime { get { return _strMaxRechargeTime; } }
        /// <summary>
        /// Time on battery
        /// 
        /// </summary>
        public string TimeOnBattery { get { return _strTimeOnBattery; } }
        /// <summary>
        /// Time to full charge
        /// 
        /// </summary>
        public string TimeToFullCharge { get { return _strTimeToFullCharge; } }
        
        #endregion

        /// <summary>
        /// Set single property of the instance
        /// </summary>
        /// <param name="s">Field to set</param>
        /// <param name="val">Value of field</param>
        public override void SetSingleInfo(string s, string val)
        {
            // Keys are uppercased and compared only with the enum member names, with no alternate
            // spellings as in the memory class, so the key must be STATUS, not BATTERYSTATUS, to
            // set BatteryStatus. A null key throws here.
            s = s.ToUpper();
            // The tests are independent ifs, so an unrecognised key matches none of them and
            // leaves every field as it was.
            if (s == EInventoryItem_PORTABLEBATTERY.AVAILABILITY.ToString())
                _strAvailability = val;
            if (s == EInventoryItem_PORTABLEBATTERY.STATUS.ToString())
                _strBatStat = val;
            if (s == EInventoryItem_PORTABLEBATTERY.CHEMISTRY.ToString())
                _strChemistry = val;
            if (s == EInventoryItem_PORTABLEBATTERY.DESIGNCAPACITY.ToString())
                _strDesignCap = val;
            if (s == EInventoryItem_PORTABLEBATTERY.DESIGNVOLTAGE.ToString())
                _strDesignVolt = val;
            if (s == EInventoryItem_PORTABLEBATTERY.DEVICEID.ToString())
                _strDevID = val;
            if (s == EInventoryItem_PORTABLEBATTERY.MANUFACTURER.ToString())
                _strMan = val;
            if (s == EInventoryItem_PORTABLEBATTERY.NAME.ToString())
                _strName = val;
            // This key and the ones after it equal the uppercased WMI property names, so an
            // element name from CollectInfo such as EstimatedRunTime selects its field directly
            // once uppercased.
            if (s == EInventoryItem_PORTABLEBATTERY.ESTIMATEDCHARGEREMAINING.ToString())
                _strEstCharge = val;
            if (s == EInventoryItem_PORTABLEBATTERY.ESTIMATEDRUNTIME.ToString())
                _strEstRunTime = val;
            if (s == EInventoryItem_PORTABLEBATTERY.EXPECTEDLIFE.ToString())
                _strLife = val;
            if (s == EInventoryItem_PORTABLEBATTERY.FULLCHARGECAPACITY.ToString())
                _strFullChargeCap = val;
            if (s == EInventoryItem_PORTABLEBATTERY.MAXRECHARGETIME.ToString())
                _strMaxRechargeTime = val;
            if (s == EInventoryItem_PORTABLEBATTERY.TIMEONBATTERY.ToString())
                _strTimeOnBattery = val;
            if (s == EInventoryItem_PORTABLEBATTERY.TIMETOFULLCHARGE.ToString())
                _strTimeToFullCharge = val;
        }

        public override XmlDocument CollectInfo()
        {
            // Every portable battery visible through the inherited _OMS scope is returned; a
            // machine without one yields an empty collection.
            ObjectQuery q = new ObjectQuery("select * from Win32_PortableBattery");
            ManagementObjectSearcher s = new ManagementObjectSearcher(this._OMS, q);
            XmlDocument doc = null;
            XmlElement root = null;
            ManagementObjectCollection objColl = s.Get();
            // Zero results skip all building, and the method returns null.
            if (objColl.Count > 0)
            {
                doc = new XmlDocument();
                // Several batteries get a wrapping ITEM named PORTABLEBATTERY with one ELEMENT per
                // battery, while a single battery becomes an ITEM root by itself. Example with two
                // batteries: ELEMENT children named "PORTABLEBATTERY 1" and "PORTABLEBATTERY 2".
                if (objColl.Count > 1)
                {
                    root = doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    doc.AppendChild(root);
                    XMLHelper.XmlSetAttribute(doc, root, "name", EInventoryItem_WMIClass.PORTABLEBATTERY.ToString());
                }
                int n = 1;
                // The suffix a is assigned only in the multi-battery branch, so a lone battery is
                // named PORTABLEBATTERY with no number.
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
                        EInventoryItem_WMIClass.PORTABLEBATTERY.ToString() + a);
                    // The element is attached to the tree before its children are filled in, so a
                    // battery whose properties all fail still appears as an empty named element.
                    if (root != null)
                        root.AppendChild(item);
                    else
                        doc.AppendChild(item);
                    #region Availability
                    try
                    {
                        // Availability is unboxed to ushort; a null value throws
                        // NullReferenceException, which is caught and skips only this child. The
                        // translated text is written without a name attribute.
                        ushort i = (ushort)o["Availability"];
                        XMLHelper.XmlCreateChildTextNode(doc, item, "Availability", WMICodeTranslator.TranslateAvailability(i));
                    }
                    catch (NullReferenceException) { }
                    #endregion
                    // From here on each value is written as its raw ToString text; a null WMI
                    // property makes ToString throw, and the catch drops only that child.
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "BatteryStatus", o["BatteryStatus"].ToString(),"name","Status of battery"); }
                    catch (NullReferenceException) { }
                    // Chemistry is written as the raw value, with no translation and no name
                    // attribute.
                    try
                    { XMLHelper.XmlCreateChildTextNode(doc, item, "Chemistry", o["Chemistry"].ToString()); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "DesignCapacity", o["DesignCapacity"].ToString(),"name","Design capacity"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "DesignVoltage", o["DesignVoltage"].ToString(),"name","Design voltage"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "DeviceID", o["DeviceID"].ToString(),"name","Device ID"); }
                    catch (NullReferenceException) { }
                    // The name attributes are fixed labels; the data itself is carried only by the
                    // element name and its text.
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "EstimatedChargeRemaining", o["EstimatedChargeRemaining"].ToString(),"name","Estimated time until battery is fully recharged"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "EstimatedRunTime", o["EstimatedRunTime"].ToString(),"name","Estimate in minutes of the time to battery charge depletion"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "ExpectedLife", o["ExpectedLife"].ToString(),"name","Battery's expected lifetime"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "FullChargeCapacity", o["FullChargeCapacity"].ToString(),"name","Full charge capacity"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "MaxRechargeTime", o["MaxRechargeTime"].ToString(),"name","Maximum time, in minutes, to fully charge the battery"); }
                    catch (NullReferenceException) { }
                    // Name, like Chemistry and Availability, is written without a name attribute.
                    try
                    { XMLHelper.XmlCreateChildTextNode(doc, item, "Name", o["Name"].ToString()); }
                    catch (NullReferenceException) { }
                    // Times and capacities are copied as WMI reports them, with no unit
                    // conversion; only the labels mention units.
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "TimeOnBattery", o["TimeOnBattery"].ToString(),"name","Elapsed time in seconds since UPS last switched to battery power"); }
                    catch (NullReferenceException) { }
                    try
                    { XMLHelper.XmlCreateChildTextNodeWithAttribute(doc, item, "TimeToFullCharge", o["TimeToFullCharge"].ToString(),"name","Remaining time to charge the battery fully"); }
                    catch (NullReferenceException) { }
                    // n advances once per battery, so the numbering follows the WMI enumeration
                    // order.
                    n++;
                }
            }
            // doc is null only when the query found nothing; otherwise it has exactly one root
            // element.
            return doc;
        }
    }
}
