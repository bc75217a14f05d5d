/*
 * Queries WMI for every Win32_USBController instance through the inherited _OMS scope and turns
 * the results into an XmlDocument, which CollectInfo returns. SetSingleInfo works separately,
 * filling the string fields one attribute at a time by key. CollectInfo reads no fields and writes
 * none, so the properties only reflect values passed to SetSingleInfo.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
	public class InventoryInfo_UsbController : InventoryInfo_Base
	{
		#region fields
		private string _strAvailability = "";
		private string _strDevID = "";
		private string _strManufacturer = "";
		private string _strName = "";
		private string _strStatus = "";
		#endregion

		#region properties
		public string Availability
		{
			get {return _strAvailability;}
		} // Availability

		public string DeviceID
		{
			get {return _strDevID;}
		} // DeviceID

		public string Manufacturer
		{
			get {return _strManufacturer;}
		} // Manufacturer

		public string Name
		{
			get {return _strName;}
		} // Name

		public string Status
		{
			get {return _strStatus;}
		} // Status
		#endregion

		#region constructor
		public InventoryInfo_UsbController()
		{
		} // InventoryInfo_UsbController
	
			
		#endregion

		#region destructor
		~InventoryInfo_UsbController()
		{
		} // ~InventoryInfo_UsbController()

		#endregion

		#region custom methods

		/**********************************************************************/
		/* description: set the value of the attribute 's' to 'val'           */
		public override void SetSingleInfo(string s, string val)
		{
			// The key is upper-cased before it is compared with the enum member names, so "name"
			// and "Name" both match. An unknown key changes nothing, and a null key throws.
			s = s.ToUpper();
			if (s == EInventoryItem_USBCONTROLLER.AVAILABILITY.ToString())
			{
				_strAvailability = val;
			}

			if (s == EInventoryItem_USBCONTROLLER.DEVICEID.ToString())
			{
				_strDevID = val;
			}

			if (s == EInventoryItem_USBCONTROLLER.MANUFACTURER.ToString())
			{
				_strManufacturer = val;
			}

			if (s == EInventoryItem_USBCONTROLLER.NAME.ToString())
			{
				_strName = val;
			}

			if (s == EInventoryItem_USBCONTROLLER.STATUS.ToString())
			{
				_strStatus = val;
			}

		} // SetSingleInfo

	
		/**********************************************************************/
		public override XmlDocument CollectInfo()
		{
			ObjectQuery objQ = new ObjectQuery("select * from Win32_USBController");
			ManagementObjectSearcher oSrch = new ManagementObjectSearcher(_OMS, objQ);
			// Stays null, and is returned as null, when the query yields no instances.
			XmlDocument xmlDocInvInfo = null;
			XmlElement element = null;
			ManagementObjectCollection objCol = oSrch.Get();
			if (objCol.Count > 0)
			{
				xmlDocInvInfo = new XmlDocument();
				// With several controllers, one ITEM root wraps an ELEMENT per controller. With
				// exactly one, that controller becomes the ITEM root itself, because a document
				// allows only a single root element.
				if (objCol.Count > 1)
				{
					element = xmlDocInvInfo.CreateElement(EInventoryItem_Main.ITEM.ToString());
					xmlDocInvInfo.AppendChild(element);
					XMLHelper.XmlSetAttribute(xmlDocInvInfo,element,"name",EInventoryItem_WMIClass.USBCONTROLLER.ToString());
				}
				int nNr = 1;
				string suffix = "";
				XmlElement nextElement;
				ushort toChange;
				foreach(ManagementObject mo in objCol)
				{
					nextElement = null;
					if (element != null)
					{
						nextElement = xmlDocInvInfo.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
						// Numbers the wrapped elements, so three controllers are named
						// "USBCONTROLLER 1" to "USBCONTROLLER 3". A lone controller keeps an empty
						// suffix.
						suffix = " " +nNr;
					}
					else
					{
						nextElement = xmlDocInvInfo.CreateElement(EInventoryItem_Main.ITEM.ToString());
					}
					XMLHelper.XmlSetAttribute(xmlDocInvInfo,nextElement,"name",EInventoryItem_WMIClass.USBCONTROLLER.ToString()+suffix);
					if (element != null)
					{
						element.AppendChild(nextElement);
					}
					else
					{
						xmlDocInvInfo.AppendChild(nextElement);
					}
					try
					{
						// Unboxing a null property value to ushort throws NullReferenceException.
						// The catch then drops only the Availability node.
						toChange = (ushort)mo["Availability"];
						XMLHelper.XmlCreateChildTextNode(xmlDocInvInfo,nextElement,"Availability",WMICodeTranslator.TranslateAvailability(
							toChange));
					}
					catch (NullReferenceException)
					{
					}
					try
					{
						// Each property sits in its own try, so a null value fails its ToString
						// call and only that child node is skipped.
						XMLHelper.XmlCreateChildTextNodeWithAttribute(xmlDocInvInfo,nextElement,"DeviceID", mo["DeviceID"].ToString(),
							"name", "Device ID");
					}
					catch (NullReferenceException)
					{
					}
					try
					{
						XMLHelper.XmlCreateChildTextNode(xmlDocInvInfo,nextElement,"Manufacturer",
							mo["Manufacturer"].ToString());
					}
					catch (NullReferenceException)
					{
					}
					try
					{
						XMLHelper.XmlCreateChildTextNode(xmlDocInvInfo,nextElement,"Name",
							mo["Name"].ToString());
					}
					catch (NullReferenceException)
					{
					}
					try
					{
						XMLHelper.XmlCreateChildTextNode(xmlDocInvInfo,nextElement,"Status",
							mo["Status"].ToString());
					}
					catch (NullReferenceException)
					{
					}
					// Advances once per controller, after its suffix has been used.
					nNr++;
				}
			}
			return xmlDocInvInfo;
		} // CollectInfo


		#endregion
	}
}
