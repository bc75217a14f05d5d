/*
 * Queries WMI for Win32_Processor and writes each returned instance as an XML element of processor
 * properties. It also keeps a separate set of string fields that callers fill through
 * SetSingleInfo. CollectInfo neither reads nor writes those fields, and SetSingleInfo never
 * touches WMI. Five numeric codes (Architecture, Availability, CpuStatus, Family and
 * ProcessorType) are passed through WMICodeTranslator before output, and the other properties go
 * out as the raw value's text.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
	public class InventoryInfo_Processor : InventoryInfo_Base
	{
		public InventoryInfo_Processor()
		{
		}

		~InventoryInfo_Processor()
		{
		}

		/// <summary>
		/// These fields default to an empty string until a matching key reaches SetSingleInfo,
		/// which is the only code here that writes them.
		/// </summary>
		private string _strArchitecture = "";
		private string _strAvailability = "";
		private string _strCaption = "";
		private string _strCpuStatus = "";
		private string _strCurrentClockSpeed = "";
		private string _strCurrentVoltage = "";
		private string _strDeviceID = "";
		private string _strFamily = "";
		private string _strManufacturer = "";
		private string _strMaxClockSpeed = "";
		private string _strName = "";
		private string _strProcessorId = "";
		private string _strProcessorType = "";
		private string _strRevision = "";
		private string _strRole = "";
		private string _strSocketDesignation = "";
		private string _strStatus = "";
		private string _strVersion = "";

		#region public properties

		/// <summary>
		/// The properties are read-only views of the fields above, and each returns whatever text
		/// was last stored for its key.
		/// </summary>
		public string Architecture 
		{ 
			get {return _strArchitecture;}
		}
		public string Availability 
		{ 
			get {return _strAvailability;}
		}
		public string Caption 
		{ 
			get {return _strCaption;}
		}
		public string CpuStatus 
		{ 
			get {return _strCpuStatus;}
		}
		public string CurrentClockSpeed 
		{ 
			get {return _strCurrentClockSpeed;}
		}
		public string CurrentVoltage 
		{ 
			get {return _strCurrentVoltage;}
		}
		public string DeviceID 
		{ 
			get {return _strDeviceID;}
		}
		public string Family 
		{ 
			get {return _strFamily;}
		}
		public string Manufacturer 
		{ 
			get {return _strManufacturer;}
		}
		public string MaxClockSpeed 
		{ 
			get {return _strMaxClockSpeed;}
		}
		public string Name 
		{ 
			get {return _strName;}
		}
		public string ProcessorId 
		{ 
			get {return _strProcessorId;}
		}
		public string ProcessorType 
		{ 
			get {return _strProcessorType;}
		}
		public string Revision 
		{ 
			get {return _strRevision;}
		}
		public string Role 
		{ 
			get {return _strRole;}
		}
		public string SocketDesignation 
		{ 
			get {return _strSocketDesignation;}
		}
		public string Status 
		{ 
			get {return _strStatus;}
		}
		public string Version 
		{ 
			get {return _strVersion;}
		}

		#endregion



		/// <summary>
		/// Every element name that CollectInfo writes upper-cases to one of these enum member
		/// names, so no alias spellings are needed. For example, "CpuStatus" becomes "CPUSTATUS".
		/// All comparisons run, a key that matches nothing changes nothing, and a null key throws
		/// from ToUpper.
		/// </summary>
		public override void SetSingleInfo(string s, string val)
		{
			s = s.ToUpper();
			if(s == EInventoryItem_PROCESSOR.ARCHITECTURE.ToString())
				this._strArchitecture = val;
			
			if(s == EInventoryItem_PROCESSOR.AVAILABILITY.ToString())
				this._strAvailability = val;
			
			if(s == EInventoryItem_PROCESSOR.CAPTION.ToString())
				this._strCaption = val;
			
			if(s == EInventoryItem_PROCESSOR.CPUSTATUS.ToString())
				this._strCpuStatus = val;
			
			if(s == EInventoryItem_PROCESSOR.CURRENTCLOCKSPEED.ToString())
				this._strCurrentClockSpeed = val;
			
			if(s == EInventoryItem_PROCESSOR.CURRENTVOLTAGE.ToString())
				this._strCurrentVoltage = val;
			
			if(s == EInventoryItem_PROCESSOR.DEVICEID.ToString())
				this._strDeviceID = val;
			
			if(s == EInventoryItem_PROCESSOR.FAMILY.ToString())
				this._strFamily = val;
			
			if(s == EInventoryItem_PROCESSOR.MANUFACTURER.ToString())
				this._strManufacturer = val;
			
			if(s == EInventoryItem_PROCESSOR.MAXCLOCKSPEED.ToString())
				this._strMaxClockSpeed = val;
			
			if(s == EInventoryItem_PROCESSOR.NAME.ToString())
				this._strName = val;
			
			if(s == EInventoryItem_PROCESSOR.PROCESSORID.ToString())
				this._strProcessorId = val;
			
			if(s == EInventoryItem_PROCESSOR.PROCESSORTYPE.ToString())
				this._strProcessorType = val;
			
			if(s == EInventoryItem_PROCESSOR.REVISION.ToString())
				this._strRevision = val;
			
			if(s == EInventoryItem_PROCESSOR.ROLE.ToString())
				this._strRole = val;
			
			if(s == EInventoryItem_PROCESSOR.SOCKETDESIGNATION.ToString())
				this._strSocketDesignation = val;
			
			if(s == EInventoryItem_PROCESSOR.STATUS.ToString())
				this._strStatus = val;
			
			if(s == EInventoryItem_PROCESSOR.VERSION.ToString())
				this._strVersion = val;
		}

		/// <summary>
		/// Returns null when WMI reports no processors. With one processor, the document element is
		/// &lt;ITEM name="PROCESSOR"&gt;. With several, that ITEM wraps ELEMENT children named
		/// "PROCESSOR 1", "PROCESSOR 2" and so on, because an XmlDocument allows only one document
		/// element.
		/// </summary>
		public override XmlDocument CollectInfo()
		{
			ObjectQuery oQuery   = new ObjectQuery ("select * from Win32_Processor");
			ManagementObjectSearcher oSrch = new ManagementObjectSearcher(_OMS, oQuery);
			XmlDocument xmlDoc = null;
			XmlElement rootNode = null;
			ManagementObjectCollection objItems = oSrch.Get();

			// A count of zero skips document creation, so the null set above is what is returned.
			if(objItems.Count > 0)
			{
				xmlDoc = new XmlDocument();
				if(objItems.Count > 1)
				{
					rootNode = xmlDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
					xmlDoc.AppendChild(rootNode);
					XMLHelper.XmlSetAttribute(xmlDoc, rootNode, "name", EInventoryItem_WMIClass.PROCESSOR.ToString());
				}

				// Because strChildNoIfAny is set only when a wrapper exists, a single processor
				// gets a name with no number.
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
						EInventoryItem_WMIClass.PROCESSOR.ToString() + strChildNoIfAny);
					// With no wrapper, the processor element itself becomes the document element.
					if(rootNode != null)
						rootNode.AppendChild(classNode);
					else
						xmlDoc.AppendChild(classNode);
					

					// Each property is guarded on its own. A null value throws
					// NullReferenceException during unboxing or ToString, and only that element is
					// left out, while other exceptions still propagate.
					try 
					{
						// The value must be boxed as UInt16 for this cast to succeed. What is
						// written is the translator's text, not the number.
						UInt16 uVal = (UInt16)objItem[ "Architecture" ];
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Architecture",
							WMICodeTranslator.TranslateProcessorArchitecture(uVal)
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try 
					{
						UInt16 uVal = (UInt16)objItem[ "Availability" ];
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Availability",
							WMICodeTranslator.TranslateAvailability(uVal)
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Caption",
							objItem[ "Caption" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						// The extra parentheses do not change the cast: a null still throws
						// NullReferenceException and the element is skipped.
						UInt16 uVal = (UInt16)(objItem[ "CpuStatus" ]);
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"CpuStatus",
							WMICodeTranslator.TranslateProcessorStatus(uVal),
							"name",
							"CPU status");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// Clock speed is written as the raw number's text, with no scaling; the
					// attribute records MHz as the unit.
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"CurrentClockSpeed",
							objItem[ "CurrentClockSpeed" ].ToString(),
							"name",
							"Current clock speed, MHz");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"CurrentVoltage",
							objItem[ "CurrentVoltage" ].ToString(),
							"name",
							"Current voltage, V");
			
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
			
					// Family goes through TranslateProcessorFamily and is written without a
					// descriptive name attribute.
					try {
						UInt16 uVal = (UInt16)objItem[ "Family" ];
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Family",
							WMICodeTranslator.TranslateProcessorFamily(uVal));
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Manufacturer",
							objItem[ "Manufacturer" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"MaxClockSpeed",
							objItem[ "MaxClockSpeed" ].ToString(),
							"name",
							"Maximum clock speed, MHz");
			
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
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"ProcessorId",
							objItem[ "ProcessorId" ].ToString(),
							"name",
							"Processor ID");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						UInt16 uVal = (UInt16)objItem[ "ProcessorType" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"ProcessorType",
							WMICodeTranslator.TranslateProcessorType(uVal),
							"name",
							"Processor type");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Revision",
							objItem[ "Revision" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// Role is written as the raw value's text; only the five code fields listed
					// earlier are translated.
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Role",
							objItem[ "Role" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"SocketDesignation",
							objItem[ "SocketDesignation" ].ToString(),
							"name",
							"Socket type");
			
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
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Version",
							objItem[ "Version" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}			
					// The counter advances for each processor, and its value is shown only when a
					// wrapper is in use.
					iChildNo++;
				}
			}
			return xmlDoc;
		}
	}
}
