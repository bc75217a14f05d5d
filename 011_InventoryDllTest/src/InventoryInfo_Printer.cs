using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// Collecting and providing printer inventory information
    /// </summary>
    public class InventoryInfo_Printer : InventoryInfo_Base
    {
        private string _strAvailability = "";
        private string _strDeviceID = "";
        private string _strDriverName = "";
        private string _strName = "";
        private string _strNetwork = "";
        private string _strPortName = "";
        private string _strPrinterStatus = "";
        private string _strPrintProcessor = "";
        private string _strServerName = "";

        private string _strQueued;
        private string _strDirect;
        private string _strDefault;
        private string _strShared;
        private string _strHidden;
        private string _strLocal;
        private string _strEnableDevQ;
        private string _strKeepPrintedJobs;
        private string _strDoCompleteFirst;
        private string _strWorkOffline;
        private string _strEnableBIDI;
        private string _strRawOnly;
        private string _strPublished;

        private string _strCollate = "";
        private string _strColour = "";
        private string _strDitherType = "";
        private string _strDriverVersion = "";
        private string _strDuplex = "";
        private string _strHorizontalResolution = "";
        private string _strVerticalResolution = "";
        private string _strICMIntent = "";
        private string _strICMMethod = "";
        private string _strMediaType = "";
        private string _strOrientation = "";
        private string _strPaperSize = "";
        private string _strScale = "";
        private string _strTTOption = "";


        /// <summary>
        /// Printer's attribute: Availability. Indicates the availability and status of the device.
        /// </summary>
        public string Availability
        {
            get { return _strAvailability; }
        }
        /// <summary>
        /// Printer's attribute: DeviceID. Identifier that the printer uses to identify itself.
        /// </summary>
        public string DeviceID
        {
            get { return _strDeviceID; }
        }
        /// <summary>
        /// Printer's attribute: DriverName. Name of the driver that is used by the printer.
        /// </summary>
        public string DriverName
        {
            get { return _strDriverName; }
        }
        /// <summary>
        /// Printer's attribute: Name of the printer.
        /// </summary>
        public string Name
        {
            get { return _strName; }
        }
        /// <summary>
        /// Printer's attribute: Network. Specifies whether or not this printer is a network printer.
        /// </summary>
        public string Network
        {
            get { return _strNetwork; }
        }
        /// <summary>
        /// Printer's attribute: PortName. Port that is used to transmit data to the printer. 
        /// </summary>
        public string PortName
        {
            get { return _strPortName; }
        }
        /// <summary>
        /// Printer's attribute: PrinterStatus. Status of the printer.
        /// </summary>
        public string PrinterStatus
        {
            get { return _strPrinterStatus; }
        }
        /// <summary>
        /// Printer's attribute: PrintProcessor. Name of the print spooler that handles the print jobs.
        /// </summary>
        public string PrintProcessor
        {
            get { return _strPrintProcessor; }
        }
        /// <summary>
        /// Printer's attribute: ServerName. Name of the server that is controlling this printer.
        /// </summary>
        public string ServerName
        {
            get { return _strServerName; }
        }
        
        /// Specify if "jobs should be queued rather than sent directly to a printing device
        /// if the printer is busy".
        public string Queued
        {
            get { return _strQueued; }
        }

        ///Specify if "jobs should be sent directly to a printing device, and queuing should not occur".
        public string Direct
        {
            get { return _strDirect; }
        }

        /// <summary>
        /// Specify if "this is the default printer".
        /// </summary>
        public string Default
        {
            get { return _strDefault; }
        }

        /// <summary>
        /// Specify if "printer should be available from the network".
        /// </summary>
        public string Shared
        {
            get { return _strShared; }
        }

        /// <summary>
        /// Specify if "printer should be visibled to the user".
        /// </summary>
        public string Hidden
        {
            get { return _strHidden; }
        }

        /// <summary>
        /// Specify if "printer is directly connected to the local print server".
        /// </summary>
        public string Local
        {
            get { return _strLocal; }
        }

        /// <summary>
        /// Specify if "printer should print from a developer mode spool file".
        /// </summary>
        public string EnableDevQ
        {
            get { return _strEnableDevQ; }
        }

        /// <summary>
        /// Specify if "printer should keep documents after they are printed".
        /// </summary>
        public string KeepPrintedJobs
        {
            get { return _strKeepPrintedJobs; }
        }

        /// <summary>
        /// Specify if "printer should begin printing only after a spooled document has finished spooling".
        /// </summary>
        public string DoCompleteFirst
        {
            get { return _strDoCompleteFirst; }
        }

        /// <summary>
        /// Specify if "printer is in offline mode".
        /// </summary>
        public string WorkOffline
        {
            get { return _strWorkOffline; }
        }

        /// <summary>
        /// Specify if "printer should communicate directly with the printer to resolve configuration differences".
        /// </summary>
        public string EnableBIDI
        {
            get { return _strEnableBIDI; }
        }

        /// <summary>
        /// Specify if "printer is a raw printer (does not require driver)".
        /// </summary>
        public string RawOnly
        {
            get { return _strRawOnly; }
        }

        /// <summary>
        /// Specify if "printer is published on the network".
        /// </summary>
        public string Published
        {
            get { return _strPublished; }
        }

        /// <summary>
        /// Print configuration's attribute: Specify if "pages that are printed should be collated".
        /// Collate is usually associated with a multiple-document print job whose number of copies
        /// is greater than 1.
        /// </summary>
        public string Collate
        {
            get { return _strCollate; }
        }

        /// <summary>
        /// Print configuration's attribute: Color mode. Currently monochrome or color printing are allowed.
        /// </summary>
        public string Colour
        {
            get { return _strColour; }
        }

        /// <summary>
        /// Print configuration's attribute: DitherType. Dither type of the printer. 
        /// Dither is the irregular patterns of dots used to create the illusion of varying shades of gray and color 
        /// when printing images and the background of documents. 
        /// This enumeration cannot be used when creating or setting a printer. 
        /// You must use a platform-specific print schema to specify dither algorithm for a printer.
        /// </summary>
        public string DitherType
        {
            get { return _strDitherType; }
        }

        /// <summary>
        /// Print configuration's attribute: Version number of the printer driver that is used.
        /// </summary>
        public string DriverVersion
        {
            get { return _strDriverVersion; }
        }

        /// <summary>
        /// Print configuration's attribute: Specify if "printed pages should be duplexed. 
        /// Printing is performed on both sides of the page instead of only one". 
        /// Usually, this means printing on the page as is done normally (commonly called portrait orientation) 
        /// as well as on the back side of the page but with the page rotated 180 degrees (commonly called landscape orientation). 
        /// In this case, the page would be printed back-to-front and head-to-head.
        /// </summary>
        public string Duplex
        {
            get { return _strDuplex; }
        }

        /// <summary>
        /// Print configuration's attribute: Print resolution along the X (width) axis, in dots per inch (DPI).
        /// </summary>
        public string HorizontalResolution
        {
            get { return _strHorizontalResolution; }
        }

        /// <summary>
        /// Print configuration's attribute: Print resolution along the Y (height) axis, in dots per inch (DPI).
        /// </summary>
        public string VerticalResolution
        {
            get { return _strVerticalResolution; }
        }

        /// <summary>
        /// Print configuration's attribute: ICMIntent. Color matching method used by Image Color Management system.
        /// </summary>
        public string ICMIntent
        {
            get { return _strICMIntent; }
        }

        /// <summary>
        /// Print configuration's attribute: ICMMethod. How ICM is handled. 
        /// For a non-ICM application, ICM is handled either by the operating system or by the printer. 
        /// For an ICM application, Windows 2000/XP/Vista does color correction.
        /// </summary>
        public string ICMMethod
        {
            get { return _strICMMethod; }
        }

        /// <summary>
        /// Print configuration's attribute: Type of media being printed on.
        /// </summary>
        public string MediaType
        {
            get { return _strMediaType; }
        }

        /// <summary>
        /// Print configuration's attribute: Printing orientation of paper.
        /// </summary>
        public string Orientation
        {
            get { return _strOrientation; }
        }

        /// <summary>
        /// Print configuration's attribute: PaperSize. Name of the size of the paper.
        /// 
        /// The grouping name allowed for the form is one of the following: 
        /// PAPER, ENVELOPE, ENVMANUAL, PAPERMANUAL.
        /// This corresponds to the Windows form database grouping names. 
        /// Name can also be a user-defined form name as specified in the GDI forms database. 
        /// For more information, see the AddForm, SetForm, and DeleteForm functions in the SDK documentation. 
        /// If unspecified, the value will be NULL (0).
        /// </summary>
        public string PaperSize
        {
            get { return _strPaperSize; }
        }

        /// <summary>
        /// Print configuration's attribute: Scale. Factor by which the printed output is to be scaled. 
        /// The apparent page size is scaled from the physical page size by this factor. 
        /// For example a letter-sized page with a scale value of 50 would result in output that would fit on a A4-sized page. 
        /// </summary>
        public string Scale
        {
            get { return _strScale; }
        }

        /// <summary>
        /// Print configuration's attribute: TrueTypeOption. How TrueType fonts should be printed. 
        /// </summary>
        public string TrueTypeOption
        {
            get { return _strTTOption; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public InventoryInfo_Printer()
        {
        }

        /// <summary>
        /// Destructor
        /// </summary>
        ~InventoryInfo_Printer()
        {
        }

        /// <summary>
        /// Set value of specified property. 
        /// </summary>
        /// <param name="s"></param>
        /// <param name="val"></param>
        public override void SetSingleInfo(string s, string val)
        {
            // The key is upper-cased before matching; keys that match no branch are ignored
            // silently. The flag fields from Attributes start as null instead of "", so a flag
            // that was never loaded reads back as null.
            s = s.ToUpper();
            if (s == EInventoryItem_PRINTER.AVAILABILITY.ToString())
            {
                _strAvailability = val;
            }

            if (s == EInventoryItem_PRINTER.DEVICEID.ToString())
            {
                _strDeviceID = val;
            }

            if (s == EInventoryItem_PRINTER.DRIVERNAME.ToString())
            {
                _strDriverName = val;
            }

            if (s == EInventoryItem_PRINTER.NAME.ToString())
            {
                _strName = val;
            }

            if (s == EInventoryItem_PRINTER.NETWORK.ToString())
            {
                _strNetwork = val;
            }

            if (s == EInventoryItem_PRINTER.PORTNAME.ToString())
            {
                _strPortName = val;
            }

            if (s == EInventoryItem_PRINTER.PRINTERSTATUS.ToString())
            {
                _strPrinterStatus = val;
            }

            if (s == EInventoryItem_PRINTER.PRINTPROCESSOR.ToString())
            {
                _strPrintProcessor = val;
            }

            if (s == EInventoryItem_PRINTER.SERVERNAME.ToString())
            {
                _strServerName = val;
            }

            if (s == EInventoryItem_PRINTER.QUEUED.ToString())
            {
                _strQueued = val;
            }

            // The enum names for the flags differ from the property names, so Direct loads from
            // SENTDIRECT and Default from DEFAULTPRINTER.
            if (s == EInventoryItem_PRINTER.SENTDIRECT.ToString())
            {
                _strDirect = val;
            }

            if (s == EInventoryItem_PRINTER.DEFAULTPRINTER.ToString())
            {
                _strDefault = val;
            }

            if (s == EInventoryItem_PRINTER.SHARED.ToString())
            {
                _strShared = val;
            }

            if (s == EInventoryItem_PRINTER.HIDDEN.ToString())
            {
                _strHidden = val;
            }

            if (s == EInventoryItem_PRINTER.LOCAL.ToString())
            {
                _strLocal = val;
            }

            if (s == EInventoryItem_PRINTER.ENABLEDEVQ.ToString())
            {
                _strEnableDevQ = val;
            }

            if (s == EInventoryItem_PRINTER.KEEPPRINTEDJOBS.ToString())
            {
                _strKeepPrintedJobs = val;
            }

            if (s == EInventoryItem_PRINTER.DOCOMPLETEFIRST.ToString())
            {
                _strDoCompleteFirst = val;
            }

            if (s == EInventoryItem_PRINTER.WORKOFFLINE.ToString())
            {
                _strWorkOffline = val;
            }

            if (s == EInventoryItem_PRINTER.ENABLEBIDI.ToString())
            {
                _strEnableBIDI = val;
            }

            if (s == EInventoryItem_PRINTER.RAWONLY.ToString())
            {
                _strRawOnly = val;
            }

            if (s == EInventoryItem_PRINTER.PUBLISHED.ToString())
            {
                _strPublished = val;
            }

            if (s == EInventoryItem_PRINTER.COLLATE.ToString())
            {
                _strCollate = val;
            }

            if (s == EInventoryItem_PRINTER.COLOUR.ToString())
            {
                _strColour = val;
            }

            if (s == EInventoryItem_PRINTER.DRIVERVERSION.ToString())
            {
                _strDriverVersion = val;
            }

            if (s == EInventoryItem_PRINTER.DUPLEX.ToString())
            {
                _strDuplex = val;
            }

            if (s == EInventoryItem_PRINTER.HORIZONTALRESOLUTION.ToString())
            {
                _strHorizontalResolution = val;
            }

            if (s == EInventoryItem_PRINTER.VERTICALRESOLUTION.ToString())
            {
                _strVerticalResolution = val;
            }

            if (s == EInventoryItem_PRINTER.ICMINTENT.ToString())
            {
                _strICMIntent = val;
            }

            if (s == EInventoryItem_PRINTER.ICMMETHOD.ToString())
            {
                _strICMMethod = val;
            }

            if (s == EInventoryItem_PRINTER.MEDIATYPE.ToString())
            {
                _strMediaType = val;
            }

            if (s == EInventoryItem_PRINTER.ORIENTATION.ToString())
            {
                _strOrientation = val;
            }

            if (s == EInventoryItem_PRINTER.PAPERSIZE.ToString())
            {
                _strPaperSize = val;
            }

            if (s == EInventoryItem_PRINTER.SCALE.ToString())
            {
                _strScale = val;
            }

            if (s == EInventoryItem_PRINTER.TRUETYPEOPTION.ToString() || s == "TTOPTION")
            {
                _strTTOption = val;
            }
        }

        /// <summary>
        /// Compile printer's information
        /// </summary>
        /// <returns></returns>
        public override XmlDocument CollectInfo()
        {
            // Each call runs a fresh query through _OMS; with no printers the method returns null
            // instead of an empty document.
            ObjectQuery wmiQuery = new ObjectQuery("select * from Win32_Printer");
            ManagementObjectSearcher mngtSearcher = new ManagementObjectSearcher(_OMS, wmiQuery);

            XmlDocument outXMLDoc = null;
            XmlElement itemElem = null;

            ManagementObjectCollection moc = mngtSearcher.Get();
            if (moc.Count > 0)
            {
                outXMLDoc = new XmlDocument();

                // More than one printer means a wrapper element becomes the single document root,
                // with one child element per printer; a single printer's element is itself the
                // root.
                if (moc.Count > 1)
                {
                    itemElem = outXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    outXMLDoc.AppendChild(itemElem);
                    XMLHelper.XmlSetAttribute(outXMLDoc, itemElem, "name", EInventoryItem_WMIClass.PRINTER.ToString());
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
                        // The suffix is applied only when a wrapper exists, so a lone printer is
                        // named just by its class name; the second of two printers is named with "
                        // 2" appended.
                        name = " " + idx;
                    }
                    else
                    {
                        _rootElem = outXMLDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    }
                    XMLHelper.XmlSetAttribute(outXMLDoc, _rootElem, "name", EInventoryItem_WMIClass.PRINTER.ToString() + name);

                    if (itemElem != null)
                    {
                        itemElem.AppendChild(_rootElem);
                    }
                    else
                    {
                        outXMLDoc.AppendChild(_rootElem);
                    }

                    // Each property is read in its own try block, so a null value drops only that
                    // element; other exception types are not caught by these blocks.
                    try
                    {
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
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "DriverName", mo["DriverName"].ToString(), "name", "Driver name");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, "Name", mo["Name"].ToString());
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "Network", mo["Network"].ToString(), "name", "Is network printer?");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "PortName", mo["PortName"].ToString(), "name", "Port that is used to transmit data to a printer");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        // PrinterStatus is unboxed as UInt16, and Attributes below as UInt32; the
                        // cast must match the boxed type or it throws InvalidCastException, which
                        // these catch blocks do not handle.
                        UInt16 PrinterStatus = (UInt16)mo["PrinterStatus"];
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "PrinterStatus", WMICodeTranslator.TranslatePrinterStatus(PrinterStatus), "name", "Status of printer");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "PrintProcessor", mo["PrintProcessor"].ToString(), "name", "Name of the print spooler that handles print jobs");
                    }
                    catch (NullReferenceException) { }

                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "ServerName", mo["ServerName"].ToString(), "name", "Name of the server that controls the printer");
                    }
                    catch (NullReferenceException) { }

                    // Each set bit of the Attributes bitmask becomes a child element with the text
                    // "True"; a clear bit writes no element at all, so absence means false. Bit 16
                    // is not tested, so nothing is written for it.
                    try
                    {
                        // If Attributes is null, the unboxing throws and no flag element is
                        // written for this printer.
                        uint uAttrib = (UInt32)mo["Attributes"];
                        // Every test masks a single bit, so the flags are independent; for example
                        // a value of 12 (8 + 4) writes both the DEFAULTPRINTER and SHARED
                        // elements.
                        if ((uAttrib & 1) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.QUEUED.ToString(), "True");
                        }
                        if ((uAttrib & 2) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.SENTDIRECT.ToString(), "True");
                        }
                        if ((uAttrib & 4) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.DEFAULTPRINTER.ToString(), "True");
                        }
                        if ((uAttrib & 8) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.SHARED.ToString(), "True");
                        }
                        if ((uAttrib & 32) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.HIDDEN.ToString(), "True");
                        }
                        if ((uAttrib & 64) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.LOCAL.ToString(), "True");
                        }
                        if ((uAttrib & 128) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.ENABLEDEVQ.ToString(), "True");
                        }
                        if ((uAttrib & 256) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.KEEPPRINTEDJOBS.ToString(), "True");
                        }
                        if ((uAttrib & 512) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.DOCOMPLETEFIRST.ToString(), "True");
                        }
                        if ((uAttrib & 1024) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.WORKOFFLINE.ToString(), "True");
                        }
                        if ((uAttrib & 2048) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.ENABLEBIDI.ToString(), "True");
                        }
                        if ((uAttrib & 4096) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.RAWONLY.ToString(), "True");
                        }
                        if ((uAttrib & 8192) > 0)
                        {
                            XMLHelper.XmlCreateChildTextNode(outXMLDoc, _rootElem, EInventoryItem_PRINTER.PUBLISHED.ToString(), "True");
                        }
                    }
                    catch (NullReferenceException) { }

                    // The configuration lookup runs one extra WMI query per printer; its try block
                    // catches every exception, so a failed query or a cast failure inside it only
                    // drops the configuration elements.
                    try
                    {
                        // Backslashes are doubled first and then single quotes escaped, so the
                        // name can be placed in the quoted WQL string literal. Reversing the order
                        // would double the backslashes that the quote escaping adds. A name like
                        // a\b'c becomes a\\b\'c.
                        string printerName = mo["Name"].ToString().Replace("\\", "\\\\").Replace("'", "\\'");
                        ObjectQuery wmiSub = new ObjectQuery("select * from Win32_PrinterConfiguration where Name='" + printerName + "'");
                        ManagementObjectSearcher mngtSubSearcher = new ManagementObjectSearcher(_OMS, wmiSub);
                        ManagementObjectCollection mocsub = mngtSubSearcher.Get();

                        if (mocsub != null)
                        {
                            // Each configuration object found appends its own set of elements to
                            // the same printer element, so multiple matches would produce repeated
                            // element names.
                            foreach (ManagementObject mosub in mocsub)
                            {
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "Collate", mosub["Collate"].ToString(), "name", "Pages that are printed should be collated");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    // The configuration codes are unboxed as UInt32 and turned
                                    // into text by WMICodeTranslator; a different boxed type
                                    // throws InvalidCastException, which is caught only by the
                                    // outer catch-all and ends this printer's configuration
                                    // output.
                                    UInt32 Color = (UInt32)mosub["Color"];
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "Colour", WMICodeTranslator.TranslatePrintColour(Color), "name", "Colour mode");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    UInt32 DitherType = (UInt32)mosub["DitherType"];
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "DitherType", WMICodeTranslator.TranslateDitherType(DitherType), "name", "Dither type of the printer");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "DriverVersion", mosub["DriverVersion"].ToString(), "name", "Version number of the printer driver");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "Duplex", mosub["Duplex"].ToString(), "name", "Printing is done on both sides");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "HorizontalResolution", mosub["HorizontalResolution"].ToString(), "name", "Print resolution along the X axis (width), dots per inch");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "VerticalResolution", mosub["VerticalResolution"].ToString(), "name", "Print resolution along the Y axis (width), dots per inch");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    UInt32 ICMIntent = (UInt32)mosub["ICMIntent"];
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "ICMIntent", WMICodeTranslator.TranslatePrintIcmIntent(ICMIntent), "name", "Color matching method");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    UInt32 ICMMethod = (UInt32)mosub["ICMMethod"];
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "ICMMethod", WMICodeTranslator.TranslatePrintIcmMethod(ICMMethod), "name", "How ICM is handled");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    UInt32 MediaType = (UInt32)mosub["MediaType"];
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "MediaType", WMICodeTranslator.TranslatePrintMediaType(MediaType), "name", "Type of media being printed on");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    UInt32 Orientation = (UInt32)mosub["Orientation"];
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "Orientation", WMICodeTranslator.TranslatePrintOrientation(Orientation), "name", "Printing orientation of the paper");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "PaperSize", mosub["PaperSize"].ToString(), "name", "Size of the paper");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "Scale", mosub["Scale"].ToString(), "name", "Factor by which the printed output is to be scaled, %");
                                }
                                catch (NullReferenceException) { }

                                try
                                {
                                    UInt32 TTOption = (UInt32)mosub["TTOption"];
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(outXMLDoc, _rootElem, "TTOption", WMICodeTranslator.TranslatePrintTrueTypeOption(TTOption), "name", "How TrueType(r) fonts should be printed");
                                }
                                catch (NullReferenceException) { }
                            }
                        }
                    }
                    catch (Exception) { }
                    idx++;
                }
            }
            return outXMLDoc;
        }
    }
}
