using System.Management; //for accessing WMI

namespace InventoryDllTest {
//INTERNAL USE ONLY
internal enum EInventoryItem_Main {
	/// <summary>
	/// Node names for the XML document. ITEM and ELEMENT become element tags through ToString.
	/// </summary>
	NONE,
	ROOT,
	HARDWARE,
	SOFTWARE,
	ITEM,
	ELEMENT
};
} //end namespace
