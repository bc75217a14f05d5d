/*
 * Lists uppercase keys for USB controller inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_USBCONTROLLER {
	NONE,
	AVAILABILITY,
	DEVICEID,
	MANUFACTURER,
	NAME,
	STATUS
};
} //end namespace
