/*
 * Collects cooling-device data from Win32_Refrigeration into an XmlDocument, and keeps single
 * values set by key. CollectInfo returns null when no device is found and makes the device element
 * the root when there is one. Otherwise it nests numbered ELEMENT entries under an ITEM root named
 * REFRIGERATION. Each WMI property is read in its own try block, so a null value drops only that
 * node. SetSingleInfo fills the private fields behind the read-only properties from the
 * EInventoryItem_REFRIGERATION names and touches nothing CollectInfo uses.
 */
using System;
using System.Linq;
using System.Management;
using System.Xml;


namespace InventoryDllTest
{
    /// <summary>
    /// Служит для сбора информации о присутствующих устройствах охлаждения (вентиляторы)
    /// </summary>
    public class InventoryInfo_Refrigeration : InventoryInfo_Base
    {
        //Primitive Type properties
        private string _strActiveCooling = "";                 
        private string _strAvailability = "";
        private string _strDeviceID = "";
        private string _strName = "";
        /// <summary>
        /// PNPDeviceID is kept apart from DeviceID because they come from different WMI properties,
        /// and CollectInfo writes both.
        /// </summary>
        private string _strPNPDeviceID = "";
        private string _strStatus = "";

        public string ActiveCooling { get { return _strActiveCooling; } }
        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strDeviceID; } }
        public string Name { get { return _strName; } }
        public string PNPDeviceID { get { return _strPNPDeviceID; } }
        public string Status { get { return _strStatus; } }


        //------------------------------------------------------------------------------------

        public InventoryInfo_Refrigeration() : base()
        {
        }

        ~InventoryInfo_Refrigeration()
        {
        }

        //------------------------------------------------------------------------------------

        public override void SetSingleInfo(string s, string val)
        {
            // Six keys, each the upper-cased form of an element name CollectInfo writes, for
            // example "ActiveCooling" becomes "ACTIVECOOLING". A key matching none is ignored.
            string strUpper = s.ToUpper();

            if (strUpper == EInventoryItem_REFRIGERATION.ACTIVECOOLING.ToString())
                _strActiveCooling = val;
            if (strUpper == EInventoryItem_REFRIGERATION.AVAILABILITY.ToString())
                _strAvailability = val;
            if (strUpper == EInventoryItem_REFRIGERATION.DEVICEID.ToString())
                _strDeviceID = val;
            if (strUpper == EInventoryItem_REFRIGERATION.NAME.ToString())
                _strName = val;
            if (strUpper == EInventoryItem_REFRIGERATION.PNPDEVICEID.ToString())
                _strPNPDeviceID = val;
            if (strUpper == EInventoryItem_REFRIGERATION.STATUS.ToString())
                _strStatus = val;
        }

        //------------------------------------------------------------------------------------

        public override XmlDocument CollectInfo()
        {
            //EE: select * from Win32_Refrigeration
            ObjectQuery oque = new ObjectQuery("select * from Win32_Refrigeration");
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(_OMS, oque);

            XmlDocument _doc = null;
            XmlElement _ITEM = null;

            ManagementObjectCollection moschildcol = searcher.Get();
            //Добавляем root элемент, если устройств этого класса больше одного
            if (moschildcol.Count > 0)
            {
                _doc = new XmlDocument();
                // The wrapper ITEM root appears only for two or more devices. Otherwise _ITEM
                // stays null and steers the loop to the flat layout.
                if (moschildcol.Count > 1)
                {
                    _ITEM = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    _doc.AppendChild(_ITEM);
                    XMLHelper.XmlSetAttribute(_doc, _ITEM, "name", EInventoryItem_WMIClass.REFRIGERATION.ToString());
                }

                int i=1;
                XmlElement ELEMENT;
                string strNum = ""; 
                foreach (ManagementObject mo in moschildcol)
                {
                    ELEMENT=null;

                    //Создаем и пристегиваем элемент:
                    if (_ITEM != null) 
                    {
                        ELEMENT = _doc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        // For the third of three devices the element is named "REFRIGERATION 3".
                        // With one device strNum stays empty and the name is just "REFRIGERATION".
                        strNum = " " + i.ToString();
                    }
                    else
                        ELEMENT = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());

                    XMLHelper.XmlSetAttribute(_doc, ELEMENT, "name", EInventoryItem_WMIClass.REFRIGERATION.ToString() + strNum);

                    if (_ITEM != null)
                        _ITEM.AppendChild(ELEMENT);
                    else
                        _doc.AppendChild(ELEMENT);
                    
                    //Используем шаблон try-catch для поиска возможных исключений

                    #region ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ
                    
                    //ActiveCooling
                    try
                    {
                        // ActiveCooling is a WMI boolean, so ToString yields "True" or "False",
                        // which is never blank and always produces a node when the value is
                        // present.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "ActiveCooling", mo["ActiveCooling"].ToString(), "name", "Device provides active cooling");
                    }
                    catch (System.NullReferenceException) { };

                    //Availibility и его переводчик "статус"
                    try
                    {
                        // A null Availability makes the UInt16 unboxing throw
                        // NullReferenceException, so the node is skipped.
                        UInt16 sta = (UInt16)mo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Availability", WMICodeTranslator.TranslateAvailability(sta));
                    }
                    catch (System.NullReferenceException) { };

                    //DeviceId - уникальный код данного устройства/адрес на шине
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "DeviceID", mo["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (System.NullReferenceException) { };

                    //Name 
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Name", mo["Name"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    //PNPDeviceID (с пояснением "идентификатор устройства PNP")
                    try
                    {
                        // The Plug and Play label keeps this node distinguishable from DeviceID in
                        // the output.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "PNPDeviceID", mo["PNPDeviceID"].ToString(), "name", "Windows Plug and Play device identifier");
                    }
                    catch (System.NullReferenceException) { };

                    //Status
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Status", mo["Status"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    #endregion ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ
                    // i advances for each device, and its value matters only in the nested layout.
                    i += 1;
                }
            }



            // Null when the collection was empty, since _doc is created only inside the Count > 0
            // branch.
            return _doc;
        }//CollectInfo


    }
}
