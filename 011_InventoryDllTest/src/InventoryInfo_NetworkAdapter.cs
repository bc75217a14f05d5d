/*
 * Gathers network adapter inventory from WMI into an XmlDocument, and also holds one adapter's
 * settings as strings that are filled one key at a time. CollectInfo queries Win32_NetworkAdapter
 * over the scope _OMS. For each adapter it runs a second query on
 * Win32_NetworkAdapterConfiguration with the same Index, and writes the properties of both as
 * child elements of one XML element per adapter. SetSingleInfo works apart from that path: it
 * upper-cases a key and stores the value in one of the private string fields behind the read-only
 * properties. CollectInfo never fills those fields, and SetSingleInfo never reads the XML.
 */
using System;
using System.Xml;
using System.Management;

namespace InventoryDllTest
{
    /// <summary>
    /// Overrides SetSingleInfo and CollectInfo from InventoryInfo_Base; _OMS, used below as the WMI
    /// scope for both queries, is not declared in this class.
    /// </summary>
    public class InventoryInfo_NetworkAdapter : InventoryInfo_Base
    {
        /// <summary>
        /// Every backing field starts as the empty string, so each property returns "" until
        /// SetSingleInfo assigns a matching key; _strIPAddress and _strIPSubnet also use "" to mean
        /// that no value has been stored yet.
        /// </summary>
        private string _strType = "";
        public string Type { get { return _strType; } }
        
        private string _strAvailability = "";
        public string Availability { get { return _strAvailability; } }
         
        private string _strCaption = "";
        public string Caption { get { return _strCaption; } }
        
        private string _strDatabasePath = "";
        public string DatabasePath { get { return _strDatabasePath; } }
        
        /// <summary>
        /// Holds a single string, whereas CollectInfo writes gateways as a group with one child per
        /// entry; SetSingleInfo stores whatever string it is given for this key.
        /// </summary>
        private string _strDefIPGateways = "";
        public string DefaultIPGateways { get { return _strDefIPGateways; } }
        
        private string _strDesc = "";
        public string Description { get { return _strDesc; } }
        
        private string _strDHCPEnabled = "";
        public string DHCPEnabled { get { return _strDHCPEnabled; } }
        
        private string _strDHCPLeaseExpires = "";
        public string DHCPLeaseExpires { get { return _strDHCPLeaseExpires; } }
        
        private string _strDHCPLeaseObtained = "";
        public string DHCPLeaseObtained { get { return _strDHCPLeaseObtained; } }
        
        private string _strDHCPServer = "";
        public string DHCPServer { get { return _strDHCPServer; } }
        
        private string _strDNSDomain = "";
        public string DNSDomain { get { return _strDNSDomain; } }
        
        private string _strDNSEnabledForWINSResolution = "";
        public string DNSEnabledForWINSResolution { get { return _strDNSEnabledForWINSResolution; } }
        
        private string _strDNSHostName = "";
        public string DNSHostName { get { return _strDNSHostName; } }
        
        private string _strIPEnabled = "";
        public string IPEnabled { get { return _strIPEnabled; } }       
        
        private string _strIPFilterEn = "";
        public string IPFilterSecurityEnabled { get { return _strIPFilterEn; } }
        
        private string _strIPPortEn = "";
        public string IPPortSecurityEnabled { get { return _strIPPortEn; } }
        
        private string _strUseZero = "";
        public string IPUseZeroBroadcast { get { return _strUseZero; } }
        
        private string _strIPX = "";
        public string IPXEnabled { get { return _strIPX; } }
        
        private string _strServName = "";
        public string ServiceName { get { return _strServName; } }
        
        private string _strTcpipNetbiosOpt = "";
        public string TcpipNetbiosOptions { get { return _strTcpipNetbiosOpt; } }
        
        private string _strTcpNumCon = "";
        public string TcpNumberOfConnections { get { return _strTcpNumCon; } }
        
        private string _strWINSEnableLMHostsLookup = "";
        public string WINSEnableLMHostsLookup { get { return _strWINSEnableLMHostsLookup; } }
        
        private string _strWINSPrimServ = "";
        public string WINSPrimaryServer { get { return _strWINSPrimServ; } }
        
        private string _strWINSSecServ = "";
        public string WINSSecondaryServer { get { return _strWINSSecServ; } }
        
