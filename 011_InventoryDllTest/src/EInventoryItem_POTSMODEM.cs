/*
 * Lists uppercase keys for POTSMODEM inventory items, from answer mode to last reset time; NONE is
 * first, so the zero default names no item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_POTSMODEM {
	NONE,
	ANSWERMODE,
	ATTACHEDTO,
	AVAILABILITY,
	DEVICEID,
	DEVICETYPE,
	DIALTYPE,
	DRIVERDATE,
	MODEL,
	MODEMINFPATH,
	PORTSUBCLASS,
	PREFIX,
	PROVIDERNAME,
	RINGSBEFOREANSWER,
	STATUS,
	STRINGFORMAT,
	SUPPORTSCALLBACK,
	TIMEOFLASTRESET
};
} //end namespace
