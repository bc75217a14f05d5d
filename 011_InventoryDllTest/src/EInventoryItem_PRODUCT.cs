/*
 * Lists uppercase keys for installed product items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_PRODUCT {
	NONE,
	INSTALLLOCATION,
	VENDOR,
	NAME,
	VERSION,
	UNINSTALLSTRING
};
} //end namespace
