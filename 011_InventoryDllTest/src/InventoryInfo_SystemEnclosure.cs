/*
 * Holds string-valued chassis inventory fields and builds an XML report of the system enclosure
 * from WMI, with the same structure as the operating-system class. SetSingleInfo fills the fields
 * from upper-cased keys and the read-only properties return them. CollectInfo queries
 * Win32_SystemEnclosure on the scope in _OMS and writes one element per returned instance with a
 * child per property, without touching the fields. The two paths share no state beyond the
 * inherited scope.
 */
using System;
using System.Linq;
using System.Xml;
using System.Management;



namespace InventoryDllTest
 {
    public class InventoryInfo_SystemEnclosure : InventoryInfo_Base
    {
        /// <summary>
        /// Each field defaults to an empty string, which is what its property returns until
        /// SetSingleInfo sets the matching key; values are stored unparsed.
        /// </summary>
        private string _strAudibleAlarm = "";
        private string _strCableManagementStrategy = "";
        private string _strHeatGeneration = "";
        private string _strLockPresent = "";
        private string _strManufacturer = "";
        private string _strModel = "";
        private string _strName = "";
        private string _strNumberOfPowerCords = "";
        private string _strStatus = "";
        private string _strTag = "";
        private string _strVisibleAlarm = "";

        public string AudibleAlarm
        {
            get { return _strAudibleAlarm; }
        }

        public string CableManagementStrategy
        {
            get { return _strCableManagementStrategy; }
        }

        public string HeatGeneration
        {
            get { return _strHeatGeneration; }
        }

        public string LockPresent
        {
            get { return _strLockPresent; }
        }

        public string Manufacturer
        {
            get { return _strManufacturer; }
        }

        public string Model
        {
            get { return _strModel; }
        }

        public string Name
        {
            get { return _strName; }
        }

        public string NumberOfPowerCords
        {
            get { return _strNumberOfPowerCords; }
        }

        public string Status
        {
            get { return _strStatus; }
        }

        public string Tag
        {
            get { return _strTag; }
        }

        public string VisibleAlarm
        {
            get { return _strVisibleAlarm; }
        }


        //Constructor
        public InventoryInfo_SystemEnclosure() { }

        //Destructor
        ~InventoryInfo_SystemEnclosure() { }

        /// <summary>
        /// Matches the upper-cased key against each enum name in turn and stores val in the
        /// matching field; unmatched keys change nothing. As the checks are separate if statements,
        /// all eleven are evaluated on every call.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            // Makes the lookup independent of the caller's casing, so model becomes MODEL and sets
            // the field behind Model; a null key throws here.
            s = s.ToUpper();
            if (s == EInventoryItem_SYSTEMENCLOSURE.AUDIBLEALARM.ToString())
            {
                _strAudibleAlarm = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.CABLEMANAGEMENTSTRATEGY.ToString())
            {
                _strCableManagementStrategy = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.HEATGENERATION.ToString())
            {
                _strHeatGeneration = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.LOCKPRESENT.ToString())
            {
                _strLockPresent = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.MANUFACTURER.ToString())
            {
                _strManufacturer = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.MODEL.ToString())
            {
                _strModel = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.NAME.ToString())
            {
                _strName = val;
            }
            // Two keys reach the power cord field: the enum's own name and NUMBEROFPOWERCORDS,
            // which is the upper-cased form of the NumberOfPowerCords element CollectInfo writes.
            if (s == EInventoryItem_SYSTEMENCLOSURE.NUMBEROFPOWERCHORDS.ToString() || s == "NUMBEROFPOWERCORDS")
            {
                _strNumberOfPowerCords = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.STATUS.ToString())
            {
                _strStatus = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.TAG.ToString())
            {
                _strTag = val;
            }
            if (s == EInventoryItem_SYSTEMENCLOSURE.VISIBLEALARM.ToString())
            {
                _strVisibleAlarm = val;
            }           
        }

        /// <summary>
        /// Returns null when Win32_SystemEnclosure yields no instances. One instance becomes the
        /// root ITEM element named SYSTEMENCLOSURE; several become ELEMENT children named
        /// SYSTEMENCLOSURE 1, SYSTEMENCLOSURE 2 and so on under a shared ITEM root, because a
        /// document allows only one root element.
        /// </summary>
        public override XmlDocument CollectInfo()
        {
            //Create a query
            ObjectQuery myQuery = new ObjectQuery("select * from Win32_SystemEnclosure");

            //Define the searcher on the management scope
            ManagementObjectSearcher mySearcher = new ManagementObjectSearcher(this._OMS, myQuery);

            //Declare the XML Doc
            XmlDocument myXMLDoc = null;
            XmlElement xElItem = null;

            //Get the collection
            ManagementObjectCollection oMC = mySearcher.Get();

            //Collection is > 0
            if (oMC.Count > 0)
            {
                //Init XML Doc
                myXMLDoc = new XmlDocument();

                if (oMC.Count > 1)
                {
                    //Create the base item "collection"
                    xElItem = myXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    //Append base item to the XML doc
                    myXMLDoc.AppendChild(xElItem);
                    //set the name of the item
                    XMLHelper.XmlSetAttribute(myXMLDoc, xElItem, "name",
                        EInventoryItem_WMIClass.SYSTEMENCLOSURE.ToString());
                }

                int intCounter = 1;

                string strName = "";

                //Create the data for each collection item
                foreach (ManagementObject oReturn in oMC)
                {
                    XmlElement xElCollectionItem = null;
                    if (xElItem != null)
                    {
                        //Create collection item
                        xElCollectionItem = myXMLDoc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // The suffix is set only in the multi-instance branch, so with one
                        // enclosure the name attribute is plain SYSTEMENCLOSURE.
                        strName = " " + intCounter.ToString(); // set for the name
                    }
                    else
                    {
                        xElCollectionItem = myXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }

                    //Set the collection item attribute
                    XMLHelper.XmlSetAttribute(myXMLDoc, xElCollectionItem, "name",
                        EInventoryItem_WMIClass.SYSTEMENCLOSURE.ToString() + strName);

                    // Attached before properties are read, so an enclosure whose properties are
                    // all null still shows up as an empty named element.
                    if (xElItem != null)
                    {
                        //Add collection item
                        xElItem.AppendChild(xElCollectionItem);
                    }
                    else
                    {
                        //Add the item element
                        myXMLDoc.AppendChild(xElCollectionItem);
                    }

                    //AudibleAlarm
                    try
                    {
                        // Each property is in its own try block: a null WMI value makes ToString
                        // throw NullReferenceException, which drops just that child element while
                        // later properties are still written. Values are written as their ToString
                        // text, with no translation step.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "AudibleAlarm",
                        oReturn["AudibleAlarm"].ToString(), "name",
                        "Frame is equipped with an audible alarm");
                    }
                    catch (NullReferenceException) { }

                    //CableManagementStrategy
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "CableManagementStrategy",
                        oReturn["CableManagementStrategy"].ToString(), "name",
                        "How the various cables are connected and bundled for the frame");
                    }
                    catch (NullReferenceException) { }

                    //HeatGeneration
                    try
                    {
                        // The BTU/hour unit exists only in the attribute text; the number is
                        // written unconverted.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "HeatGeneration",
                        oReturn["HeatGeneration"].ToString(), "name",
                        "Amount of heat generated by the chassis, BTU/hour");
                    }
                    catch (NullReferenceException) { }

                    //LockPresent
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "LockPresent",
                        oReturn["LockPresent"].ToString(), "name",
                        "Frame is protected with a lock");
                    }
                    catch (NullReferenceException) { }

                    //Manufacturer
                    try
                    {
                        // Manufacturer, Model, Name and Status are written without a name
                        // attribute; the other enclosure properties carry a descriptive one.
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Manufacturer",
                        oReturn["Manufacturer"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //Model
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Model",
                        oReturn["Model"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //Name
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Name",
                        oReturn["Name"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //NumberOfPowerCords
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "NumberOfPowerCords",
                        oReturn["NumberOfPowerCords"].ToString(), "name",
                        "Number of power cords which must be connected to the chassis, for all the components to operate");
                    }
                    catch (NullReferenceException) { }

                    //Status
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Status",
                        oReturn["Status"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //Tag
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "Tag",
                        oReturn["Tag"].ToString(), "name",
                        "Unique identifier of the system enclosure");
                    }
                    catch (NullReferenceException) { }

                    //VisibleAlarm
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "VisibleAlarm",
                        oReturn["VisibleAlarm"].ToString(), "name",
                        "Equipment includes a visible alarm");
                    }
                    catch (NullReferenceException) { }
                    
                    // Advances the instance number used for the next ELEMENT's name; it has no
                    // effect when there is only one enclosure.
                    intCounter++;
                }
            }

            //return the XML doc if it exists otherwise null
            return myXMLDoc;
        }
    }

} //End of Namespace
