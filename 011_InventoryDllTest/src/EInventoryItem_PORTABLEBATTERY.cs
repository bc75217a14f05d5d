/*
 * Lists uppercase keys for portable battery inventory items, from design capacity to charge times;
 * NONE is first, so the zero default names no item.
 */
using System.Management;


namespace InventoryDllTest {
public enum EInventoryItem_PORTABLEBATTERY {
	NONE,
	AVAILABILITY,
	STATUS,
	CHEMISTRY,
	DESIGNCAPACITY,
	DESIGNVOLTAGE,
	DEVICEID,
	MANUFACTURER,
	NAME,
	ESTIMATEDCHARGEREMAINING,
	ESTIMATEDRUNTIME,
	EXPECTEDLIFE,
	FULLCHARGECAPACITY,
	MAXRECHARGETIME,
	TIMEONBATTERY,
	TIMETOFULLCHARGE
};
} //end namespace
