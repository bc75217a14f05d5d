/*
 * Lists uppercase keys for parallel port inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_PARALLELPORT {
	NONE,
	AVAILABILITY,
	DEVICEID,
	NAME,
	STATUS
};
} //end namespace
