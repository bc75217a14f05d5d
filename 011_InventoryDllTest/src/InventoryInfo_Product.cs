/*
 * Lists installed software by reading the subkeys of the machine-wide Uninstall registry key.
 * CollectInfo walks each subkey and loads its display name, publisher, version, install location
 * and uninstall command into the private fields. It puts fixed text in place of missing values and
 * appends one element per program to an XmlDocument. The same fields back the read-only properties
 * and are the target of SetSingleInfo, so after CollectInfo they hold whatever the last subkey
 * read left in them.
 */
using System;
using System.ComponentModel;
using System.Management;
using System.Xml;
using Microsoft.Win32;

namespace InventoryDllTest
{
	public class InventoryInfo_Product : 
		InventoryInfo_Base
	{
		//HKLM\Software\Microsoft\Windows\CurrentVersion\Uninstall\

		#region Data Members
		private string _strInstallLocation = "";
		private string _strVendor = "";
		private string _strName ="";
		private string _strVersion = "";
		private string _strUninstall = "";
		#endregion

		#region Properties

		public string InstallLocation
		{
			get
			{
				return _strInstallLocation;
			}
		}

		public string Vendor
		{
			get
			{
				return _strVendor;
			}
		}

		public string Name
		{
			get
			{
				return _strName;
			}
		}

		public string Version
		{
			get
			{
				return _strVersion;
			}
		}

		public string UninstallString
		{
			get
			{
				return _strUninstall;
			}
		}
		#endregion

		#region functions
		public InventoryInfo_Product()
		{
		}

		~InventoryInfo_Product()
		{
		}

		/// <summary>
		/// Every check runs because none returns, but the uppercased key can equal at most one
		/// EInventoryItem_PRODUCT name; unknown keys change nothing.
		/// </summary>
		public override void SetSingleInfo ( string s, string val )
		{
			s = s.ToUpper();
			if ( s == EInventoryItem_PRODUCT.INSTALLLOCATION.ToString() )
			{
				_strInstallLocation = val;
			}
			if ( s == EInventoryItem_PRODUCT.NAME.ToString() )
			{
				_strName = val;
			}
			if ( s == EInventoryItem_PRODUCT.VENDOR.ToString() )
			{
				_strVendor = val;
			}
			if ( s == EInventoryItem_PRODUCT.VERSION.ToString() )
			{
				_strVersion = val;
			}
			if ( s == EInventoryItem_PRODUCT.UNINSTALLSTRING.ToString() )
			{
				_strUninstall = val;
			}
		}

		public override XmlDocument CollectInfo()
		{
			XmlDocument retDoc = null;
			XmlElement rootElem = null;

			RegistryKey rk = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Uninstall");
			// With no subkeys, retDoc stays null. With more than one, an ITEM root named PRODUCT
			// is added, since a document can have only one root element.
			if ( rk.GetSubKeyNames().Length > 0 )
			{
				retDoc = new XmlDocument();
			}
			if ( rk.GetSubKeyNames().Length > 1 )
			{
				rootElem = retDoc.CreateElement ( EInventoryItem_Main.ITEM.ToString() );
				retDoc.AppendChild ( rootElem );
				XMLHelper.XmlSetAttribute( retDoc, rootElem, "name", EInventoryItem_WMIClass.PRODUCT.ToString() );
			}
			int iCount = 0;
			foreach ( string s in rk.GetSubKeyNames() )
			{
				// Any failure while reading one subkey, such as a value that fails its string
				// cast, skips that program and the loop moves on.
				try
				{
					// Counting happens before any skip, so numbering follows subkey position: if
					// the second subkey is skipped, the third program's element is named "PRODUCT
					// 3".
					iCount++;
					RegistryKey rkSub = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\"+s);
					_strInstallLocation = (string)rkSub.GetValue("InstallLocation");
					if ( _strInstallLocation == null || _strInstallLocation == "")
					{
						_strInstallLocation = "no install path found";
					}
					_strVendor = (string)rkSub.GetValue("Publisher");
					if ( _strVendor == null || _strVendor == "" )
					{
						_strVendor = "Unknown vendor";
					}
					_strName = (string)rkSub.GetValue("DisplayName");
					// Entries with no display name, or whose name starts with '{', are left out of
					// the document.
					if ( _strName == null || _strName == "" )
					{
						continue;
					}
					if ( _strName[0] == '{' )
					{
						continue;
					}
					_strVersion = (string)rkSub.GetValue("DisplayVersion");
					// Falls back to a numeric Version value, written in decimal, only when it is
					// stored as a 32-bit integer; any other type leaves the placeholder text set
					// below.
					if ( _strVersion == null || _strVersion == "" )
					{
						object oVersion = rkSub.GetValue("Version");
						if ( oVersion is Int32 )
						{
							_strVersion = ((Int32)oVersion).ToString();
						}
					}
				
					if ( _strVersion == null  || _strVersion == "")
					{
						_strVersion = "no version found";
					}
					_strUninstall = (string)rkSub.GetValue("UninstallString");
					if ( _strUninstall == null || _strUninstall == "")
					{
						_strUninstall = "no uninstall string found";
					}
					rkSub.Close();
					XmlElement elem = null;
					string postfix = "";
					if ( rootElem != null )
					{
						elem = retDoc.CreateElement ( EInventoryItem_Main.ELEMENT.ToString() );
						postfix = " " + iCount.ToString();
					}
					else
					{
						elem = retDoc.CreateElement ( EInventoryItem_Main.ITEM.ToString() );
					}
						
					XMLHelper.XmlSetAttribute ( retDoc, elem, "name", EInventoryItem_WMIClass.PRODUCT.ToString() + postfix );
					if ( rootElem != null )
					{
						rootElem.AppendChild ( elem );
					}
					else
					{
						retDoc.AppendChild ( elem );
					}
					XMLHelper.XmlCreateChildTextNode ( retDoc, elem, EInventoryItem_PRODUCT.INSTALLLOCATION.ToString(), _strInstallLocation );	
					XMLHelper.XmlCreateChildTextNode ( retDoc, elem, EInventoryItem_PRODUCT.VENDOR.ToString(), _strVendor );
					XMLHelper.XmlCreateChildTextNode ( retDoc, elem, EInventoryItem_PRODUCT.NAME.ToString(), _strName );
					XMLHelper.XmlCreateChildTextNode ( retDoc, elem, EInventoryItem_PRODUCT.VERSION.ToString(), _strVersion );
					XMLHelper.XmlCreateChildTextNode ( retDoc, elem, EInventoryItem_PRODUCT.UNINSTALLSTRING.ToString(), _strUninstall );
				}
				catch ( Exception ){}
			}
			rk.Close();
			return retDoc;
		}
		#endregion
	}
}
