/*
 * Queries WMI for Win32_VideoController and writes one XML element per adapter, with a child
 * element for each property that has a value. Separately, it holds string fields that
 * SetSingleInfo fills by key and that the read-only properties return. CollectInfo and these
 * fields never interact. The XML follows the same layout as the computer system and processor
 * builders: a single ITEM for one adapter, or an ITEM wrapper with numbered ELEMENT children for
 * several. DriverDate, ProtocolSupported, VideoArchitecture and VideoMemoryType are translated
 * before output, and every other property is written as the raw value's text.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
	public class InventoryInfo_VideoAdapter : InventoryInfo_Base
	{
		public InventoryInfo_VideoAdapter()
		{
		}

		~InventoryInfo_VideoAdapter()
		{
		}

		/// <summary>
		/// Every field starts as an empty string, and SetSingleInfo is the only code here that
		/// assigns them.
		/// </summary>
		private string _strAdapterDACType="";
		private string _strAdapterRAM="";
		private string _strAvailability="";
		private string _strCurrentRefreshRate="";
		private string _strDescription="";
		private string _strDeviceID="";
		private string _strDriverDate="";
		private string _strDriverVersion="";
		private string _strMaxRefreshRate="";
		private string _strMinRefreshRate="";
		private string _strMonochrome="";
		private string _strName="";
		private string _strProtocolSupported="";
		private string _strStatus="";
		private string _strVideoArchitecture="";
		private string _strVideoMemoryType="";
		private string _strVideoModeDescription="";
		private string _strVideoProcessor="";
		
		#region public properties

		/// <summary>
		/// The getters expose stored text only. Nothing here converts AdapterRAM or the refresh
		/// rates back to numbers.
		/// </summary>
		public string AdapterDACType 
		{ 
			get {return _strAdapterDACType;}
		}
		public string AdapterRAM 
		{ 
			get {return _strAdapterRAM;}
		}
		public string Availability 
		{ 
			get {return _strAvailability;}
		}
		public string CurrentRefreshRate 
		{ 
			get {return _strCurrentRefreshRate;}
		}
		public string Description 
		{ 
			get {return _strDescription;}
		}
		public string DeviceID 
		{ 
			get {return _strDeviceID;}
		}
		public string DriverDate 
		{ 
			get {return _strDriverDate;}
		}
		public string DriverVersion 
		{ 
			get {return _strDriverVersion;}
		}
		public string MaxRefreshRate 
		{ 
			get {return _strMaxRefreshRate;}
		}
		public string MinRefreshRate 
		{ 
			get {return _strMinRefreshRate;}
		}
		public string Monochrome 
		{ 
			get {return _strMonochrome;}
		}
		public string Name 
		{ 
			get {return _strName;}
		}
		public string ProtocolSupported 
		{ 
			get {return _strProtocolSupported;}
		}
		public string Status 
		{ 
			get {return _strStatus;}
		}
		public string VideoArchitecture 
		{ 
			get {return _strVideoArchitecture;}
		}
		public string VideoMemoryType 
		{ 
			get {return _strVideoMemoryType;}
		}
		public string VideoModeDescription 
		{ 
			get {return _strVideoModeDescription;}
		}
		public string VideoProcessor 
		{ 
			get {return _strVideoProcessor;}
		}
	
		#endregion


		/// <summary>
		/// The key is upper-cased before it is compared with enum member names, so the element name
		/// "DriverVersion" from CollectInfo matches DRIVERVERSION. Each test is checked
		/// independently, an unknown key is ignored, a null key throws from ToUpper, and a null val
		/// overwrites the empty default.
		/// </summary>
		public override void SetSingleInfo(string s, string val)
		{
			s = s.ToUpper();
			if(s == EInventoryItem_VIDEOADAPTER.ADAPTERDACTYPE.ToString())
				this._strAdapterDACType = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.ADAPTERRAM.ToString())
				this._strAdapterRAM = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.AVAILABILITY.ToString())
				this._strAvailability = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.CURRENTREFRESHRATE.ToString())
				this._strCurrentRefreshRate = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.DESCRIPTION.ToString())
				this._strDescription = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.DEVICEID.ToString())
				this._strDeviceID = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.DRIVERDATE.ToString())
				this._strDriverDate = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.DRIVERVERSION.ToString())
				this._strDriverVersion = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.MAXREFRESHRATE.ToString())
				this._strMaxRefreshRate = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.MINREFRESHRATE.ToString())
				this._strMinRefreshRate = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.MONOCHROME.ToString())
				this._strMonochrome = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.NAME.ToString())
				this._strName = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.PROTOCOLSUPPORTED.ToString())
				this._strProtocolSupported = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.STATUS.ToString())
				this._strStatus = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.VIDEOARCHITECTURE.ToString())
				this._strVideoArchitecture = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.VIDEOMEMORYTYPE.ToString())
				this._strVideoMemoryType = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.VIDEOMODEDESCRIPTION.ToString())
				this._strVideoModeDescription = val;
			
			if(s == EInventoryItem_VIDEOADAPTER.VIDEOPROCESSOR.ToString())
				this._strVideoProcessor = val;
		}

		/// <summary>
		/// Returns null when no video controller is found. Otherwise, it returns a document whose
		/// document element is either the lone adapter's ITEM or a wrapper ITEM named VIDEOADAPTER.
		/// Two adapters give children named "VIDEOADAPTER 1" and "VIDEOADAPTER 2".
		/// </summary>
		public override XmlDocument CollectInfo()
		{
			ObjectQuery oQuery   = new ObjectQuery ("select * from Win32_VideoController");
			ManagementObjectSearcher oSrch = new ManagementObjectSearcher(_OMS, oQuery);
			XmlDocument xmlDoc = null;
			XmlElement rootNode = null;
			ManagementObjectCollection objItems = oSrch.Get();

			// Zero adapters skip all XML building, so the null initial value is returned.
			if(objItems.Count > 0)
			{
				xmlDoc = new XmlDocument();
				// The wrapper is needed only for more than one adapter, because an XmlDocument
				// holds just one document element.
				if(objItems.Count > 1)
				{
					rootNode = xmlDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
					xmlDoc.AppendChild(rootNode);
					XMLHelper.XmlSetAttribute(xmlDoc, rootNode, "name", EInventoryItem_WMIClass.VIDEOADAPTER.ToString());
				}

				// The number suffix stays empty without a wrapper, so a single adapter is named
				// just VIDEOADAPTER.
				int iChildNo = 1;
				string strChildNoIfAny = "";
				foreach( ManagementObject objItem in objItems ) 
				{
					
					XmlElement classNode = null;
					if(rootNode != null)
					{
						classNode = xmlDoc.CreateElement( EInventoryItem_Main.ELEMENT.ToString() );
						strChildNoIfAny = " " + iChildNo.ToString();
					}
					else
					{
						classNode = xmlDoc.CreateElement( EInventoryItem_Main.ITEM.ToString() );
					}
					
					XMLHelper.XmlSetAttribute(xmlDoc,
						classNode,
						"name",
						EInventoryItem_WMIClass.VIDEOADAPTER.ToString() + strChildNoIfAny);
					// Without a wrapper, the adapter element becomes the document element.
					if(rootNode != null)
						rootNode.AppendChild(classNode);
					else
						xmlDoc.AppendChild(classNode);
					

					// Each property is wrapped separately, so a null WMI value drops only its own
					// element: ToString or unboxing on null throws NullReferenceException. Other
					// exception types are not caught.
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"AdapterDACType",
							objItem[ "AdapterDACType" ].ToString(),
							"name",
							"Adapter DAC type");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// AdapterRAM is written as the raw number's text, which the attribute
					// describes as bytes; no conversion is done.
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"AdapterRAM",
							objItem[ "AdapterRAM" ].ToString(),
							"name",
							"Ammount of onboard RAM, bytes");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// Availability is written as the raw value's text, with no translator applied.
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Availability",
							objItem[ "Availability" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"CurrentRefreshRate",
							objItem[ "CurrentRefreshRate" ].ToString(),
							"name",
							"Current refresh rate, Hz");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Description",
							objItem[ "Description" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"DeviceID",
							objItem[ "DeviceID" ].ToString(),
							"name",
							"Device ID");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// The raw value is turned into a string first. A null DriverDate therefore
					// throws in ToString before TranslateDate runs, and the element is skipped.
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"DriverDate",
							WMICodeTranslator.TranslateDate(objItem[ "DriverDate" ].ToString()),
							"name",
							"Driver date");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"DriverVersion",
							objItem[ "DriverVersion" ].ToString(),
							"name",
							"Driver version");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"MaxRefreshRate",
							objItem[ "MaxRefreshRate" ].ToString(),
							"name",
							"Maximum refresh rate, Hz");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"MinRefreshRate",
							objItem[ "MinRefreshRate" ].ToString(),
							"name",
							"Minimum refresh rate, Hz");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Monochrome",
							objItem[ "Monochrome" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Name",
							objItem[ "Name" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						// The value must be boxed as UInt16. The translated text replaces the
						// numeric code in the output.
						UInt16 uVal = (UInt16)objItem[ "ProtocolSupported" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"ProtocolSupported",
							WMICodeTranslator.TranslateProtocolSupported(uVal) ,
							"name",
							"Protocol supported");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Status",
							objItem[ "Status" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// Like ProtocolSupported, the architecture code is unboxed and written as the
					// text that TranslateVideoArchitecture returns.
					try {
						UInt16 uVal = (UInt16)objItem[ "VideoArchitecture" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"VideoArchitecture",
							WMICodeTranslator.TranslateVideoArchitecture(uVal) ,
							"name",
							"Video architecture");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// The memory type code is unboxed and translated the same way, and a null
					// value skips the element.
					try {
						UInt16 uVal = (UInt16)objItem[ "VideoMemoryType" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"VideoMemoryType",
							WMICodeTranslator.TranslateVideoMemoryType(uVal),
							"name",
							"Video memory type");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// VideoModeDescription is written as the raw value's text, with only a
					// descriptive name attribute added.
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"VideoModeDescription",
							objItem[ "VideoModeDescription" ].ToString(),
							"name",
							"Video mode description");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"VideoProcessor",
							objItem[ "VideoProcessor" ].ToString(),
							"name",
							"Video processor");
			
					} catch (NullReferenceException ) {
						//skip
					}			
					// The counter advances for each adapter, and its value appears only when a
					// wrapper is in use.
					iChildNo++;
				}
			}
			return xmlDoc;
		}
	}
}
