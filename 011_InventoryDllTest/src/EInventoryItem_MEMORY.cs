/*
 * Lists uppercase keys for memory inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_MEMORY {
	NONE,
	CAPACITY,
	FORMFACTOR,
	HOTSWAPABLE,
	LABEL,
	MANUFACTURER,
	MODEL,
	NAME,
	SERIAL,
	SPEED,
	TYPE
};
} //end namespace
