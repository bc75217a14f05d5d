/*
 * Lists uppercase keys for pointing device inventory items; NONE is first, so the zero default
 * names no item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_POINTINGDEVICE {
	NONE,
	AVAILABILITY,
	DEVICEID,
	DEVICEINTERFACE,
	HARDWARETYPE,
	MANUFACTURER,
	NAME,
	NUMBEROFBUTTONS,
	TYPE,
	RESOLUTION,
	SAMPLERATE,
	STATUS
};
} //end namespace
