/*
 * Holds string-valued operating-system inventory fields and builds an XML report of the operating
 * system from WMI. SetSingleInfo is the only code here that fills the fields: it maps an
 * upper-cased key onto one of them, and the read-only properties hand the stored strings back.
 * CollectInfo works on its own, querying Win32_OperatingSystem on the management scope in _OMS and
 * writing one XML element per returned instance, with its properties as child elements; it leaves
 * the fields untouched. Several element names CollectInfo writes, once upper-cased, are exactly
 * the extra keys SetSingleInfo accepts.
 */
using System;
using System.Linq;
using System.Xml;
using System.Management;


namespace InventoryDllTest
 {
    public class InventoryInfo_OS : InventoryInfo_Base
    {
        /// <summary>
        /// Each field starts as an empty string and keeps it until SetSingleInfo receives its key,
        /// so a property read before that, or for a key never sent, returns an empty string; values
        /// are stored exactly as given, with no parsing or validation.
        /// </summary>
        private string _strBootDev = "";
        private string _strBuildNum = "";
        private string _strBuildType = "";
        private string _strCap = "";
        private string _strCodeSet = "";
        private string _strCountryCode = "";
        private string _strTimeZone = "";
        private string _strDistributed = "";
        private string _strForAppBoost = "";
        private string _strFreePMem = "";
        private string _strFreeVMem = "";
        private string _strLastBoot = "";
        private string _strDateTime = "";
        private string _strLocale = "";
        private string _strMan = "";
        private string _strMaxProcs = "";
        private string _strName = "";
        private string _strNumLicUser= "";
        private string _strNumProc = "";
        private string _strNumUsers = "";
        private string _strOrg = "";
        private string _strOSLang = "";
        private string _strOSType = "";
        private string _strRegUser = "";
        private string _strSerialNum = "";
        private string _strSPMajor = "";
        private string _strSPMinor = "";
        private string _strStatus = "";
        private string _strSysDevice = "";
        private string _strSysDir = "";
        private string _strVersion = "";
        private string _strWinDir = "";
        private string _strOSSuite = "";


        /// <summary>
        /// Each property here is read-only and returns its backing field as last set by
        /// SetSingleInfo; CollectInfo does not change them.
        /// </summary>
        public string BootDevice
        {
            get { return _strBootDev; }
        }

        public string BuildNumber
        {
            get { return _strBuildNum; }
        }

        public string BuildType
        {
            get { return _strBuildType; }
        }

        public string Caption
        {
            get { return _strCap; }
        }

        public string CodeSet
        {
            get { return _strCodeSet; }
        }

        public string CountryCode
        {
            get { return _strCountryCode; }
        }

        public string CurrentTimeZone
        {
            get { return _strTimeZone; }
        }

        public string Distributed
        {
            get { return _strDistributed; }
        }

        public string ForegroundApplicationBoost
        {
            get { return _strForAppBoost; }
        }

        public string FreePhysicalMemory
        {
            get { return _strFreePMem; }
        }

        public string FreeVirtualMemory
        {
            get { return _strFreeVMem; }
        }

        public string LastBootTime
        {
            get { return _strLastBoot; }
        }

        public string DateTime
        {
            get { return _strDateTime; }
        }

        public string Locale
        {
            get { return _strLocale; }
        }

        public string Manufacturer
        {
            get { return _strMan; }
        }

        public string MaximumNumberOfProcesses
        {
            get { return _strMaxProcs; }
        }

        public string Name
        {
            get { return _strName; }
        }

        public string NumberOfLicensedUsers
        {
            get { return _strNumLicUser; }
        }

        public string NumberOfProcesses
        {
            get { return _strNumProc; }
        }

        public string NumberOfUsers
        {
            get { return _strNumUsers; }
        }

        public string Organisation
        {
            get { return _strOrg; }
        }

        public string OSLanguage
        {
            get { return _strOSLang; }
        }

        public string OSType
        {
            get { return _strOSType; }
        }

        public string RegisteredUser
        {
            get { return _strRegUser; }
        }

        public string SerialNumber
        {
            get { return _strSerialNum; }
        }

        public string ServicePackMajorVersion
        {
            get { return _strSPMajor; }
        }

        public string ServicePackMinorVersion
        {
            get { return _strSPMinor; }
        }

        public string Status
        {
            get { return _strStatus; }
        }

        public string SystemDevice
        {
            get { return _strSysDevice; }
        }

        public string SystemDirectory
        {
            get { return _strSysDir; }
        }

        public string Version
        {
            get { return _strVersion; }
        }

        public string WindowsDirectory
        {
            get { return _strWinDir; }
        }

        public string OSSuite
        {
            get { return _strOSSuite; }
        }


        //Constructor
        public InventoryInfo_OS() { }

        //Destructor
        ~InventoryInfo_OS() { }

        /// <summary>
        /// Stores val in the field whose key matches s. The checks are separate if statements with
        /// no else, so after a match the remaining comparisons still run, and a key that matches
        /// none is silently ignored. Each key is compared with the enum member's name from
        /// ToString, so SetSingleInfo("buildNumber", "7601") upper-cases the key to BUILDNUMBER,
        /// equals EInventoryItem_OS.BUILDNUMBER.ToString(), and sets the field behind BuildNumber
        /// to 7601.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            // Upper-casing lets the caller use any casing, because every comparison below is
            // against an upper-case enum name or literal; a null key throws here before any field
            // changes.
            s = s.ToUpper();
            if (s == EInventoryItem_OS.BOOTDEVICE.ToString())
            {
                _strBootDev = val;
            }
            if (s == EInventoryItem_OS.BUILDNUMBER.ToString())
            {
                _strBuildNum = val;
            }
            if (s == EInventoryItem_OS.BUILDTYPE.ToString())
            {
                _strBuildType = val;
            }
            if (s == EInventoryItem_OS.CAPTION.ToString())
            {
                _strCap = val;
            }
            if (s == EInventoryItem_OS.CODESET.ToString())
            {
                _strCodeSet = val;
            }
            if (s == EInventoryItem_OS.COUNTRYCODE.ToString())
            {
                _strCountryCode = val;
            }
            // The literal is a second accepted key: LOCALDATETIME is the upper-cased form of the
            // LocalDateTime element CollectInfo writes, while the enum name DATETIME differs from
            // it. The literals for FOREGROUNDAPPLICATIONBOOST, LASTBOOTUPTIME,
            // MAXNUMBEROFPROCESSES, REGISTEREDUSER, the two service pack versions and
            // CURRENTTIMEZONE below likewise equal upper-cased element names from CollectInfo.
            if (s == EInventoryItem_OS.DATETIME.ToString() ||
                s == "LOCALDATETIME") //convert error
            {
                _strDateTime = val;
            }
            if (s == EInventoryItem_OS.DISTRIBUTED.ToString())
            {
                _strDistributed = val;
            }
            // Either key stores val as given; the translation CollectInfo applies to this value's
            // byte code does not happen here.
            if (s == EInventoryItem_OS.FOREGROUNDAPPBOOST.ToString() ||
                s == "FOREGROUNDAPPLICATIONBOOST" ) //convert error
            {
                _strForAppBoost = val;
            }
            if (s == EInventoryItem_OS.FREEPHYSICALMEMORY.ToString())
            {
                _strFreePMem = val;
            }
            if (s == EInventoryItem_OS.FREEVIRTUALMEMORY.ToString())
            {
                _strFreeVMem = val;
            }
            if (s == EInventoryItem_OS.LASTBOOT.ToString() ||
                s == "LASTBOOTUPTIME" ) //convert error
            {
                _strLastBoot = val;
            }
            if (s == EInventoryItem_OS.LOCALE.ToString())
            {
                _strLocale = val;
            }
            if (s == EInventoryItem_OS.MANUFACTURER.ToString())
            {
                _strMan = val;
            }
            if (s == EInventoryItem_OS.MAXPROCESSES.ToString() ||
                s == "MAXNUMBEROFPROCESSES") //convert error
            {
                _strMaxProcs = val;
            }
            if (s == EInventoryItem_OS.NAME.ToString())
            {
                _strName = val;
            }
            if (s == EInventoryItem_OS.NUMBEROFLICENSEDUSERS.ToString() ||
                s == "NUMBEROFUSERS") //convert error
            {
                _strNumLicUser = val;
            }
            if (s == EInventoryItem_OS.NUMBEROFPROCESSES.ToString())
            {
                _strNumProc = val;
            }
            if (s == EInventoryItem_OS.NUMBEROFUSERS.ToString())
            {
                _strNumUsers = val;
            }
            if (s == EInventoryItem_OS.ORGANIZATION.ToString())
            {
                _strOrg = val;
            }
            if (s == EInventoryItem_OS.OSLANGUAGE.ToString())
            {
                _strOSLang = val;
            }
            // OSSUITE stores one plain string, whereas CollectInfo reports the suite as a nested
            // OSProductSuite element with one child per set bit.
            if (s == EInventoryItem_OS.OSSUITE.ToString())
            {
                _strOSSuite = val;
            }
            if (s == EInventoryItem_OS.OSTYPE.ToString())
            {
                _strOSType = val;
            }
            if (s == EInventoryItem_OS.REGUSER.ToString() ||
                s == "REGISTEREDUSER") //convert error
            {
                _strRegUser = val;
            }
            if (s == EInventoryItem_OS.SERIALNUMBER.ToString())
            {
                _strSerialNum = val;
            }
            if (s == EInventoryItem_OS.SERVICEPACKMAJOR.ToString() ||
                s == "SERVICEPACKMAJORVERSION") //convert error
            {
                _strSPMajor = val;
            }
            if (s == EInventoryItem_OS.SERVICEPACKMINOR.ToString() ||
                s == "SERVICEPACKMINORVERSION") //convert error
            {
                _strSPMinor = val;
            }
            if (s == EInventoryItem_OS.STATUS.ToString())
            {
                _strStatus = val;
            }
            if (s == EInventoryItem_OS.SYSTEMDEVICE.ToString())
            {
                _strSysDevice = val;
            }
            if (s == EInventoryItem_OS.SYSTEMDIRECTORY.ToString())
            {
                _strSysDir = val;
            }
            if (s == EInventoryItem_OS.TIMEZONE.ToString() ||
                s == "CURRENTTIMEZONE") //convert error
            {
                _strTimeZone = val;
            }
            if (s == EInventoryItem_OS.VERSION.ToString())
            {
                _strVersion = val;
            }
            if (s == EInventoryItem_OS.WINDOWSDIRECTORY.ToString())
            {
                _strWinDir = val;
            }
        }

        /// <summary>
        /// Runs select * on Win32_OperatingSystem against the scope in _OMS and returns an
        /// XmlDocument describing the results, or null when the query returns no instances. With
        /// one instance the document root is an ITEM element named OS holding the properties; with
        /// several, a root ITEM named OS holds one ELEMENT per instance named OS 1, OS 2 and so on.
        /// Properties are written in a fixed order, each guarded on its own so a null value drops
        /// only that child element. Exceptions from the query itself are not caught and reach the
        /// caller.
        /// </summary>
        public override XmlDocument CollectInfo()
        {
            //Create a query
            ObjectQuery myQuery = new ObjectQuery("select * from Win32_OperatingSystem");

            //Define the searcher on the management scope
            ManagementObjectSearcher mySearcher = new ManagementObjectSearcher(this._OMS, myQuery);

            //Declare the XML Doc
            XmlDocument myXMLDoc = null;
            // Stays null in the single-instance case; the loop tests it to decide whether
            // instances are nested under a shared collection root or become the document root
            // directly.
            XmlElement xElItem = null;

            //Get the collection
            ManagementObjectCollection oMC = mySearcher.Get();

            //Collection is > 0
            if (oMC.Count > 0)
            {
                //Init XML Doc
                myXMLDoc = new XmlDocument();

                // An XmlDocument can have only one root element, so with two or more instances a
                // shared ITEM root is needed to hold them; with exactly one, the instance's own
                // element becomes the root.
                if (oMC.Count > 1)
                {
                    //Create the base item "collection"
                    xElItem = myXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    //Append base item to the XML doc
                    myXMLDoc.AppendChild(xElItem);
                    //set the name of the item
                    XMLHelper.XmlSetAttribute(myXMLDoc, xElItem, "name",
                        EInventoryItem_WMIClass.OS.ToString());
                }

                // Numbers the instances from 1 for their name attributes; it is advanced at the
                // end of each pass even when no suffix is used.
                int intCounter = 1;

                // Suffix for the name attribute: it stays empty with a single instance, so that
                // instance is named just OS, and otherwise becomes a space plus the counter,
                // giving OS 1, OS 2 and OS 3 for three instances.
                string strName = "";

                //Create the data for each collection item
                foreach (ManagementObject oReturn in oMC)
                {
                    XmlElement xElCollectionItem = null;
                    // Inside a collection each instance is an ELEMENT child of the shared root;
                    // alone, it is created as ITEM and appended as the document root below.
                    if (xElItem != null)
                    {
                        //Create collection item
                        xElCollectionItem = myXMLDoc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        strName = " " + intCounter.ToString(); // set for the name
                    }
                    else
                    {
                        xElCollectionItem = myXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }

                    //Set the collection item attribute
                    XMLHelper.XmlSetAttribute(myXMLDoc, xElCollectionItem, "name",
                        EInventoryItem_WMIClass.OS.ToString() + strName);

                    // The instance element is attached before any property is read, so an instance
                    // whose properties are all null still appears as an empty element carrying its
                    // name attribute.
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

                    //BootDevice    
                    try
                    {
                        // Each property sits in its own try block: when WMI leaves a property
                        // null, calling ToString on it throws NullReferenceException, which is
                        // caught so that only this child element is omitted and the remaining
                        // properties are still written. The same pattern repeats for each property
                        // below.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "BootDevice",
                            oReturn["BootDevice"].ToString(), "name",
                            "Name of the disk drive from which this OS boots");
                    }
                    catch (NullReferenceException) { }

                    //BuildNumber
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "BuildNumber",
                            oReturn["BuildNumber"].ToString(), "name", "Build number");
                    }
                    catch (NullReferenceException) { }

                    //BuildType
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "BuildType",
                            oReturn["BuildType"].ToString(), "name",
                            "Type of build used for this operating system");
                    }
                    catch (NullReferenceException) { }

                    //Caption
                    try
                    {
                        // Caption, Distributed, Manufacturer, Name, Organization and Status are
                        // written without the descriptive name attribute that the other elements
                        // carry.
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Caption",
                            oReturn["Caption"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //CodeSet
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "CodeSet",
                            oReturn["CodeSet"].ToString(), "name", "Code page value in use");
                    }
                    catch (NullReferenceException) { }

                    //CountryCode
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "CountryCode",
                            oReturn["CountryCode"].ToString(), "name", "Code for the country/region in use");
                    }
                    catch (NullReferenceException) { }

                    //CurrentTimeZone
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "CurrentTimeZone", oReturn["CurrentTimeZone"].ToString(), "name",
                            "Number of minutes the operating system is offset from GMT");
                    }
                    catch (NullReferenceException) { }

                    //Distributed
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Distributed",
                            oReturn["Distributed"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //ForegroundApplicationBoost
                    try
                    {
                        // The value is unboxed straight to byte; a null value throws
                        // NullReferenceException on unboxing and is skipped like the others. The
                        // number is written as the text
                        // WMICodeTranslator.TranslateApplicationBoost returns, not as raw digits.
                        byte bByte = (byte)oReturn["ForegroundApplicationBoost"];

                       XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "ForegroundApplicationBoost", WMICodeTranslator.TranslateApplicationBoost(bByte), "name",
                            "Increase in priority given to the foreground application");
                    }
                    catch (NullReferenceException) { }

                    //FreePhysicalMemory
                    try
                    {
                        // Written as WMI reports it; the kilobyte unit appears only in the
                        // attribute text and no conversion is done here.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "FreePhysicalMemory", oReturn["FreePhysicalMemory"].ToString(), "name",
                            "Physical memory available, kilobytes");
                    }
                    catch (NullReferenceException) { }

                    //FreeVirtualMemory
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "FreeVirtualMemory", oReturn["FreeVirtualMemory"].ToString(), "name",
                            "Virtual memory available, kilobytes");
                    }
                    catch (NullReferenceException) { }

                    //LastBootUpTime
                    try
                    {
                        // The raw WMI date string goes through WMICodeTranslator.TranslateDate
                        // before it is written; a null value fails at ToString before the
                        // translator is called.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "LastBootUpTime", WMICodeTranslator.TranslateDate(oReturn["LastBootUpTime"].ToString()), 
                            "name", "Date/time when the operating system was last booted");
                    }
                    catch (NullReferenceException) { }

                    //LocalDateTime
                    try
                    {
                        // Same translation as LastBootUpTime; because this is the clock at the
                        // moment of the query, two runs produce different documents.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "LocalDateTime", WMICodeTranslator.TranslateDate(oReturn["LocalDateTime"].ToString()), 
                            "name", "Operating system's version of the local date and time of day (valid in the moment of query)");
                    }
                    catch (NullReferenceException) { }

                    //Locale
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem, "Locale",
                            oReturn["Locale"].ToString(), "name", "Language identifier in use");
                    }
                    catch (NullReferenceException) { }

                    //Manufacturer
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Manufacturer",
                            oReturn["Manufacturer"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //MaxNumberOfProcesses
                    try
                    {
                        // Unboxed to uint and formatted with ToString; unboxing a null value
                        // throws NullReferenceException, which the catch treats as a missing
                        // property.
                        uint uintReturn = (uint)oReturn["MaxNumberOfProcesses"];

                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "MaxNumberOfProcesses", uintReturn.ToString(), "name",
                            "Maximum number of processes the operating system can support");
                    }
                    catch (NullReferenceException) { }

                    //Name
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Name",
                            oReturn["Name"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //NumberOfLicensedUsers
                    try
                    {
                        uint uintReturn = (uint)oReturn["NumberOfLicensedUsers"];

                        // A value of 0 is written as the text Unlimited instead of a digit; any
                        // other count, such as 25, is written as 25.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "NumberOfLicensedUsers",
                            uintReturn == 0 ? "Unlimited" : uintReturn.ToString(), "name",
                            "Number of user licenses");  
                    }
                    catch (NullReferenceException) { }

                    //NumberOfProcesses
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "NumberOfProcesses", oReturn["NumberOfProcesses"].ToString(), "name",
                            "Number of processes currently running");
                    }
                    catch (NullReferenceException) { }

                    //NumberOfUsers
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "NumberOfUsers", oReturn["NumberOfUsers"].ToString(), "name",
                            "Current number of user sessions");
                    }
                    catch (NullReferenceException) { }

                    //Organization
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Organization",
                            oReturn["Organization"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //OSLanguage
                    try
                    {
                        // The numeric language code is unboxed to uint and written as whatever
                        // text WMICodeTranslator.TranslateOSLanguage returns for it, not as the
                        // number.
                        uint uintReturn = (uint)oReturn["OSLanguage"];

                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "OSLanguage", WMICodeTranslator.TranslateOSLanguage(uintReturn), "name",
                            "Language version");
                    }
                    catch (NullReferenceException) { }

                    //OSType
                    try
                    {
                        // Unboxed to ushort and translated to text by
                        // WMICodeTranslator.TranslateOSType; a null value throws on unboxing and
                        // the element is skipped.
                        ushort ushReturn = (ushort)oReturn["OSType"];

                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "OSType", WMICodeTranslator.TranslateOSType(ushReturn)
, "name", "Type of operating system");
                    }
                    catch (NullReferenceException) { }

                    //RegisteredUser
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "RegisteredUser", oReturn["RegisteredUser"].ToString(), "name",
                            "Name of the registered user");
                    }
                    catch (NullReferenceException) { }

                    //SerialNumber
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "SerialNumber", oReturn["SerialNumber"].ToString(), "name",
                            "Serial identification number");
                    }
                    catch (NullReferenceException) { }

                    //ServicePackMajorVersion
                    try
                    {
                        // Service pack versions are written as raw numbers with no translation.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "ServicePackMajorVersion", oReturn["ServicePackMajorVersion"].ToString(), "name",
                            "Service pack installed, major version number");
                    }
                    catch (NullReferenceException) { }

                    //ServicePackMinorVersion
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "ServicePackMinorVersion", oReturn["ServicePackMinorVersion"].ToString(), "name",
                            "Service pack installed, minor version number");
                    }
                    catch (NullReferenceException) { }

                    //Status
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(myXMLDoc, xElCollectionItem, "Status",
                            oReturn["Status"].ToString());
                    }
                    catch (NullReferenceException) { }

                    //SystemDevice
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "SystemDevice", oReturn["SystemDevice"].ToString(), "name",
                            "Physical disk partition on which the OS is installed");
                    }
                    catch (NullReferenceException) { }

                    //SystemDirectory
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "SystemDirectory", oReturn["SystemDirectory"].ToString(), "name",
                            "System directory");
                    }
                    catch (NullReferenceException) { }

                    //Version
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "Version", oReturn["Version"].ToString(), "name",
                            "Version number");
                    }
                    catch (NullReferenceException) { }

                    //WindowsDirectory
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "WindowsDirectory", oReturn["WindowsDirectory"].ToString(), "name",
                            "Windows directory");
                    }
                    catch (NullReferenceException) { }

                    //OSProductSuite
                    try
                    {
                        // The OSProductSuite container is created before the value is read, so if
                        // the value is null the unboxing below throws, the catch skips all suite
                        // entries, and an empty OSProductSuite element with its name attribute
                        // remains in the output.
                        XmlElement xElOSSuite =
                        XMLHelper.XmlCreateChildNodeWithAttribute(myXMLDoc, xElCollectionItem,
                            "OSProductSuite", "name", "Installed and licensed system product additions");

                        // OSProductSuite is treated as a bit mask; each of the eight tests below
                        // adds one SuiteN child, with the text installed, for a set bit.
                        uint uintReturn = (uint)oReturn["OSProductSuite"];

                        // For example, a value of 18 (binary 10010) has bits 2 and 16 set, so only
                        // Suite2 Enterprise and Suite5 Terminal Server are written; a value of 0
                        // leaves the container empty.
                        if ((uintReturn & 1) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite1", "installed", "name",
                            "Small Business");
                        }

                        if ((uintReturn & 2) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite2", "installed", "name",
                            "Enterprise");
                        }
 
                        if ((uintReturn & 4) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite3", "installed", "name",
                            "BackOffice");
                        }

                        if ((uintReturn & 8) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite4", "installed", "name",
                            "Communication Server");
                        }

                        if ((uintReturn & 16) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite5", "installed", "name",
                            "Terminal Server");
                        }

                        if ((uintReturn & 32) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite6", "installed", "name",
                            "Small Business (Restricted)");
                        }

                        if ((uintReturn & 64) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite7", "installed", "name",
                            "Embedded NT");
                        }

                        // SuiteN corresponds to bit value 2 to the power N minus 1, so 128 is
                        // Suite8; bits above 128 have no test and add nothing.
                        if ((uintReturn & 128) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(myXMLDoc, xElOSSuite,
                            "Suite8", "installed", "name",
                            "Data Centre");
                        }

                    }
                    catch (NullReferenceException) { }

                    // Incremented once per instance so the next ELEMENT gets the next number; with
                    // a single instance the count is never used.
                    intCounter++;
                }
            }

            //return the XML doc if it exists otherwise null
            return myXMLDoc;
        }
    }
} //End of Namespace
