/*
 * Lists uppercase keys for serial port inventory items; NONE comes first as the zero default.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_SERIALPORT {
	NONE,
	AVAILABILITY,
	DEVICEID,
	MAXBAUDRATE,
	NAME,
	PROTOCOLSUPPORTED,
	PROVIDERTYPE,
	STATUS
};
} //end namespace
