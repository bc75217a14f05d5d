/*
 * Lists uppercase keys for display inventory items; NONE is first, so the zero default names no
 * item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_DISPLAY {
	NONE,
	AVAILABILITY,
	DEVICEID,
	DISPLAYTYPE,
	MANUFACTURER,
	MONITORTYPE,
	NAME,
	PIXELSX,
	PIXELSY,
	HEIGHT,
	WIDTH,
	STATUS
};
} //end namespace
