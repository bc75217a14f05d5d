/*
 * Lists uppercase keys for sound device inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_SOUND {
	NONE,
	AVAILABILITY,
	DEVICEID,
	MANUFACTURER,
	NAME,
	STATUS
};
} //end namespace
