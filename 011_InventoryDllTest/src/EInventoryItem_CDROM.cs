/*
 * Lists uppercase keys for CD-ROM inventory items; NONE is first, so the zero default names no
 * item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_CDROM {
	NONE,
	AVAILABILITY,
	DEVICEID,
	DRIVE,
	DRIVEINTEGRITY,
	MANUFACTURER,
	MAXMEDIASIZE,
	MEDIATYPE,
	NAME,
	SIZE,
	STATUS
};
} //end namespace
