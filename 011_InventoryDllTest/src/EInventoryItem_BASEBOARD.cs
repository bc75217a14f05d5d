/*
 * Lists uppercase keys for baseboard inventory items; NONE is first, so the zero default names no
 * item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_BASEBOARD {
	NONE,
	HOSTINGBOARD,
	MANUFACTURER,
	MODEL,
	NAME,
	PRODUCT,
	REQUIRESDAUGHTERBOARD,
	SERIALNUMBER,
	STATUS,
	VERSION
};
} //end namespace
