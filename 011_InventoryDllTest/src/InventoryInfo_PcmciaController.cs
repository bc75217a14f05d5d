/*
 * Collects PCMCIA controller data from Win32_PCMCIAController into an XmlDocument, and accepts
 * single values by key for the read-only properties. CollectInfo returns null when nothing is
 * found. Otherwise it builds one ITEM root for a single controller, or an ITEM root with numbered
 * ELEMENT children for several. Each entry is filled with Availability, DeviceID, Manufacturer,
 * Name and Status nodes through XMLHelper. SetSingleInfo is independent of CollectInfo and only
 * writes the private fields.
 */
using System;
using System.Linq;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// Класс для сбора информации о присутствующих PCMCIA-контроллерах
    /// </summary>
    public class InventoryInfo_PcmciaController : InventoryInfo_Base
    {
        //Primitive Type
        private string _strAvailability = "";
        /// <summary>
        /// The fields start empty and are written only by SetSingleInfo.
        /// </summary>
        private string _strDevID = "";
        private string _strMan = "";
        private string _strName = "";
        private string _strStatus = "";

        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strDevID; } }
        public string Manufacturer { get { return _strMan; } }
        public string Name { get { return _strName; } }
        public string Status { get { return _strStatus; } }

        public InventoryInfo_PcmciaController()
            : base()
        {
        }

        ~InventoryInfo_PcmciaController()
        {
        }

        /// <summary>
        /// The key is upper-cased before matching against the EInventoryItem_PCMCIA names, so
        /// "deviceid" and "DeviceID" both set DeviceID. Unknown keys are ignored, and a null key
        /// throws in ToUpper.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            string strUpper = s.ToUpper();
            if (strUpper == EInventoryItem_PCMCIA.AVAILABILITY.ToString())
                this._strAvailability = val;
            if (strUpper == EInventoryItem_PCMCIA.DEVICEID.ToString())
                this._strDevID = val;
            if (strUpper == EInventoryItem_PCMCIA.MANUFACTURER.ToString())
                this._strMan = val;
            if (strUpper == EInventoryItem_PCMCIA.NAME.ToString())
                this._strName = val;
            if (strUpper == EInventoryItem_PCMCIA.STATUS.ToString())
                this._strStatus = val;
        }

        public override XmlDocument CollectInfo()
        {
            //EE: select * from Win32_PCMCIAController
            ObjectQuery oque = new ObjectQuery("select * from Win32_PCMCIAController");
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(_OMS, oque);

            XmlDocument _doc = null;
            XmlElement _ITEM = null;

            // Get runs the WMI query against the base-class scope _OMS.
            ManagementObjectCollection moschildcol = searcher.Get();
            //Добавляем root элемент, если устройств этого класса больше одного
            if (moschildcol.Count > 0)
            {
                _doc = new XmlDocument();
                if (moschildcol.Count > 1)
                {
                    _ITEM = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    _doc.AppendChild(_ITEM);
                    // With two controllers the output is ITEM name="PCMCIA" holding ELEMENT
                    // name="PCMCIA 1" and ELEMENT name="PCMCIA 2".
                    XMLHelper.XmlSetAttribute(_doc, _ITEM, "name", EInventoryItem_WMIClass.PCMCIA.ToString());
                }

                int i = 1;
                XmlElement ELEMENT;
                string strNum = "";
                foreach (ManagementObject mo in moschildcol)
                {
                    ELEMENT = null;

                    //Создаем и пристегиваем элемент:
                    if (_ITEM != null)
                    {
                        ELEMENT = _doc.CreateElement(EInventoryItem_Main.ELEMENT.ToString());
                        strNum = " " + i.ToString();
                    }
                    else
                        ELEMENT = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());

                    XMLHelper.XmlSetAttribute(_doc, ELEMENT, "name", EInventoryItem_WMIClass.PCMCIA.ToString() + strNum);

                    if (_ITEM != null)
                        _ITEM.AppendChild(ELEMENT);
                    else
                        _doc.AppendChild(ELEMENT);


                    
                    //Используем шаблон try-catch для поиска возможных исключений

                    #region ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ

                    //Availibility и его переводчик "статус"
                    try
                    {
                        // Only NullReferenceException is caught in this class, so a null property
                        // value skips its node, while a ManagementException propagates out of
                        // CollectInfo.
                        UInt16 sta = (UInt16)mo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Availability", WMICodeTranslator.TranslateAvailability(sta));
                    }
                    catch (System.NullReferenceException) { };

                    //DeviceId - уникальный код данного устройства/адрес на шине
                    try
                    {
                        // DeviceID carries a "Device ID" label attribute, while Manufacturer, Name
                        // and Status are plain text nodes.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "DeviceID", mo["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (System.NullReferenceException) { };

                    //Manufacture (производитель)
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Manufacturer", mo["Manufacturer"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    //Name 
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Name", mo["Name"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    //Status
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Status", mo["Status"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    #endregion ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ

                    // i numbers the ELEMENT names and is read only when several controllers share
                    // the wrapper root.
                    i += 1;
                }
            }

            return _doc;
        }//CollectInfo

    }
}
