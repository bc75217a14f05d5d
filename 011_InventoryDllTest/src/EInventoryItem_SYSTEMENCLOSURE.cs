/*
 * Lists uppercase keys for system enclosure inventory items; NONE is first, so the zero default
 * names no item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_SYSTEMENCLOSURE {
	NONE,
	AUDIBLEALARM,
	CABLEMANAGEMENTSTRATEGY,
	HEATGENERATION,
	LOCKPRESENT,
	MANUFACTURER,
	MODEL,
	NAME,
	NUMBEROFPOWERCHORDS,
	STATUS,
	TAG,
	VISIBLEALARM
};
} //end namespace
