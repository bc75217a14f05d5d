/*
 * Describes SCSI controllers through the WMI class Win32_SCSIController. CollectInfo queries the
 * class through the inherited _OMS scope and writes one XML element per controller. It passes the
 * numeric Availability, ProtectionManagement and ProtocolSupported codes to WMICodeTranslator and
 * writes the other properties in their string form. SetSingleInfo fills private fields one key at
 * a time for the read-only properties, and CollectInfo neither reads nor writes those fields.
 */
using System;
using System.Xml;
using System.Management;

namespace InventoryDllTest
{
	public class InventoryInfo_ScsiController : InventoryInfo_Base
	{
		//Win32_SCSIController

		#region Data Members

		private string _strAvailability = "";
		/// <summary>
		/// Fields start empty and change only through SetSingleInfo. Availability,
		/// ProtectionManagement and ProtocolSupported hold whatever text the caller passes, not the
		/// numeric codes WMI reports.
		/// </summary>
		private string _strCaption = "";
		private string _strDevID = "";
		private string _strDriverName = "";
		private string _strHardwareVersion = "";
		private string _strManufacturer = "";
		private string _strMaxTransferRate = "";
		private string _strName = "";
		private string _strProtectionManagement = "";
		private string _strProtocolSupported = "";
		private string _strStatus = "";

		#endregion

		#region Properties

		public string Availability
		{
			get
			{
				return _strAvailability;
			}
		}
		
		public string Caption
		{
			get
			{
				return _strCaption;
			}
		}

		public string DeviceID
		{
			get
			{
				return _strDevID;
			}
		}

		public string DriverName
		{
			get
			{
				return _strDriverName;
			}
		}

		public string HardwareVersion
		{
			get
			{
				return _strHardwareVersion;
			}
		}

		public string Manufacturer
		{
			get
			{
				return _strManufacturer;
			}
		}

		public string MaxTransferRate
		{
			get
			{
				return _strMaxTransferRate;
			}
		}

		public string Name
		{
			get
			{
				return _strName;
			}
		}

		public string ProtectionManagement
		{
			get
			{
				return _strProtectionManagement;
			}
		}

		public string ProtocolSupported
		{
			get
			{
				return _strProtocolSupported;
			}
		}

		public string Status
		{
			get
			{
				return _strStatus;
			}
		}
		#endregion
		
		#region functions

		public InventoryInfo_ScsiController()
		{
		}

		~InventoryInfo_ScsiController()
		{
		}

		/// <summary>
		/// Uppercases the key and tests it against each EInventoryItem_SCSICONTROLLER name in turn
		/// without returning early; only one test can match, and unmatched keys are ignored.
		/// </summary>
		public override void SetSingleInfo ( string s, string val )
		{
			s = s.ToUpper();
			if ( s == EInventoryItem_SCSICONTROLLER.AVAILABILITY.ToString() )
			{
				_strAvailability = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.CAPTION.ToString() )
			{
				_strCaption = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.DEVICEID.ToString() )
			{
				_strDevID = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.DRIVERNAME.ToString() )
			{
				_strDriverName = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.HARDWAREVERSION.ToString() )
			{
				_strHardwareVersion = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.MANUFACTURER.ToString() )
			{
				_strManufacturer = val;
			}
			// Either the enum member's name or the literal MAXTRANSFERRATE sets the transfer rate,
			// so both spellings of the key are accepted.
			if ( s == EInventoryItem_SCSICONTROLLER.MAXTRANSFERATE.ToString() || s == "MAXTRANSFERRATE" )
			{
				_strMaxTransferRate = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.NAME.ToString() )
			{
				_strName = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.PROTECTIONMANAGEMENT.ToString() )
			{
				_strProtectionManagement = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.PROTOCOLSUPPORTED.ToString() )
			{
				_strProtocolSupported = val;
			}
			if ( s == EInventoryItem_SCSICONTROLLER.STATUS.ToString() )
			{
				_strStatus = val;
			}
		}