        /// <summary>
        /// Keeps only the first value SetSingleInfo receives for IPADDRESS or IPADDRESSES; while
        /// this field is non-empty, later values for those keys are ignored.
        /// </summary>
        private string _strIPAddress = "";
        public string IPAddress { get { return _strIPAddress; } }
        
        /// <summary>
        /// Keeps only the first value received for IPSUBNET or IPSUBNETMASKS, with the same
        /// first-value-wins rule as _strIPAddress.
        /// </summary>
        private string _strIPSubnet = "";
        public string IPSubnet { get { return _strIPSubnet; } }
        
        private string _strDevID = "";
        public string DeviceID { get { return _strDevID; } }
        
        private string _strMACAddress = "";
        public string MACAddress { get { return _strMACAddress; } }
        
        private string _strMan = "";
        public string Manufacturer { get { return _strMan; } }
        
        private string _strMaxSpeed = "";
        public string MaxSpeed { get { return _strMaxSpeed; } }
        
        private string _strName = "";
        public string Name { get { return _strName; } }
        
        private string _strNetConID = "";
        public string NetConnectionID { get { return _strNetConID; } }
        
        private string _strNetConStat = "";
        public string NetConnectionStatus { get { return _strNetConStat; } }
        
        private string _strSpeed = "";
        public string Speed { get { return _strSpeed; } }
        
        private string _strStatus = "";
        public string Status { get { return _strStatus; } }

        /// <summary>
        /// Leaves every field at its empty-string initial value; nothing is queried or stored until
        /// SetSingleInfo or CollectInfo is called.
        /// </summary>
        public InventoryInfo_NetworkAdapter()
        {
        }

        /// <summary>
        /// Finalizer with an empty body; it releases nothing and changes no state.
        /// </summary>
        ~InventoryInfo_NetworkAdapter()
        {
        }

