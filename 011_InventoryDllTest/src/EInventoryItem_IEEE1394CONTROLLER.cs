/*
 * Lists uppercase keys for IEEE 1394 controller items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_IEEE1394CONTROLLER {
	NONE,
	AVAILABILITY,
	DEVICEID,
	MANUFACTURER,
	NAME,
	STATUS
};
} //end namespace