		public override XmlDocument CollectInfo()
		{
			ObjectQuery oQuery = new ObjectQuery("select * from Win32_SCSIController");
			ManagementObjectSearcher oSearcher = new ManagementObjectSearcher( _OMS, oQuery );
			XmlDocument retDoc = null;
			XmlElement rootElem = null;

			ManagementObjectCollection oReturnCollection = oSearcher.Get();
			// Zero controllers returns null. Two or more get a shared ITEM root named
			// SCSICONTROLLER with numbered ELEMENT children, while a single controller's ITEM
			// element is the root.
			if ( oReturnCollection.Count > 0 )		//there are 1 or more controllers
			{
				retDoc = new XmlDocument();
				if ( oReturnCollection.Count > 1)	//more than 1 controller, create "ITEM" element
				{
					rootElem = retDoc.CreateElement ( EInventoryItem_Main.ITEM.ToString() );
					retDoc.AppendChild ( rootElem );
					XMLHelper.XmlSetAttribute( retDoc, rootElem, "name", EInventoryItem_WMIClass.SCSICONTROLLER.ToString() );
				}
				//create the items
				int iCount = 1;
				string sCount = "";
				XmlElement elem;
				ushort iAvail, iProtManage, iProtSupp;
				foreach ( ManagementObject oReturnObj in oReturnCollection )
				{
					elem = null;
					if ( rootElem != null )
					{
						elem = retDoc.CreateElement ( EInventoryItem_Main.ELEMENT.ToString() );
						// With three controllers, the children are named "SCSICONTROLLER 1" to
						// "SCSICONTROLLER 3"; the suffix stays empty when there is only one.
						sCount = " " + iCount.ToString();
					}
					else
					{
						elem = retDoc.CreateElement ( EInventoryItem_Main.ITEM.ToString() );
					}
						
					XMLHelper.XmlSetAttribute ( retDoc, elem, "name", EInventoryItem_WMIClass.SCSICONTROLLER.ToString() + sCount );
					if ( rootElem != null )
					{
						rootElem.AppendChild ( elem );
					}
					else
					{
						retDoc.AppendChild ( elem );
					}
					// Unboxing a null property value to ushort throws NullReferenceException, so a
					// controller that reports no Availability simply gets no Availability node.
					try
					{
						iAvail = (ushort)oReturnObj["Availability"];
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Availability", WMICodeTranslator.TranslateAvailability ( iAvail ) );
					}
					catch ( NullReferenceException ) {}
					// Each remaining property sits in its own try, so one null value, whose
					// ToString throws, omits only that node.
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Caption", oReturnObj["Caption"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "DeviceID", oReturnObj["DeviceID"].ToString(), "name", "Device ID");
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "DriverName", oReturnObj["DriverName"].ToString(), "name", "Driver name");
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "HardwareVersion", oReturnObj["HardwareVersion"].ToString(), "name", "Hardware version");
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Manufacturer", oReturnObj["Manufacturer"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "MaxTransferRate", oReturnObj["MaxTransferRate"].ToString(), "name", "Maximum transfer rate, bits per second" );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Name", oReturnObj["Name"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						// ProtectionManagement and ProtocolSupported are unboxed and translated in
						// the same way as Availability, so a missing value omits only its own
						// node.
						iProtManage = (ushort)oReturnObj["ProtectionManagement"];
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "ProtectionManagement", WMICodeTranslator.TranslateScsiProtectionManagement( iProtManage ), "name", "Protecton management" );
					}
					catch ( NullReferenceException ) {}
					try
					{
						iProtSupp = (ushort)oReturnObj["ProtocolSupported"];
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "ProtocolSupported", WMICodeTranslator.TranslateProtocolSupported( iProtSupp ), "name", "Protocol supported" );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Status", oReturnObj["Status"].ToString() );
					}
					catch ( NullReferenceException ) {}
					// Advanced after every controller, including one whose properties were all
					// skipped, so the numbering matches enumeration order.
					iCount++;
				}
			}
			return retDoc;
		}
		#endregion
	}
}
