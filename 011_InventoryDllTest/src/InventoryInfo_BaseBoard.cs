/*
 * Describes a computer's base board through the WMI class Win32_BaseBoard. CollectInfo queries
 * that class and builds an XmlDocument with one element per board found, each holding the board's
 * properties as child text nodes. SetSingleInfo takes values one key at a time into private
 * fields, which the read-only properties return. The two paths share no state, so a collected
 * document does not fill the properties.
 */
using System;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
	public class InventoryInfo_BaseBoard 
		: InventoryInfo_Base
	{
		/// <summary>
		/// Each field starts empty and changes only through SetSingleInfo; CollectInfo writes its
		/// results to XML and leaves these fields as they are.
		/// </summary>
		private string _strIsMB = "";
		private string _strMan = "";
		private string _strName = "";
		private string _strModel = "";
		private string _strProd = "";
		private string _strRequireDB = "";
		private string _strSerial = "";
		private string _strStatus = "";
		private string _strVersion = "";

		#region Properties

		public string Name
		{
			get
			{
				return _strName;
			}
		}

		public string Model
		{
			get
			{
				return _strModel;
			}
		}

		/// <summary>
		/// Filled from the HOSTINGBOARD key, the same WMI property that CollectInfo labels "Is
		/// motherboard?".
		/// </summary>
		public string IsMotherboard
		{
			get
			{
				return _strIsMB;
			}
		}

		public string Manufacturer
		{
			get
			{
				return _strMan;
			}
		}

		public string Product
		{
			get
			{
				return _strProd;
			}
		}

		public string RequiresDaughterboard
		{
			get
			{
				return _strRequireDB;
			}
		}

		public string SerialNumber
		{
			get
			{
				return _strSerial;
			}
		}

		public string Status
		{
			get
			{
				return _strStatus;
			}
		}

		public string Version
		{
			get
			{
				return _strVersion;
			}
		}
		#endregion

		public InventoryInfo_BaseBoard()
		{
		}

		~InventoryInfo_BaseBoard()
		{
		}

		/// <summary>
		/// Uppercases the key and compares it with the EInventoryItem_BASEBOARD member names,
		/// storing val in the matching field and returning at once. A key that matches none is
		/// ignored, and a null key throws before any field changes.
		/// </summary>
		public override void SetSingleInfo ( string s, string val )
		{
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.HOSTINGBOARD.ToString() )
			{
				_strIsMB = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.MANUFACTURER.ToString() )
			{
				_strMan = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.MODEL.ToString() )
			{
				_strModel = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.NAME.ToString() )
			{
				_strName = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.PRODUCT.ToString() )
			{
				_strProd = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.REQUIRESDAUGHTERBOARD.ToString() )
			{
				_strRequireDB = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.SERIALNUMBER.ToString() )
			{
				_strSerial = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.STATUS.ToString() )
			{
				_strStatus = val;
				return;
			}
			if ( s.ToUpper() == EInventoryItem_BASEBOARD.VERSION.ToString() )
			{
				_strVersion = val;
				return;
			}
		}
		
		public override XmlDocument CollectInfo()
		{
			ObjectQuery oQuery = new ObjectQuery("select * from Win32_BaseBoard");
			// The searcher runs against the inherited _OMS scope, so the board reported is the one
			// that scope points at.
			ManagementObjectSearcher oSearcher = new ManagementObjectSearcher( _OMS, oQuery );
			XmlDocument retDoc = null;
			XmlElement rootElem = null;

			ManagementObjectCollection oReturnCollection = oSearcher.Get();
			// With no boards, retDoc stays null, so callers get null rather than an empty
			// document.
			if ( oReturnCollection.Count > 0 )		//there are 1 or more boards
			{
				retDoc = new XmlDocument();
				// With several boards, one ITEM root named BASEBOARD groups ELEMENT children. With
				// exactly one, that board's ITEM element becomes the document root itself, because
				// an XmlDocument can hold only one root element.
				if ( oReturnCollection.Count > 1)	//more than 1 board, create "ITEM" element
				{
					rootElem = retDoc.CreateElement ( EInventoryItem_Main.ITEM.ToString() );
					retDoc.AppendChild ( rootElem );
					XMLHelper.XmlSetAttribute( retDoc, rootElem, "name", EInventoryItem_WMIClass.BASEBOARD.ToString() );
				}
				//create the items
				int iCount = 1;
				string sCount = "";
				XmlElement elem;
				foreach ( ManagementObject oReturnObj in oReturnCollection )
				{
					elem = null;
					if ( rootElem != null )
					{
						elem = retDoc.CreateElement ( EInventoryItem_Main.ELEMENT.ToString() );
						// Only grouped children are numbered: the second of two boards is named
						// "BASEBOARD 2", while a lone board stays "BASEBOARD".
						sCount = " " + iCount.ToString();
					}
					else
					{
						elem = retDoc.CreateElement ( EInventoryItem_Main.ITEM.ToString() );
					}
						
					XMLHelper.XmlSetAttribute ( retDoc, elem, "name", EInventoryItem_WMIClass.BASEBOARD.ToString() + sCount );
					if ( rootElem != null )
					{
						rootElem.AppendChild ( elem );
					}
					else
					{
						retDoc.AppendChild ( elem );
					}
					// Each property has its own try, so a null WMI value, whose ToString call
					// throws, drops just that child node and the rest of the board is still
					// written.
					try
					{
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "HostingBoard", oReturnObj["HostingBoard"].ToString(), "name", "Is motherboard?" );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Manufacturer", oReturnObj["Manufacturer"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Model", oReturnObj["Model"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Name", oReturnObj["Name"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Product", oReturnObj["Product"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNodeWithAttribute ( retDoc, elem, "RequiresDaughterBoard", oReturnObj["RequiresDaughterBoard"].ToString(), "name", "Requires Daughterboard" );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "SerialNumber", oReturnObj["SerialNumber"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Status", oReturnObj["Status"].ToString() );
					}
					catch ( NullReferenceException ) {}
					try
					{
						XMLHelper.XmlCreateChildTextNode ( retDoc, elem, "Version", oReturnObj["Version"].ToString() );
					}
					catch ( NullReferenceException ) {}
					iCount++;
				}
			}
			return retDoc;
		}
	}
}
