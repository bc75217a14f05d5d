/*
 * Lists uppercase keys for keyboard inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_KEYBOARD {
	NONE,
	AVAILABILITY,
	DEVICEID,
	LAYOUT,
	NAME,
	NUMFUNCKEYS,
	STATUS
};
} //end namespace