        //Sets single data to variable
        public override void SetSingleInfo(string s, string val)
        {   
            // Upper-cases the key once, so a key in any letter case can match: 'MacAddress'
            // becomes 'MACADDRESS' and equals the ToString of
            // EInventoryItem_NETWORKADAPTER.MACADDRESS. Only upper-case enum member names and
            // literals can ever match. A null key throws NullReferenceException here, before any
            // field changes.
            s=s.ToUpper();
            
            // The checks are separate ifs, not else-if, so every key is tested against every
            // branch. A key that matches none leaves all fields as they were, and no error is
            // raised. Values are stored exactly as passed, with no trimming, parsing or null
            // check.
            if (s == EInventoryItem_NETWORKADAPTER.AVAILABILITY.ToString())
            {
                _strAvailability = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.CAPTION.ToString())
            {
                _strCaption = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DATABASEPATH.ToString())
            {
                _strDatabasePath = val;
            }

            // Accepts the enum name DEFAULTGATEWAY or the literal DEFAULTIPGATEWAYS, which is the
            // DefaultIPGateways element name that CollectInfo writes, upper-cased. The other
            // literal alternatives below follow the same pattern, for example ADAPTERTYPE,
            // NETCONNECTIONID and TCPNUMCONNECTIONS.
            if (s == EInventoryItem_NETWORKADAPTER.DEFAULTGATEWAY.ToString() || s == "DEFAULTIPGATEWAYS")
            {
                _strDefIPGateways = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DESCRIPTION.ToString())
            {
                _strDesc = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DEVICEID.ToString())
            {
                _strDevID = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DHCPENABLED.ToString())
            {
                _strDHCPEnabled = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DHCPLEASEEXPIRES.ToString())
            {
                _strDHCPLeaseExpires = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DHCPLEASEOBTAINED.ToString())
            {
                _strDHCPLeaseObtained = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DHCPSERVER.ToString())
            {
                _strDHCPServer = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DNSDOMAIN.ToString())
            {
                _strDNSDomain = val;
            }
            
            if (s == EInventoryItem_NETWORKADAPTER.DNSENABLEDFORWINSRESOLUTION.ToString())
            {
                _strDNSEnabledForWINSResolution = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.DNSHOSTNAME.ToString())
            {
                _strDNSHostName = val;
            }

            // Both IPADDRESS and the element-name form IPADDRESSES land here.
            if (s == EInventoryItem_NETWORKADAPTER.IPADDRESS.ToString() || s == "IPADDRESSES")
            {
                // First value wins. For example, calls with 'A' and then 'B' leave IPAddress as
                // 'A'. An empty first value keeps the field open for the next call.
                if (_strIPAddress == "")
                {
                    _strIPAddress = val;
                }
               
            }

            if (s == EInventoryItem_NETWORKADAPTER.IPENABLED.ToString())
            {
                _strIPEnabled = val;
            }
            
            if (s == EInventoryItem_NETWORKADAPTER.IPFILTERENABLED.ToString() || s == "IPFILTERSECURITYENABLED")
            {
                _strIPFilterEn = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.IPPORTENABLED.ToString() || s == "IPPORTSECURITYENABLED")
            {
                _strIPPortEn = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.IPSUBNET.ToString() || s == "IPSUBNETMASKS")
            {
                // Same first-value-wins rule as the IP address: a second IPSUBNET or IPSUBNETMASKS
                // value is dropped while a mask is already stored.
                if (_strIPSubnet == "")
                {
                    _strIPSubnet = val;
                }
                
            }

            if (s == EInventoryItem_NETWORKADAPTER.IPXENABLED.ToString())
            {
                _strIPX = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.MACADDRESS.ToString())
            {
                _strMACAddress = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.MANUFACTURER.ToString())
            {
                _strMan = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.MAXSPEED.ToString())
            {
                _strMaxSpeed = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.NAME.ToString())
            {
                _strName = val;
            }

            // Accepts the short enum name NETCONID or the full element name NETCONNECTIONID; both
            // set the NetConnectionID property.
            if (s == EInventoryItem_NETWORKADAPTER.NETCONID.ToString() || s == "NETCONNECTIONID")
            {
                _strNetConID = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.NETCONSTATUS.ToString() || s == "NETCONNECTIONSTATUS")
            {
                _strNetConStat = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.SERVICENAME.ToString())
            {
                _strServName = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.SPEED.ToString())
            {
                _strSpeed = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.STATUS.ToString())
            {
                _strStatus = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.TCPIPNETBIOSOPTION.ToString() || s == "TCPIPNETBIOSOPTIONS")
            {
                _strTcpipNetbiosOpt = val;
            }

            // TCPNUMCONNECTIONS is the element name CollectInfo writes for the WMI property
            // TcpNumConnections; either spelling sets TcpNumberOfConnections.
            if (s == EInventoryItem_NETWORKADAPTER.TCPNUMBEROFCONNECTIONS.ToString() || s == "TCPNUMCONNECTIONS")
            {
                _strTcpNumCon = val;
            }
            
            // The enum name TYPE and the element name ADAPTERTYPE both fill the property exposed
            // as Type.
            if (s == EInventoryItem_NETWORKADAPTER.TYPE.ToString() || s == "ADAPTERTYPE")
            {
                _strType = val;
            }

            // The enum name USEZEROCONFIGURATION and the literal IPUSEZEROBROADCAST both store
            // into _strUseZero, which is read back through IPUseZeroBroadcast.
            if (s == EInventoryItem_NETWORKADAPTER.USEZEROCONFIGURATION.ToString() || s == "IPUSEZEROBROADCAST")
            {
                _strUseZero = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.WINSENABLELMHOSTLOOKUP.ToString() || s == "WINSENABLELMHOSTSLOOKUP")
            {
                _strWINSEnableLMHostsLookup = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.WINSPRIMARYSERVER.ToString())
            {
                _strWINSPrimServ = val;
            }

            if (s == EInventoryItem_NETWORKADAPTER.WINSSECONDARYSERVER.ToString())
            {
                _strWINSSecServ = val;
            }
            
        }

