/*
 * Lists uppercase keys for refrigeration inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_REFRIGERATION {
	NONE,
	ACTIVECOOLING,
	AVAILABILITY,
	DEVICEID,
	NAME,
	PNPDEVICEID,
	STATUS
};
} //end namespace
