/*
 * Reads battery data from WMI into XML and also holds battery values as strings that are set one
 * key at a time. CollectInfo queries Win32_Battery through _OMS and returns null when nothing is
 * found; otherwise it returns a new XmlDocument with one element per battery and one child per
 * non-null property. SetSingleInfo upper-cases a key, matches it to an EInventoryItem_BATTERY name
 * and stores the value in the matching field, which a read-only property returns. The two paths
 * share no state: CollectInfo never writes the fields.
 */
using System;
using System.Management;

using System.Xml;

namespace InventoryDllTest {
/// <summary>
/// SetSingleInfo compares upper-cased keys against these names through ToString, so a key must
/// spell a member exactly, for example "DESIGNVOLTAGE".
/// </summary>
public enum EInventoryItem_BATTERY {
	NONE,
	AVAILABILITY,
	RECHARGETIME,
	STATUS,
	CHEMISTRY,
	DESIGNCAPACITY,
	DESIGNVOLTAGE,
	DEVICEID,
	ESTIMATEDCHARGEREMAINING,
	ESTIMATEDRUNTIME,
	EXPECTEDBATTERYLIFE,
	EXPECTEDLIFE,
	FULLCHARGECAPACITY,
	MAXRECHARGETIME,
	NAME,
	TIMEONBATTERY,
	TIMETOFULLCHARGE
};

/// <summary>
/// Each value is stored as a string exactly as given to SetSingleInfo, with no parsing or unit
/// conversion.
/// </summary>
public class InventoryInfo_Battery : InventoryInfo_Base {
	//members, private
	private string _strAvailability = "";
	/// <summary>
	/// Every field starts as "", so a property never returns null unless SetSingleInfo was handed a
	/// null value.
	/// </summary>
	private string _strBatteryRechargeTime = "";
	private string _strBatteryStatus = "";
	private string _strChemistry = "";
	private string _strDesignCapacity = "";
	private string _strDesignVoltage = "";
	private string _strDeviceID = "";
	private string _strEstimatedChargeRemaining = "";
	private string _strEstimatedRunTime = "";
	private string _strExpectedBatteryLife = "";
	private string _strExpectedLife = "";
	private string _strFullChargeCapacity = "";
	private string _strMaxRechargeTime = "";
	private string _strName = "";
	private string _strTimeOnBattery = "";
	private string _strTimeToFullCharge = "";

	//members, public
	public string Availability {
		get {
			return _strAvailability;
		}
	}

	/// <summary>
	/// Filled by the key RECHARGETIME or BATTERYRECHARGETIME.
	/// </summary>
	public string BatteryRechargeTime {
		get {
			return _strBatteryRechargeTime;
		}
	}

	/// <summary>
	/// Filled by the key STATUS or BATTERYSTATUS.
	/// </summary>
	public string BatteryStatus {
		get {
			return _strBatteryStatus;
		}
	}

	public string Chemistry {
		get {
			return _strChemistry;
		}
	}

	public string DesignCapacity {
		get {
			return _strDesignCapacity;
		}
	}

	public string DesignVoltage {
		get {
			return _strDesignVoltage;
		}
	}

	/// <summary>
	/// Setting DEVICEID also overwrites Name with the same value.
	/// </summary>
	public string DeviceID {
		get {
			return _strDeviceID;
		}
	}

	public string EstimatedChargeRemaining {
		get {
			return _strEstimatedChargeRemaining;
		}
	}

	public string EstimatedRunTime {
		get {
			return _strEstimatedRunTime;
		}
	}

	public string ExpectedBatteryLife {
		get {
			return _strExpectedBatteryLife;
		}
	}

	public string ExpectedLife {
		get {
			return _strExpectedLife;
		}
	}

	public string FullChargeCapacity {
		get {
			return _strFullChargeCapacity;
		}
	}

	public string MaxRechargeTime {
		get {
			return _strMaxRechargeTime;
		}
	}

	/// <summary>
	/// Only the DEVICEID key writes this; a NAME key leaves it unchanged.
	/// </summary>
	public string Name {
		get {
			return _strName;
		}
	}

	public string TimeOnBattery {
		get {
			return _strTimeOnBattery;
		}
	}

	public string TimeToFullCharge {
		get {
			return _strTimeToFullCharge;
		}
	}

