/*
 * Lists uppercase keys for SCSI controller inventory items; NONE is first, so the zero default
 * names no item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_SCSICONTROLLER {
	NONE,
	AVAILABILITY,
	CAPTION,
	DEVICEID,
	DRIVERNAME,
	HARDWAREVERSION,
	MANUFACTURER,
	MAXTRANSFERATE,
	NAME,
	PROTECTIONMANAGEMENT,
	PROTOCOLSUPPORTED,
	STATUS
};
} //end namespace
