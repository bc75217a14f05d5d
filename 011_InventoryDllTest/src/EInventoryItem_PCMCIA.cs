/*
 * Lists uppercase keys for PCMCIA inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_PCMCIA {
	NONE,
	AVAILABILITY,
	DEVICEID,
	MANUFACTURER,
	NAME,
	STATUS
};
} //end namespace
