/*
 * Collects monitor data from the WMI class Win32_DesktopMonitor into an XmlDocument, and also lets
 * single values be stored by key. CollectInfo runs the query through the base-class scope _OMS. It
 * builds one element per monitor and fills its child nodes through XMLHelper, which drops empty
 * values. SetSingleInfo works separately: it matches an upper-cased key against the
 * EInventoryItem_DISPLAY member names and a few WMI property names, then writes the value into a
 * private field behind a read-only property. The two paths share no state, and CollectInfo never
 * fills the fields.
 */
using System;
using System.Linq;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// Класс используется для определения параметров средств отображения информации: мониторы и видеокарты
    /// </summary>
    public class InventoryInfo_Display : InventoryInfo_Base
    {
        //Primitive Type properties
        private string _strAvailability = "";
        /// <summary>
        /// Every field starts as an empty string and changes only through SetSingleInfo, so each
        /// property reads "" until its key has been set.
        /// </summary>
        private string _strDevID = "";
        private string _strDisplayType = "";
        private string _strMan = "";
        private string _strMonType = "";
        private string _strName = "";
        private string _strPixX = "";
        private string _strPixY = "";
        private string _strHeight = "";
        private string _strWidth = "";
        private string _strStatus = "";

        //primitive type
        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strDevID; } }
        public string DisplayType { get { return _strDisplayType; } }
        public string Manufacturer { get { return _strMan; } }
        public string MonitorType { get { return _strMonType; } }
        public string Name { get { return _strName; } }
        /// <summary>
        /// PixelsX and PixelsY take the PixelsPerXLogicalInch and PixelsPerYLogicalInch keys, the
        /// values CollectInfo labels as pixels per inch; Height and Width take the screen size
        /// keys.
        /// </summary>
        public string PixelsX { get { return _strPixX; } }
        public string PixelsY { get { return _strPixY; } }
        public string Height { get { return _strHeight; } }
        public string Width { get { return _strWidth; } }
        public string Status { get { return _strStatus; } }

        public InventoryInfo_Display()
            : base()
        {
        }

        ~InventoryInfo_Display()
        {
        }

        /// <summary>
        /// Upper-cases the key and runs it through every if in turn rather than an else-if chain.
        /// An unknown key changes nothing, and a null key throws NullReferenceException from
        /// ToUpper.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            string strUpper = s.ToUpper();
            if (strUpper == EInventoryItem_DISPLAY.AVAILABILITY.ToString())
                _strAvailability = val;
            if (strUpper == EInventoryItem_DISPLAY.DEVICEID.ToString())
                _strDevID = val;
            if (strUpper == EInventoryItem_DISPLAY.DISPLAYTYPE.ToString())
                _strDisplayType = val;
            // The extra literal is the upper-cased element name CollectInfo writes, so
            // "MonitorManufacturer" and "Manufacturer" both land in _strMan; the
            // PixelsPer…LogicalInch, SCREENHEIGHT and SCREENWIDTH literals below work the same
            // way.
            if (strUpper == EInventoryItem_DISPLAY.MANUFACTURER.ToString() || strUpper=="MONITORMANUFACTURER")
                _strMan = val;
            if (strUpper == EInventoryItem_DISPLAY.MONITORTYPE.ToString())
                _strMonType = val;
            if (strUpper == EInventoryItem_DISPLAY.NAME.ToString())
                _strName = val;
            if (strUpper == EInventoryItem_DISPLAY.PIXELSX.ToString() || strUpper=="PIXELSPERXLOGICALINCH")
                _strPixX = val;
            if (strUpper == EInventoryItem_DISPLAY.PIXELSY.ToString() || strUpper=="PIXELSPERYLOGICALINCH")
                _strPixY = val;
            if (strUpper == EInventoryItem_DISPLAY.HEIGHT.ToString() || strUpper == "SCREENHEIGHT")
                _strHeight = val;
            if (strUpper == EInventoryItem_DISPLAY.WIDTH.ToString() || strUpper == "SCREENWIDTH")
                _strWidth = val;
            if (strUpper == EInventoryItem_DISPLAY.STATUS.ToString())
                _strStatus = val;
        }

        /// <summary>
        /// Returns null when the query finds no monitor. With exactly one monitor the root is ITEM
        /// name="DISPLAY" and the data nodes sit directly under it. With two or more, the root ITEM
        /// name="DISPLAY" holds ELEMENT children named "DISPLAY 1", "DISPLAY 2" and so on.
        /// </summary>
        public override XmlDocument CollectInfo()
        {
            //EE: select * from Win32_DesktopMonitor
            ObjectQuery oque = new ObjectQuery("select * from Win32_DesktopMonitor");
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(_OMS, oque);

            XmlDocument _doc = null;
            XmlElement _ITEM = null;

            ManagementObjectCollection moschildcol = searcher.Get();
            //Добавляем root элемент, если устройств этого класса больше одного
            if (moschildcol.Count > 0)
            {
                _doc = new XmlDocument();
                // The wrapper root is created only for several instances, and the loop reads a
                // null _ITEM as the signal to use the single-instance layout.
                if (moschildcol.Count > 1)
                {
                    _ITEM = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    _doc.AppendChild(_ITEM);
                    XMLHelper.XmlSetAttribute(_doc, _ITEM, "name", EInventoryItem_WMIClass.DISPLAY.ToString());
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
                        // strNum is set only in the nested layout, so with one monitor the name
                        // stays plain "DISPLAY"; for the second of three it becomes "DISPLAY 2".
                        strNum = " " + i.ToString();
                    }
                    else
                        ELEMENT = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());

                    XMLHelper.XmlSetAttribute(_doc, ELEMENT, "name", EInventoryItem_WMIClass.DISPLAY.ToString() + strNum);

                    // With a single monitor its element becomes the document root. An XmlDocument
                    // accepts only one root element, which is why this branch is reached only when
                    // _ITEM is null.
                    if (_ITEM != null)
                        _ITEM.AppendChild(ELEMENT);
                    else
                        _doc.AppendChild(ELEMENT);


                    //Используем шаблон try-catch для поиска возможных исключений

                    #region ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ

                    //Availibility и его переводчик "статус"
                    try
                    {
                        // A missing Availability value makes the unboxing cast throw
                        // NullReferenceException, and the catch swallows it so only this node is
                        // skipped. The numeric code is written as the text TranslateAvailability
                        // returns.
                        UInt16 sta = (UInt16)mo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Availability", WMICodeTranslator.TranslateAvailability(sta));
                    }
                    catch (System.NullReferenceException) { };

                    //DeviceId - уникальный код данного устройства/адрес на шине
                    try
                    {
                        // ToString on a null property throws NullReferenceException, which skips
                        // the node. A value that trims to empty or to the text "null" is dropped
                        // inside XMLHelper instead. The name attribute is a readable label, not
                        // the value.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "DeviceID", mo["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (System.NullReferenceException) { };

                    //DisplayType
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "DisplayType", mo["DisplayType"].ToString(), "name", "Display type");
                    }
                    catch (System.NullReferenceException) { };

                    //MonitorManufacturer
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "MonitorManufacturer", mo["MonitorManufacturer"].ToString(), "name", "Manufacturer");
                    }
                    catch (System.NullReferenceException) { };

                    //MonitorType
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "MonitorType", mo["MonitorType"].ToString(), "name", "Monitor type");
                    }
                    catch (System.NullReferenceException) { };

                    //Name 
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Name", mo["Name"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    //PixelsPerXLogicalInch
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "PixelsPerXLogicalInch", mo["PixelsPerXLogicalInch"].ToString(), "name", "Resolution along the X axis, pixels per inch");
                    }
                    catch (System.NullReferenceException) { };

                    //PixelsPerYLogicalInch
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "PixelsPerYLogicalInch", mo["PixelsPerYLogicalInch"].ToString(), "name", "Resolution along the Y axis, pixels per inch");
                    }
                    catch (System.NullReferenceException) { };

                    //ScreenHeight
                    try
                    {
                        // The resolution nodes above are per-inch densities, while ScreenHeight
                        // and ScreenWidth carry the logical pixel size of the display.
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "ScreenHeight", mo["ScreenHeight"].ToString(), "name", "Logical height of the display, pixels");
                    }
                    catch (System.NullReferenceException) { };

                    //ScreenWidth
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "ScreenWidth", mo["ScreenWidth"].ToString(), "name", "Logical width of the display, pixels");
                    }
                    catch (System.NullReferenceException) { };



                    //Status
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Status", mo["Status"].ToString());
                    }
                    catch (System.NullReferenceException) { };

                    #endregion ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ
                    // The counter advances for each instance even in the single-instance layout,
                    // where it is never read.
                    i += 1;
                }
            }

            return _doc;
        }//CollectInfo

    }

}
