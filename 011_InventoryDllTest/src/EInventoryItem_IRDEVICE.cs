/*
 * Lists uppercase keys for IR device inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_IRDEVICE {
	NONE,
	AVAILABILITY,
	DEVICEID,
	MANUFACTURER,
	NAME,
	STATUS
};
} //end namespace