	//constructor
	public InventoryInfo_Battery() {
	} //end constructor, InventoryInfo_Battery

	//destructor
	~InventoryInfo_Battery() {
	} //end deconstructor, InventoryInfo_Battery

	//setting only 1 property for this instance
	public override void SetSingleInfo(string s, string val) {
		// Upper-casing makes the match case-insensitive, so "DeviceId" becomes "DEVICEID"; a null
		// key throws NullReferenceException here.
		s = s.ToUpper();

		// The enum names are distinct, so at most one branch matches; an unknown key falls through
		// and changes nothing.
		if (s == EInventoryItem_BATTERY.AVAILABILITY.ToString()) {
			_strAvailability = val;
		}

		if (s == EInventoryItem_BATTERY.CHEMISTRY.ToString()) {
			_strChemistry = val;
		}

		if (s == EInventoryItem_BATTERY.DESIGNCAPACITY.ToString()) {
			_strDesignCapacity = val;
		}

		if (s == EInventoryItem_BATTERY.DESIGNVOLTAGE.ToString()) {
			_strDesignVoltage = val;
		}

		// A call with ("deviceid", "X") leaves both DeviceID and Name as "X".
		if (s == EInventoryItem_BATTERY.DEVICEID.ToString()) {
			_strDeviceID = val;
			_strName = val;
		}

		if (s == EInventoryItem_BATTERY.ESTIMATEDCHARGEREMAINING.ToString()) {
			_strEstimatedChargeRemaining = val;
		}

		if (s == EInventoryItem_BATTERY.ESTIMATEDRUNTIME.ToString()) {
			_strEstimatedRunTime = val;
		}

		if (s == EInventoryItem_BATTERY.EXPECTEDBATTERYLIFE.ToString()) {
			_strExpectedBatteryLife = val;
		}

		if (s == EInventoryItem_BATTERY.EXPECTEDLIFE.ToString()) {
			_strExpectedLife = val;
		}

		if (s == EInventoryItem_BATTERY.FULLCHARGECAPACITY.ToString()) {
			_strFullChargeCapacity = val;
		}

		if (s == EInventoryItem_BATTERY.MAXRECHARGETIME.ToString()) {
			_strMaxRechargeTime = val;
		}

		// Returning here means a NAME key stores nothing, so Name can only follow DeviceID.
		if (s == EInventoryItem_BATTERY.NAME.ToString()) {
			return;
		}

		// Accepts the short enum name or the name with a BATTERY prefix, so either spelling
		// reaches the same field.
		if (s == EInventoryItem_BATTERY.RECHARGETIME.ToString() || s == "BATTERYRECHARGETIME") {
			_strBatteryRechargeTime = val;
		}

		if (s == EInventoryItem_BATTERY.STATUS.ToString() || s == "BATTERYSTATUS") {
			_strBatteryStatus = val;
		}

		if (s == EInventoryItem_BATTERY.TIMEONBATTERY.ToString()) {
			_strTimeOnBattery = val;
		}

		if (s == EInventoryItem_BATTERY.TIMETOFULLCHARGE.ToString()) {
			_strTimeToFullCharge = val;
		}

	} //end method, SetSingleInfo, InventoryInfo_Battery