        //Collects all the info from WMI  
        public override XmlDocument CollectInfo()
        {
            // Stays null unless the adapter query returns at least one object. The method
            // therefore returns null both when there are no adapters and when an exception is
            // thrown before the document is created.
            XmlDocument _xmlinventory = null;
            XmlElement _xmlmainelem = null;
            
            // The outer catch swallows every exception type. Whatever was already appended to
            // _xmlinventory before a throw is still returned, so a failure part-way through yields
            // a partial document, not an error.
            try
            {
                //WMI Query Definitions
                //NETWORKADAPTER
                ObjectQuery _queryOQMain = new ObjectQuery("select * from Win32_NetworkAdapter");
                // The same _OMS scope is reused further down for each adapter's configuration
                // query, so both queries run against the same WMI scope.
                ManagementObjectSearcher _searcherMain = new ManagementObjectSearcher(_OMS,_queryOQMain);

                //Querytosearch the object...
                ManagementObjectCollection _mgmtoCol = _searcherMain.Get();

                //initiating vital object for saving values....
                if (_mgmtoCol.Count > 0)
                {
                    // Created only when at least one adapter was found; this is the document every
                    // element below belongs to.
                    _xmlinventory = new XmlDocument();

                    //adding main element in case more than one line..
                    //else don't add
                    if (_mgmtoCol.Count > 1)
                    {
                        // XmlDocument accepts only one document element. With two or more
                        // adapters, a wrapper ITEM named NETWORKADAPTER becomes the root, and each
                        // adapter goes under it as an ELEMENT. With exactly one adapter, that
                        // adapter's own ITEM is the root.
                        _xmlmainelem = _xmlinventory.CreateElement(EInventoryItem_Main.ITEM.ToString());
                        _xmlinventory.AppendChild(_xmlmainelem);
                        XMLHelper.XmlSetAttribute(_xmlinventory, _xmlmainelem, "name", EInventoryItem_WMIClass.NETWORKADAPTER.ToString());

                    }

                    //read from the collection..
                    int _counter = 1;
                    // _strcounter stays empty when there is no wrapper, so a lone adapter is named
                    // just NETWORKADAPTER. With a wrapper it is set to ' 1', ' 2' and so on, so
                    // the third adapter is named 'NETWORKADAPTER 3'.
                    string _strcounter = "";
                    foreach (ManagementObject _mgmtoMain in _mgmtoCol)
                    {                       
                        XmlElement _xmlelem = null;

                        //choosing main or element
                        if (_xmlmainelem != null)
                        {
                            _xmlelem = _xmlinventory.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                            // _counter is raised only at the end of each iteration, so the first
                            // adapter gets ' 1'.
                            _strcounter = " " + _counter.ToString();
                        }
                        else
                        {
                            // Without a wrapper, this ITEM element becomes the document root.
                            _xmlelem = _xmlinventory.CreateElement(EInventoryItem_Main.ITEM.ToString());
                        }
                        
                        XMLHelper.XmlSetAttribute(_xmlinventory, _xmlelem, "name", EInventoryItem_WMIClass.NETWORKADAPTER.ToString() + _strcounter);
                        
                        if (_xmlmainelem != null)
                        {
                            _xmlmainelem.AppendChild(_xmlelem);
                        }
                        else
                        {
                            // Reached only when there is no wrapper, which means exactly one
                            // adapter, so this appends the single document element.
                            _xmlinventory.AppendChild(_xmlelem);
                        }

                        //AdapterType
                        try
                        {
                            // Each property sits in its own try that catches
                            // NullReferenceException. A WMI property with a null value makes
                            // ToString throw, so that element is left out while the remaining
                            // properties are still written.
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "AdapterType", _mgmtoMain["AdapterType"].ToString(),"name","Adapter type");
                        }
                        catch (NullReferenceException) { }

                        //Availability
                        try
                        {
                            // Unboxing a null Availability to UInt16 throws
                            // NullReferenceException, which skips the element. A non-null code is
                            // written as the text returned by
                            // WMICodeTranslator.TranslateAvailability, not as the raw number.
                            UInt16 _intAvail = (UInt16)_mgmtoMain["Availability"];
                            XMLHelper.XmlCreateChildTextNode(_xmlinventory, _xmlelem, "Availability", WMICodeTranslator.TranslateAvailability(_intAvail));
                        }
                        catch (NullReferenceException) { }
                        
                        //Caption
                        try
                        {
                            XMLHelper.XmlCreateChildTextNode(_xmlinventory, _xmlelem, "Caption", _mgmtoMain["Caption"].ToString());
                        }
                        catch (NullReferenceException) { }
                        
                        //NETWORKADAPTERCONFIG
                        string strWql = "select * from Win32_NetworkAdapterConfiguration where Index=";
                        // Index ties the adapter to its configuration row: for an adapter with
                        // Index 7, the query becomes '...where Index=7'. This line has no try of
                        // its own, so a null Index throws straight to the outer catch and ends
                        // collection for all remaining adapters.
                        strWql += _mgmtoMain["Index"].ToString(); //adding the index to make it unique
                        ObjectQuery queryOQConfig = new ObjectQuery(strWql);
                        ManagementObjectSearcher searcherOQConfig = new ManagementObjectSearcher(_OMS, queryOQConfig);
                        ManagementObjectCollection collectionOQConfig = searcherOQConfig.Get();

                        // Every configuration object the query returns appends its elements to the
                        // same adapter element, after Caption and before DeviceID. When nothing
                        // matches, the adapter simply has no configuration elements.
                        foreach (ManagementObject _mgmtoConfig in collectionOQConfig)
                        {
                            // This try catches only NullReferenceException, which the inner blocks
                            // already handle. Any other exception raised here, such as a
                            // ManagementException for a property name WMI does not know, reaches
                            // the outer catch.
                            try
                            {
                                //DatabasePath
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DatabasePath", _mgmtoConfig["DatabasePath"].ToString(),"name","Path to standard Internet database files");
                                }
                                catch (NullReferenceException) { }

                                //DefIPGateways
                                try
                                {
                                    // Casting a null property to string[] gives null, so GetLength
                                    // throws NullReferenceException and no group is written. This
                                    // is the only block that also catches ManagementException.
                                    string[] _arrGateways = (string[])_mgmtoConfig["DefaultIPGateways"];
                                        if (_arrGateways.GetLength(0) > 0)
                                        {
                                            // Two gateways produce a DefaultIPGateways group
                                            // holding DefaultIPGateway_1 and DefaultIPGateway_2;
                                            // an empty array writes no group at all.
                                            XmlElement _xmlgroupchild = XMLHelper.XmlCreateChildNodeWithAttribute(_xmlinventory, _xmlelem, "DefaultIPGateways","name","Default IP gateways");
                                            int _countGW = 1;
                                            foreach (string _strVal in _arrGateways)
                                            {
                                                XMLHelper.XmlCreateChildTextNode(_xmlinventory, _xmlgroupchild, "DefaultIPGateway_" + _countGW.ToString(), _strVal);
                                                _countGW++;
                                            }
                                        }
                                }
                                catch (NullReferenceException) { }
                                catch (ManagementException) { }
                                
                                //Description
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNode(_xmlinventory, _xmlelem, "Description", _mgmtoConfig["Description"].ToString());
                                }
                                catch (NullReferenceException) { }

                                //DHCPEnabled
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DHCPEnabled", _mgmtoConfig["DHCPEnabled"].ToString(),"name","DHCP enabled");
                                }
                                catch (NullReferenceException) { }

                                //DHCPLeaseExpires
                                try
                                {
                                    // The lease time is passed as a string through
                                    // WMICodeTranslator.TranslateDate before it is written. A null
                                    // value fails at ToString, so TranslateDate is not called for
                                    // it.
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DHCPLeaseExpires", WMICodeTranslator.TranslateDate(_mgmtoConfig["DHCPLeaseExpires"].ToString()),"name","DHCP lease expires");
                                }
                                catch (NullReferenceException) { }

                                //DHCPLeaseObtained
                                try
                                {
                                    // Handled the same way as DHCPLeaseExpires, through
                                    // TranslateDate, and skipped on null.
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DHCPLeaseObtained", WMICodeTranslator.TranslateDate(_mgmtoConfig["DHCPLeaseObtained"].ToString()),"name","DHCP lease obtained");
                                }
                                catch (NullReferenceException) { }

                                //DHCPServer
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DHCPServer", _mgmtoConfig["DHCPServer"].ToString(),"name","DHCP server");
                                }
                                catch (NullReferenceException) { }

                                //DNSDomain
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DNSDomain", _mgmtoConfig["DNSDomain"].ToString(),"name","DHCP domain");
                                }
                                catch (NullReferenceException) { }
                                
