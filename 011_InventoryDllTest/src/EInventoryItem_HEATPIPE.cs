/*
 * Lists uppercase keys for heat pipe inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_HEATPIPE {
	NONE,
	COOLING,
	AVAILABILITY,
	DEVICEID,
	NAME,
	PNPDEVICEID,
	STATUS
};
} //end namespace
