/*
 * Queries WMI for Win32_ComputerSystem and builds an XML description of the result, and also holds
 * string values for the same properties, which a caller supplies one key at a time. These two
 * paths share no state. CollectInfo builds and returns a new XmlDocument without writing any
 * field, and SetSingleInfo only fills the private fields behind the read-only properties. When
 * upper-cased, the element names that CollectInfo writes match the keys that SetSingleInfo
 * accepts, so a caller can pass each element's name and text back in. A property whose WMI value
 * is null is left out of the XML without any error.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
	public class InventoryInfo_ComputerSystem : InventoryInfo_Base
	{
		public InventoryInfo_ComputerSystem()
		{
		}

		~InventoryInfo_ComputerSystem()
		{
		}

		/// <summary>
		/// Every field starts as an empty string, so a property read before SetSingleInfo has
		/// matched its key returns "" rather than null; SetSingleInfo is the only code here that
		/// writes these fields.
		/// </summary>
		private string _strBootup = "";
		private string _strDomain="";
		private string _strDomainRole="";
		private string _strIR="";
		private string _strMan="";
		private string _strModel="";
		private string _strName="";
		private string _strNumProc="";
		private string _strPowerSupport="";
		private string _strPowerState="";
		private string _strPowerSupply="";
		private string _strStatus="";
		private string _strSysType="";
		private string _strThermal="";
		private string _strMem="";
		private string _strUser="";
		private string _strWakeup="";

		#region public properties

		/// <summary>
		/// There are only getters, so outside code can change the values only through
		/// SetSingleInfo; each holds exactly the text passed there, whether that was a raw number
		/// or translated text.
		/// </summary>
		public string Bootup 
		{ 
			get {return _strBootup;}
		}
		public string Domain 
		{ 
			get {return _strDomain;}
		}
		public string DomainRole 
		{ 
			get {return _strDomainRole;}
		}
		public string InfraredSupport 
		{ 
			get {return _strIR;}
		}
		public string Manufacturer 
		{ 
			get {return _strMan;}
		}
		public string Model 
		{ 
			get {return _strModel;}
		}
		public string Name 
		{ 
			get {return _strName;}
		}
		public string NumberOfProcessors 
		{ 
			get {return _strNumProc;}
		}
		public string PowerManagementSupport 
		{ 
			get {return _strPowerSupport;}
		}
		public string PowerState 
		{ 
			get {return _strPowerState;}
		}
		public string PowerSupplyState 
		{ 
			get {return _strPowerSupply;}
		}
		public string Status 
		{ 
			get {return _strStatus;}
		}
		public string SystemType 
		{ 
			get {return _strSysType;}
		}
		public string ThermalState 
		{ 
			get {return _strThermal;}
		}
		public string TotalPhysicalMemory 
		{ 
			get {return _strMem;}
		}
		public string UserName 
		{ 
			get {return _strUser;}
		}
		public string WakeupType 
		{ 
			get {return _strWakeup;}
		}

		#endregion


		/// <summary>
		/// The key is upper-cased and then compared with an enum member name, so "Domain", "domain"
		/// and "DOMAIN" all end up in _strDomain. Every test runs in turn with no early return, and
		/// a key that matches nothing is ignored without error. A null key throws from ToUpper,
		/// while a null val is stored as given and replaces the empty default.
		/// </summary>
		public override void SetSingleInfo(string s, string val)
		{
			s = s.ToUpper();
			if(s == EInventoryItem_COMPUTERSYSTEM.BOOTUPSTATE.ToString())
				this._strBootup = val;

			if(s == EInventoryItem_COMPUTERSYSTEM.DOMAIN.ToString())
				this._strDomain = val;

			if(s == EInventoryItem_COMPUTERSYSTEM.DOMAINROLE.ToString())
				this._strDomainRole = val;

			// The second spelling is the element name that CollectInfo writes, InfraredSupported,
			// which upper-cases to a string different from the enum member IRSUPPORTED.
			if(s == EInventoryItem_COMPUTERSYSTEM.IRSUPPORTED.ToString() || s == "INFRAREDSUPPORTED")
				this._strIR = val;

			if(s == EInventoryItem_COMPUTERSYSTEM.MANUFACTURER.ToString())
				this._strMan = val;

			if(s == EInventoryItem_COMPUTERSYSTEM.MODEL.ToString())
				this._strModel = val;

			if(s == EInventoryItem_COMPUTERSYSTEM.NAME.ToString())
				this._strName = val;
			
			if(s == EInventoryItem_COMPUTERSYSTEM.NUMBEROFPROCESSORS.ToString())
				this._strNumProc = val;
			
			// The alias catches the element name PowerManagementSupported, which CollectInfo
			// writes and which does not match the shorter enum member name.
			if(s == EInventoryItem_COMPUTERSYSTEM.POWERMGMNTSUPPORT.ToString() || s == "POWERMANAGEMENTSUPPORTED")
				this._strPowerSupport = val;
			
			if(s == EInventoryItem_COMPUTERSYSTEM.POWERSTATE.ToString())
				this._strPowerState = val;
			
			if(s == EInventoryItem_COMPUTERSYSTEM.POWERSUPPLYSTATE.ToString())
				this._strPowerSupply = val;
			
			if(s == EInventoryItem_COMPUTERSYSTEM.STATUS.ToString())
				this._strStatus = val;
			
			if(s == EInventoryItem_COMPUTERSYSTEM.SYSTEMTYPE.ToString())
				this._strSysType = val;
			
			if(s == EInventoryItem_COMPUTERSYSTEM.THERMALSTATE.ToString())
				this._strThermal = val;
			
			// The member is spelled TOTALPYSICALMEM; CollectInfo writes TotalPhysicalMemory.
			if(s == EInventoryItem_COMPUTERSYSTEM.TOTALPYSICALMEM.ToString() || s == "TOTALPHYSICALMEMORY")
				this._strMem = val;
			
			if(s == EInventoryItem_COMPUTERSYSTEM.USERNAME.ToString())
				this._strUser = val;
			
			// The element name WakeUpType from CollectInfo upper-cases to WAKEUPTYPE, so it
			// matches without an alias.
			if(s == EInventoryItem_COMPUTERSYSTEM.WAKEUPTYPE.ToString())
				this._strWakeup = val;
		}



		/// <summary>
		/// Queries every instance through the _OMS scope and returns null when there are none, so
		/// callers must check for null. With one instance, the document element is an ITEM named
		/// COMPUTERSYSTEM. With two or more, an ITEM wrapper holds numbered ELEMENT children,
		/// because an XmlDocument accepts only one document element.
		/// </summary>
		public override XmlDocument CollectInfo()
		{
			ObjectQuery oQuery   = new ObjectQuery ("select * from Win32_ComputerSystem");
			ManagementObjectSearcher oSrch = new ManagementObjectSearcher(_OMS, oQuery);
			XmlDocument xmlDoc = null;
			XmlElement rootNode = null;
			ManagementObjectCollection objItems = oSrch.Get();

			// With zero instances, all building is skipped and control falls through to return
			// null.
			if(objItems.Count > 0)
			{
				xmlDoc = new XmlDocument();
				// Two instances give <ITEM name="COMPUTERSYSTEM"> holding <ELEMENT
				// name="COMPUTERSYSTEM 1"> and <ELEMENT name="COMPUTERSYSTEM 2">. One instance
				// gives a single <ITEM name="COMPUTERSYSTEM"> with no wrapper.
				if(objItems.Count > 1)
				{
					rootNode = xmlDoc.CreateElement(EInventoryItem_Main.ITEM.ToString());
					xmlDoc.AppendChild(rootNode);
					XMLHelper.XmlSetAttribute(xmlDoc, rootNode, "name", EInventoryItem_WMIClass.COMPUTERSYSTEM.ToString());
				}

				// Numbering starts at 1, and strChildNoIfAny stays empty when no wrapper exists,
				// so the name of a single instance carries no number.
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
						EInventoryItem_WMIClass.COMPUTERSYSTEM.ToString() + strChildNoIfAny);
					// The element goes under the wrapper when one exists; otherwise it becomes the
					// document element itself.
					if(rootNode != null)
						rootNode.AppendChild(classNode);
					else
						xmlDoc.AppendChild(classNode);
					

					// Each property has its own try block, so a null value, which makes ToString
					// or an unboxing cast throw NullReferenceException, drops only that one
					// element. Any other exception is not caught and leaves the method.
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"BootupState",
							objItem[ "BootupState" ].ToString(),
							"name",
							"Bootup state");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Domain",
							objItem[ "Domain" ].ToString() 
							);
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						// The unboxing cast works only if the value is boxed as ushort. The
						// numeric code is then replaced by the translator's text, so the XML holds
						// that text and not the number.
						ushort uVal = (ushort)objItem[ "DomainRole" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"DomainRole",
							WMICodeTranslator.TranslateDomainRole(uVal) ,
							"name",
							"Role of this computer in a domain");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"InfraredSupported",
							objItem[ "InfraredSupported" ].ToString(),
							"name",
							"IR port exists on this computer");
			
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
						XMLHelper.XmlCreateChildTextNode(
							xmlDoc,
							classNode,
							"Model",
							objItem[ "Model" ].ToString() 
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
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"NumberOfProcessors",
							objItem[ "NumberOfProcessors" ].ToString(),
							"name",
							"Number of processors");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"PowerManagementSupported",
							objItem[ "PowerManagementSupported" ].ToString(),
							"name",
							"Computer can be power-managed");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						// A null PowerState throws during unboxing, before TranslatePowerState
						// runs, so the element is skipped.
						ushort uVal = (ushort)objItem[ "PowerState" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"PowerState",
							WMICodeTranslator.TranslatePowerState(uVal),
							"name",
							"Current power state of a computer and its associated operating system");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						ushort uVal = (ushort)objItem[ "PowerSupplyState" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"PowerSupplyState",
							WMICodeTranslator.TranslatePowerSupplyState(uVal),
							"name",
							"State of the power supply or supplies when last booted");
			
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
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"SystemType",
							objItem[ "SystemType" ].ToString(),
							"name",
							"Computer architecture");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						ushort uVal = (ushort)objItem[ "ThermalState" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"ThermalState",
							WMICodeTranslator.TranslatePowerSupplyState(uVal),
							"name",
							"Thermal state of the system when last booted");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					// The value is written as WMI returns it, with no unit conversion; the
					// attribute text describes it as bytes.
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"TotalPhysicalMemory",
							objItem[ "TotalPhysicalMemory" ].ToString(),
							"name",
							"Ammount of physical memory installed, bytes");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"UserName",
							objItem[ "UserName" ].ToString(),
							"name",
							"User currently logged on");
			
					} catch (NullReferenceException ) {
						//skip
					}
			
					try {
						// The WMI property is read as WakeUpType, and the same casing is used for
						// the element name.
						ushort uVal = (ushort)objItem[ "WakeUpType" ];
						XMLHelper.XmlCreateChildTextNodeWithAttribute(
							xmlDoc,
							classNode,
							"WakeUpType",
							WMICodeTranslator.TranslateWakeUp(uVal),
							"name",
							"Event that causes the system to power up");
			
					} catch (NullReferenceException ) {
						//skip
					}
					
					// The counter moves on for every instance, but only the names built inside a
					// wrapper use it.
					iChildNo++;
				}
			}
			return xmlDoc;
		}
	}
}