                                //DNSEnabledForWINSResolution
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DNSEnabledForWINSResolution", _mgmtoConfig["DNSEnabledForWINSResolution"].ToString(),"name","DNS enabled for WINS resolution");
                                }
                                catch (NullReferenceException) { }

                                //DNSHostName
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DNSHostName", _mgmtoConfig["DNSHostName"].ToString(),"name","DNS host name");
                                   
                                }
                                catch (NullReferenceException) { }

                                //IPEnabled
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "IPEnabled", _mgmtoConfig["IPEnabled"].ToString(),"name","IP enabled");
                                }
                                catch (NullReferenceException) { }

                                //IPFilterSecurityEnabled
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "IPFilterSecurityEnabled", _mgmtoConfig["IPFilterSecurityEnabled"].ToString(),"name","IP packet filtering enabled");
                                }
                                catch (NullReferenceException) { }

                                //IPPortSecurityEnabled
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "IPPortSecurityEnabled", _mgmtoConfig["IPPortSecurityEnabled"].ToString(),"name","IP port security enabled");
                                }
                                catch (NullReferenceException) { }

                                //IPUseZeroBroadcast
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "IPUseZeroBroadcast", _mgmtoConfig["IPUseZeroBroadcast"].ToString(),"name","IP uses zero broadcast");
                                }
                                catch (NullReferenceException) { }
                                
                                //IPX Data
                                try
                                {
                                    // Unboxing a null IPXEnabled throws before anything is
                                    // written. When the flag is true, IPXAddress is written first
                                    // and IPXEnabled after it. If IPXAddress is null in that case,
                                    // its ToString throws and IPXEnabled is skipped too, because
                                    // both share this try.
                                    bool _boolIPX = (bool)_mgmtoConfig["IPXEnabled"];
                                    //if true
                                    if (_boolIPX)
                                    {
                                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "IPXAddress", _mgmtoConfig["IPXAddress"].ToString(),"name","IPX address");
                                    }
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "IPXEnabled", _mgmtoConfig["IPXEnabled"].ToString(), "name", "IPX enabled");
                                }
                                catch (NullReferenceException) { }

                                //ServiceName
                                try
                                {
                                    // ServiceName is written only when it is non-empty; a null
                                    // value throws at the first ToString and is skipped like the
                                    // other properties.
                                    if (_mgmtoConfig["ServiceName"].ToString() != "")
                                    {
                                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "ServiceName", _mgmtoConfig["ServiceName"].ToString(), "name", "Service name of the network adapter");    
                                    }
                                }
                                catch (NullReferenceException) { }

                                //TcpipNetbiosOptions
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "TcpipNetbiosOptions", _mgmtoConfig["TcpipNetbiosOptions"].ToString(),"name","NetBIOS over TCP/IP");
                                }
                                catch (NullReferenceException) { }

                                //TcpNumConnections
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "TcpNumConnections", _mgmtoConfig["TcpNumConnections"].ToString(),"name","Maximum Number of connections");
                                }
                                catch (NullReferenceException) { }
                                
                                //WINSEnableLMHostsLoopup
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "WINSEnableLMHostsLookup", _mgmtoConfig["WINSEnableLMHostsLookup"].ToString(),"name","Local lookup files are used for WINS resoluton");
                                }
                                catch (NullReferenceException) { }

                                //WNISHostLoopupFile
                                try
                                {
                                    // Reads WINSEnableLMHostsLookup again, this time as bool, and
                                    // writes WINSHostLookupFile only when it is true. A null flag
                                    // or a null file path leaves WINSHostLookupFile out, while the
                                    // WINSEnableLMHostsLookup element written just above stays.
                                    bool _boolWINS = (bool)_mgmtoConfig["WINSEnableLMHostsLookup"];
                                    //if true
                                    if (_boolWINS)
                                    {
                                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "WINSHostLookupFile", _mgmtoConfig["WINSHostLookupFile"].ToString(),"name","Lookup file path");
                                    }
                                }
                                catch (NullReferenceException) { }

                                //WINSPrimaryServer
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "WINSPrimaryServer", _mgmtoConfig["WINSPrimaryServer"].ToString(), "name", "WINS primary server");
                                }
                                catch (NullReferenceException) { }

                                //WINSSecondaryServer
                                try
                                {
                                    XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "WINSSecondaryServer", _mgmtoConfig["WINSSecondaryServer"].ToString(), "name", "WINS secondary server");
                                }
                                catch (NullReferenceException) { }

                                //IPAddress..Subnet
                                try
                                {
                                    // Builds an IPAddresses group with one child per entry, named
                                    // Ip1, Ip2 and so on, with name attributes 'IP Address 1', 'IP
                                    // Address 2'. A null or empty array writes no group.
                                    string[] _arrIPaddr = (string[])_mgmtoConfig["IPAddress"];
                                    if (_arrIPaddr.GetLength(0) > 0)
                                    {
                                        XmlElement _xmlgroupIPAddr = XMLHelper.XmlCreateChildNodeWithAttribute(_xmlinventory, _xmlelem, "IPAddresses", "name", "IP addresses:");
                                        int _countAddr = 1;
                                        foreach (string _strVal in _arrIPaddr)
                                        {
                                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlgroupIPAddr, "Ip" + _countAddr.ToString(), _strVal, "name", "IP Address " + _countAddr.ToString());
                                            _countAddr++;
                                        }
                                    }
                                }
                                catch (NullReferenceException) { }

                                //IPSubnet
                                try
                                {
                                    // Masks become Mask1, Mask2 and so on under IPSubnetMasks. The
                                    // address and mask arrays are written in separate blocks, so
                                    // neither depends on the other's length.
                                    string[] _arrIPsubnet = (string[])_mgmtoConfig["IPSubnet"];
                                    if (_arrIPsubnet.GetLength(0) > 0)
                                    {
                                        XmlElement _xmlgroupIPSubnet = XMLHelper.XmlCreateChildNodeWithAttribute(_xmlinventory, _xmlelem, "IPSubnetMasks","name","IP subnet masks:");
                                        int _countSubMask = 1;
                                        foreach (string _strVal in _arrIPsubnet)
                                        {
                                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlgroupIPSubnet, "Mask" + _countSubMask.ToString(), _strVal,"name","Subnet mask "+_countSubMask.ToString());
                                            _countSubMask++;
                                        }
                                    }
                                }
                                catch (NullReferenceException) { }
                                
                            }
                            catch (NullReferenceException) { }
                        }
                        
                        //DeviceID
                        try
                        {
                            // Adapter properties resume here, after the configuration loop, so in
                            // the document these elements follow the configuration elements.
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "DeviceID", _mgmtoMain["DeviceID"].ToString(),"name","Device ID");
                        }
                        catch (NullReferenceException) { }
                                                
                        //MACAddress
                        try
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "MACAddress", _mgmtoMain["MACAddress"].ToString(),"name","MAC address");
                        }
                        catch (NullReferenceException) { }

                        //Manufacturer
                        try
                        {
                            XMLHelper.XmlCreateChildTextNode(_xmlinventory, _xmlelem, "Manufacturer", _mgmtoMain["Manufacturer"].ToString());
                        }
                        catch (NullReferenceException) { }

                        //MaxSpeed
                        try
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "MaxSpeed", _mgmtoMain["MaxSpeed"].ToString(),"name","Maximum transfer speed, bits per second");
                        }
                        catch (NullReferenceException) { }

                        //Name
                        try
                        {
                            XMLHelper.XmlCreateChildTextNode(_xmlinventory, _xmlelem, "Name", _mgmtoMain["Name"].ToString());
                        }
                        catch (NullReferenceException) { }

                        //NetConnectionID
                        try
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "NetConnectionID", _mgmtoMain["NetConnectionID"].ToString(), "name", "Name of network connection");
                        }
                        catch (NullReferenceException) { }

                        //NetConnectionStatus
                        try
                        {
                            // Unboxing a null NetConnectionStatus throws and skips the element;
                            // otherwise the code is written as the text from
                            // WMICodeTranslator.TranslateNetConnectionStatus.
                            UInt16 _intStatCode = (UInt16)_mgmtoMain["NetConnectionStatus"];
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "NetConnectionStatus", WMICodeTranslator.TranslateNetConnectionStatus(_intStatCode), "name", "Status of the network connection");
                        }
                        catch (NullReferenceException) { }

                        //Speed
                        try
                        {
                            XMLHelper.XmlCreateChildTextNodeWithAttribute(_xmlinventory, _xmlelem, "Speed", _mgmtoMain["Speed"].ToString(),"name","Current transfer speed, bits per second");
                        }
                        catch (NullReferenceException) { }

                        //Status
                        try
                        {
                            XMLHelper.XmlCreateChildTextNode(_xmlinventory, _xmlelem, "Status", _mgmtoMain["Status"].ToString());
                        }
                        catch (NullReferenceException) { }

                        //counting...
                        _counter++;
                    }
                }
            }
            catch (Exception) { }

            // Returns null when no adapter was found or the query failed early; otherwise it
            // returns the document with one element per adapter, holding as many properties as
            // could be read.
            return _xmlinventory;
        }
  }
}
