/*
 * Lists uppercase keys for disk drive inventory items; NONE is first, so the zero default names no
 * item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_DISKDRIVE {
	NONE,
	AVAILABILITY,
	BYTES,
	DEVICEID,
	INDEX,
	INTERFACE,
	MANUFACTURER,
	MAXSIZE,
	MEDIATYPE,
	MODEL,
	NAME,
	STATUS
};
} //end namespace
