/*
 * Lists uppercase keys for processor inventory items, from architecture and clock speeds to
 * version; NONE is first, so the zero default names no item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_PROCESSOR {
	NONE,
	ARCHITECTURE,
	AVAILABILITY,
	CAPTION,
	CPUSTATUS,
	CURRENTCLOCKSPEED,
	CURRENTVOLTAGE,
	DEVICEID,
	FAMILY,
	MANUFACTURER,
	MAXCLOCKSPEED,
	NAME,
	PROCESSORID,
	PROCESSORTYPE,
	REVISION,
	ROLE,
	SOCKETDESIGNATION,
	STATUS,
	VERSION
};
} //end namespace
