/*
 * Collects IEEE 1394 controller data from Win32_1394Controller into an XmlDocument, and stores
 * single values by key through SetSingleInfo. The output uses the same layout as the other device
 * classes: one root element for a single controller, or an ITEM root with ELEMENT children for
 * several. Also defines XMLHelper, the internal static helpers every collector here uses to add
 * attributes and child text nodes. Its text-node methods trim the content and skip empty values,
 * which keeps absent WMI properties out of the output.
 */
using System;
using System.Linq;
using System.Management;
using System.Xml;

namespace InventoryDllTest
{
    /// <summary>
    /// Used for collecting information about IEEE 1394 hardware (Firewire-devices)
    /// </summary>
    public class InventoryInfo_IEEE1394Controller : InventoryInfo_Base
    {
        //Primitive Type properties
        private string _strAvailability = "";
        private string _strDeviceID = "";
        private string _strMan = "";
        private string _strName = "";
        private string _strStatus = "";

        public string Availability { get { return _strAvailability; } }
        public string DeviceID { get { return _strDeviceID; } }
        public string Manufacturer { get { return _strMan; } }
        public string Name { get { return _strName; } }
        public string Status { get { return _strStatus; } }

        public InventoryInfo_IEEE1394Controller()
            : base()
        {
        }

        ~InventoryInfo_IEEE1394Controller()
        {
        }

        /// <summary>
        /// The five keys are the upper-cased forms of the element names CollectInfo writes, so
        /// "DeviceID" becomes "DEVICEID" and sets _strDeviceID; a key matching none is ignored.
        /// </summary>
        public override void SetSingleInfo(string s, string val)
        {
            string strUpper = s.ToUpper();

            if (strUpper == EInventoryItem_IEEE1394CONTROLLER.AVAILABILITY.ToString())
                _strAvailability = val;
            if (strUpper == EInventoryItem_IEEE1394CONTROLLER.DEVICEID.ToString())
                _strDeviceID = val;
            if (strUpper == EInventoryItem_IEEE1394CONTROLLER.MANUFACTURER.ToString())
                _strMan = val;
            if (strUpper == EInventoryItem_IEEE1394CONTROLLER.NAME.ToString())
                _strName = val;
            if (strUpper == EInventoryItem_IEEE1394CONTROLLER.STATUS.ToString())
                _strStatus = val;
        }

        /// <summary>
        /// Returns null for no controllers and a single ITEM root named IEEE1394CONTROLLER for one.
        /// For several it returns numbered ELEMENT children such as "IEEE1394CONTROLLER 2" under a
        /// shared ITEM root.
        /// </summary>
        public override XmlDocument CollectInfo()
        {
            ObjectQuery oque = new ObjectQuery("select * from Win32_1394Controller");
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(_OMS, oque);

            XmlDocument _doc = null;
            XmlElement _ITEM = null;

            ManagementObjectCollection moschildcol = searcher.Get();
            //Добавляем root элемент, если устройств этого класса больше одного
            if (moschildcol.Count > 0)
            {
                _doc = new XmlDocument();
                if (moschildcol.Count > 1)
                {
                    _ITEM = _doc.CreateElement(EInventoryItem_Main.ITEM.ToString());
                    _doc.AppendChild(_ITEM);
                    XMLHelper.XmlSetAttribute(_doc, _ITEM, "name", EInventoryItem_WMIClass.IEEE1394CONTROLLER.ToString());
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

                    XMLHelper.XmlSetAttribute(_doc, ELEMENT, "name", EInventoryItem_WMIClass.IEEE1394CONTROLLER.ToString() + strNum);

                    if (_ITEM != null)
                        _ITEM.AppendChild(ELEMENT);
                    else
                        _doc.AppendChild(ELEMENT);

                    //Используем шаблон try-catch для поиска возможных исключений

                    #region ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ

                    //Availibility и его переводчик "статус"
                    try
                    {
                        // ManagementException is caught here and on every property below, besides
                        // NullReferenceException for a null value. A property the instance doesn't
                        // expose is therefore skipped instead of ending the loop.
                        UInt16 sta = (UInt16)mo["Availability"];
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Availability", WMICodeTranslator.TranslateAvailability(sta));
                    }
                    catch (System.NullReferenceException) { }
                    catch (System.Management.ManagementException) { };

                    //DeviceId - уникальный код данного устройства/адрес на шине
                    try
                    {
                        XMLHelper.XmlCreateChildTextNodeWithAttribute(_doc, ELEMENT, "DeviceID", mo["DeviceID"].ToString(), "name", "Device ID");
                    }
                    catch (System.NullReferenceException) { }
                    catch (System.Management.ManagementException) { };

                    //Manufacture (производитель)
                    try
                    {
                        // Manufacturer and Name are written without a label attribute, through the
                        // plain text-node helper.
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Manufacturer", mo["Manufacturer"].ToString());
                    }
                    catch (System.NullReferenceException) { }
                    catch (System.Management.ManagementException) { };

                    //Name - обычно содержит имя производителя
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Name", mo["Name"].ToString());
                    }
                    catch (System.NullReferenceException) { }
                    catch (System.Management.ManagementException) { };

                    //Status
                    try
                    {
                        XMLHelper.XmlCreateChildTextNode(_doc, ELEMENT, "Status", mo["Status"].ToString());
                    }
                    catch (System.NullReferenceException) { }
                    catch (System.Management.ManagementException) { };

                    #endregion ИНФОРМАЦИЯ ОБ ОБОРУДОВАНИИ
                    i += 1;
                }
            }



