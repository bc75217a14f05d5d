/*
 * Lists uppercase keys for computer system inventory items, such as domain, memory and power
 * states; NONE is first, so the zero default names no item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_COMPUTERSYSTEM {
	NONE,
	BOOTUPSTATE,
	DOMAIN,
	DOMAINROLE,
	IRSUPPORTED,
	MANUFACTURER,
	MODEL,
	NAME,
	NUMBEROFPROCESSORS,
	POWERMGMNTSUPPORT,
	POWERSTATE,
	POWERSUPPLYSTATE,
	STATUS,
	SYSTEMTYPE,
	THERMALSTATE,
	TOTALPYSICALMEM,
	USERNAME,
	WAKEUPTYPE
};
} //end namespace
