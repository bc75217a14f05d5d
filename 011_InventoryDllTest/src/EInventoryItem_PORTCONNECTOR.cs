/*
 * Lists uppercase keys for port connector inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_PORTCONNECTOR {
	NONE,
	INTERNALREFERENCEDESIGNATOR,
	NAME,
	POWEREDON,
	STATUS
};
} //end namespace
