/*
 * Lists uppercase keys for IDE controller inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_IDECONTROLLER {
	NONE,
	AVAILABILITY,
	CAPTION,
	DEVICEID,
	MANUFACTURER,
	MAXCONTROL,
	NAME,
	PROTOCOL,
	STATUS
};
} //end namespace