	//collecting all information for this instance
	public override System.Xml.XmlDocument CollectInfo() {
		// Selects every property of every Win32_Battery instance.
		ObjectQuery oquery = new ObjectQuery("select * from Win32_Battery");
		ManagementObjectSearcher moSearcher = new ManagementObjectSearcher(_OMS,oquery);
		// Stays null when the query finds no battery, and that null is what the caller gets back.
		XmlDocument docNew = null;
		XmlElement rootNew = null;

		// Running Get executes the query; Count is read from the results twice below.
		ManagementObjectCollection collection = moSearcher.Get();

		//if there are contents for this class in WMI
		if (collection.Count>0) {
			docNew = new XmlDocument();

			// An XmlDocument takes only one root element, so with two or more batteries a wrapping
			// ITEM named BATTERY becomes the root and each battery is an ELEMENT inside it; with
			// one battery its ITEM is the root itself.
			if (collection.Count>1) {
				rootNew = docNew.CreateElement(EInventoryItem_Main.ITEM.ToString());
				docNew.AppendChild(rootNew); //append the <item></item> node to the top <inventory></inventory>
				XMLHelper.XmlSetAttribute(docNew,rootNew,
					"name",EInventoryItem_WMIClass.BATTERY.ToString());
			}
		} else
			return docNew;

		// Counts from 1 to number the ELEMENT names in enumeration order.
		int iOccurence=1;
		// Stays empty for a single battery, so that element is named just "BATTERY".
		string basename="";
		foreach (ManagementObject obj in collection) {
			XmlElement eleNew=null; //defines an element as well as its parent list for this WMI class
			if (rootNew!=null) {
				eleNew = docNew.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
				// Two batteries give the names "BATTERY 1" and "BATTERY 2".
				basename=" "+iOccurence.ToString();
			}
			else {
				eleNew = docNew.CreateElement(EInventoryItem_Main.ITEM.ToString());
			}

			//set unique node name, basename+1
			XMLHelper.XmlSetAttribute(docNew,eleNew,
						"name",EInventoryItem_WMIClass.BATTERY.ToString()+basename);

			//appending the element
			if (rootNew!=null) 
				rootNew.AppendChild(eleNew);
			else
				docNew.AppendChild(eleNew);

			//setting values
			try {
				// Unboxing a null property to UInt16 throws NullReferenceException, which the
				// catch swallows, so the Availability child is simply left out.
				UInt16 Availability_Code=(UInt16)obj["Availability"];
				XMLHelper.XmlCreateChildTextNode(docNew,eleNew,"Availability",
					WMICodeTranslator.TranslateAvailability(Availability_Code));
			} catch (NullReferenceException) {
			}

			// Each property has its own try, so a null value makes ToString throw and skips only
			// that child while the other properties are still written.
			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"BatteryRechargeTime",obj["BatteryRechargeTime"].ToString(),
					"name","Battery recharge time");
			} catch (NullReferenceException){
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"BatteryStatus",obj["BatteryStatus"].ToString(),
					"name","Status of battery");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNode(
					docNew,eleNew,
					"Chemistry",obj["Chemistry"].ToString());
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"DesignCapacity",obj["DesignCapacity"].ToString(),
					"name","Design capacity");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"DesignVoltage",obj["DesignVoltage"].ToString(),
					"name","Design voltage");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"DeviceID",obj["DeviceID"].ToString(),

					"name","Device ID");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"EstimatedChargeRemaining",obj["EstimatedChargeRemaining"].ToString(),
					"name","Estimated time until battery is fully recharged");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"EstimatedRunTime",obj["EstimatedRunTime"].ToString(),
					"name","Estimate in minutes of the time to battery charge depletion");
			} catch (NullReferenceException){
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"ExpectedBatteryLife",obj["ExpectedBatteryLife"].ToString(),
					"name",
					"Amount of time it takes to completely drain the battery after it has been fully charged");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"ExpectedLife",obj["ExpectedLife"].ToString(),
					"name",
					"Battery's expected lifetime");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"FullChargeCapacity",obj["FullChargeCapacity"].ToString(),
					"name",
					"Full charge capacity");
			}  catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"MaxRechargeTime",obj["MaxRechargeTime"].ToString(),
					"name",
					"Maximum time, in minutes, to fully charge the battery");
			} catch (NullReferenceException) {
			}

			// Name and Chemistry are written as plain text nodes, with no descriptive name
			// attribute.
			try {
				XMLHelper.XmlCreateChildTextNode(
					docNew,eleNew,
					"Name",obj["Name"].ToString());
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"TimeOnBattery",obj["TimeOnBattery"].ToString(),
					"name",
					"Elapsed time in seconds since UPS last switched to battery power");
			} catch (NullReferenceException) {
			}

			try {
				XMLHelper.XmlCreateChildTextNodeWithAttribute(
					docNew,eleNew,
					"TimeToFullCharge",obj["TimeToFullCharge"].ToString(),
					"name","Remaining time to charge the battery fully");
			} catch (NullReferenceException) {
			}

			// Incremented per battery after its element is built, so the next ELEMENT gets the
			// next number.
			iOccurence++;
		} //end iterating thru each hit in WMI for this class

		// The fields of this instance are left untouched; all collected data exists only in the
		// returned document.
		return docNew;
	} //end method, CollectInfo, InventoryInfo_Battery
} //end class, InventoryInfo_Battery
} //end namespace
