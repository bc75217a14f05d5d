/*
 * Lists uppercase keys for fan inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_FAN {
	NONE,
	COOLING,
	AVAILABILITY,
	DEVICEID,
	NAME,
	PNPDEVICEID,
	STATUS,
	VARSPEED
};
} //end namespace
