/*
 * Collects sound-device data from Win32_SoundDevice into an XmlDocument, and stores single values
 * by key for the read-only properties. CollectInfo uses the same layout as the other collectors:
 * one ITEM root for a lone device, or numbered ELEMENT children under an ITEM root named SOUND. It
 * adds Availability, DeviceID, Manufacturer, ProductName and Status nodes, and skips each one when
 * its value is null or blank. SetSingleInfo maps keys to fields on its own and accepts PRODUCTNAME
 * as a second spelling for the name.
 */
using System;
using System.Linq;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// Используется для сбора информации о присутствующих звуковых устройствах
    /// </summary>
    public class InventoryInfo_Sound : InventoryInfo_Base
    {
        //Primitive Type properties
        private string _strAvailability = "";
        private string _strDevID = "";
        private string _strManufacturer = "";
        /// <summary>
        /// Filled from either the NAME key or PRODUCTNAME, the upper-cased element name CollectInfo
        /// uses; CollectInfo itself writes no Name node.
        /// </summary>
        private string _strName = "";
        private string _strStatus = "";

        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strDevID; } }
        public string Manufacturer { get { return _strManufacturer; } }
        public string Name { get { return _strName; } }
        public string Status { get { return _strStatus; } }

        //---------------------------------------------------------------------
        public InventoryInfo_Sound()
            : base()
        {
        }

        ~InventoryInfo_Sound()
        {
        }

        //---------------------------------------------------------------------
        public override void SetSingleInfo(string s, string val)
        {
            // Upper-casing makes matching case-insensitive: "ProductName" becomes "PRODUCTNAME"
            // and sets _strName. A null key throws here.
            string strUpper = s.ToUpper();

            if (strUpper == EInventoryItem_SOUND.AVAILABILITY.ToString())
                _strAvailability = val;
            if (strUpper == EInventoryItem_SOUND.DEVICEID.ToString())
                _strDevID = val;
            if (strUpper == EInventoryItem_SOUND.MANUFACTURER.ToString())
                _strManufacturer = val;
            if (strUpper == EInventoryItem_SOUND.NAME.ToString() || strUpper == "PRODUCTNAME")
                _strName = val;
            if (strUpper == EInventoryItem_SOUND.STATUS.ToString())
                _strStatus = val;


        }

        //---------------------------------------------------------------------
        public override XmlDocument CollectInfo()
        {
            //EE: select * from Win32_SoundDevice
            ObjectQuery oque = new ObjectQuery("select * from Win32_SoundDevice");
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(_OMS, oque);

            XmlDocument _doc = null;
            XmlElement _ITEM = null;

            ManagementObjectCollection moschildcol = searcher.Get();
            //Добавляем root элемент, если устройств этого класса больше одного
            if (moschildcol.Count > 0)
            {
                _doc = new XmlDocument();
                // Two sound devices give ITEM name="SOUND" with ELEMENT name="SOUND 1" and "SOUND
                // 2"; one device gives a single ITEM name="SOUND" root.
                if (moschildcol.Count > 1)
                {
                    _ITEM = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    _doc.AppendChild(_ITEM);
                    XMLHelper.XmlSetAttribute(_doc, _ITEM, "name", EInventoryItem_WMIClass.SOUND.ToString());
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

                    XMLHelper.XmlSetAttribute(_doc, ELEMENT, "name", EInventoryItem_WMIClass.SOUND.ToString() + strNum);

                    // A lone device's element becomes the document root, and an XmlDocument allows
                    // only one, so the single-device path appends exactly once.
                    if (_ITEM != null)
                        _ITEM.AppendChild(ELEMENT);
                    else
                        _doc.AppendChild(ELEMENT);

                    //Используем шаблон try-catch для поиска возможных исключений

                    #region ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ

                    //Availibility и его переводчик "статус"
                    try
                    {
                        // The cast unboxes straight to UInt16, so a null value throws
                        // NullReferenceException and the node is skipped.
                        UInt16 sta = (UInt16)mo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Availability", WMICodeTranslator.TranslateAvailability(sta));
                    }
                    catch (System.NullReferenceException) { };


                    //DeviceID
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "DeviceID", mo["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (System.NullReferenceException) { };

                    //Manufacturer
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Manufacturer", mo["Manufacturer"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    //ProductName
                    try
                    {
                        // ProductName is written with a "Product name" label, while Manufacturer
                        // and Status use the unlabelled helper.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "ProductName", mo["ProductName"].ToString(), "name", "Product name");
                    }
                    catch (System.NullReferenceException) { };

                    //Status
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Status", mo["Status"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    #endregion ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ
                    // i only feeds the numbered names in the nested layout.
                    i += 1;
                }
            }



            // _doc is null when the query found no sound devices.
            return _doc;
        }//CollectInfo


    }



}
