using System.Management; 
using System.Xml;      // XML
using Microsoft.Win32; // Registry
namespace InventoryDllTest
{
	public abstract class InventoryInfo_Base
	{
		/// Wrapper around a server side scope which is 
		/// used to retrieve server side managed objects
		protected ManagementScope _OMS;	
		protected XmlElement _rootElem;  // the overall root element 
		
		public abstract XmlDocument CollectInfo();
		// set the value of a single parameter of this inventory category to a 
		// given value
		public abstract void SetSingleInfo(string s, string val);
		
		public InventoryInfo_Base(){}
		~InventoryInfo_Base(){} 
		/// Trims the leading and trailing whitespaces off a string
		/// This is used to get rid of the extra spaces in WMI query results
		private string Trim(string src)
		{
			// Only the ' ' character counts as blank, so tabs and newlines stay. An empty string
			// returns "".
			bool allBlanks = true;

			int i = 0;
			for (; i < src.Length; i++)
			{
				if (src[i] != ' ')
				{
					allBlanks = false;
					break;
				}
			}
			if (allBlanks) return "";

			// A non-blank exists, so this scan stops at or after i.
			int j = src.Length - 1;
			for (; j >= 0; j--)
			{
				if (src[j] != ' ')
				{
					break;
				}
			}
			// For "  ab ", i = 2 and j = 3, so the length is 2 and the result is "ab".
			return src.Substring(i, j - i + 1);
		}// end Trim
	} // end of class InventoryInfo_Base
		
}