            return _doc;
        }//CollectInfo



    }

    /// <summary>
    /// Stateless helpers that take the owning XmlDocument explicitly, because nodes and attributes
    /// have to be created by the document they will be appended into.
    /// </summary>
    internal class XMLHelper
    {
        /// <summary>
        /// Parses s into a new document through the InnerXml setter; malformed XML throws
        /// XmlException there.
        /// </summary>
        public static XmlDocument StringToXMLDoc(string s)
        {
            XmlDocument _doc = new XmlDocument();
            _doc.InnerXml = s;
            return _doc;
        }



        /// <summary>
        /// Creates the attribute with its trimmed value as a text child and appends it, replacing
        /// any attribute of the same name. node must be an element, since Attributes is null for
        /// most other node types. A null attributeValue throws in Trim.
        /// </summary>
        public static void XmlSetAttribute(XmlDocument doc, XmlNode node, string attributeName, string attributeValue)
        {
            XmlAttribute attr = doc.CreateAttribute(attributeName);
            XmlText attrValue = doc.CreateTextNode(Trim(attributeValue));
            attr.AppendChild(attrValue);
            node.Attributes.Append(attr);
        }

        //Узел заказчику с атрибутом
        public static XmlElement XmlCreateChildTextNodeWithAttribute(XmlDocument doc, XmlElement parent, string nodeName, string nodeContent, string attributeName, string attributeValue)
        {
            // Returns null and adds nothing when the trimmed content is blank or the literal
            // "null". Otherwise it attaches the element first, then its text, then the label
            // attribute. A null nodeContent throws NullReferenceException in Trim, which the
            // collectors' catch blocks absorb.
            string strText = Trim(nodeContent);
            if (IsEmpty(strText))
                return null;

            XmlElement _nodeName = doc.CreateElement(nodeName);
            XmlText _nodeContent = doc.CreateTextNode(strText);

            //клеим узел и контент вместе
            parent.AppendChild(_nodeName);
            _nodeName.AppendChild(_nodeContent);

            XmlSetAttribute(doc, _nodeName, attributeName, attributeValue);

            return _nodeName;
        }

        //Создать элемент
        public static XmlElement XmlCreateChildNode(XmlDocument doc, XmlElement parent, string nodeName)
        {
            // Always appends a new empty element, with no trimming or empty check, and returns it
            // so the caller can add children.
            XmlElement _nodeName = doc.CreateElement(nodeName);
            parent.AppendChild(_nodeName);

            return _nodeName;
        }


        //Создать элемент с атрибутом
        public static XmlElement XmlCreateChildNodeWithAttribute(XmlDocument doc, XmlElement parent, string nodeName, string attributeName, string attributeValue)
        {
            // Same as XmlCreateChildNode but also sets one attribute, whose value is trimmed.
            XmlElement _nodeName = doc.CreateElement(nodeName);
            parent.AppendChild(_nodeName);

            XmlSetAttribute(doc, _nodeName, attributeName, attributeValue);

            return _nodeName;
        }



        //Узел заказчику
        public static XmlElement XmlCreateChildTextNode(XmlDocument doc, XmlElement parent, string nodeName, string nodeContent)
        {
            // Blank or "null" text returns null and leaves parent unchanged. For example, "  OK  "
            // is written as OK while "   " adds nothing.
            string strText = Trim(nodeContent);
            if (IsEmpty(strText))
                return null;

            XmlElement _nodeName = doc.CreateElement(nodeName);
            XmlText _nodeContent = doc.CreateTextNode(strText);

            //клеим узел и контент вместе
            parent.AppendChild(_nodeName);
            _nodeName.AppendChild(_nodeContent);

            return _nodeName;
        }

        //---------------------------------------------------------------------------------------------

        private static string Trim(string src)
        {
            // Throws NullReferenceException on null input, and every helper above routes its text
            // through here.
            src = src.Trim();
            return src;
        }

        private static bool IsEmpty(string str)
        {
            // Only the exact lower-case text "null" counts as empty, so "NULL" would still be
            // written out.
            if (str == "null" || Trim(str) == "")
                return true;

            return false;
        }


    }

}
