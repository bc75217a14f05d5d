/*
 * A Dictionary that XmlSerializer can read and write, storing each entry as an item element that
 * holds a key element and a value element, each filled by an XmlSerializer for that type. Exam
 * uses it for each question's options. Read and write errors go to Exam's static handler instead
 * of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;



[XmlRoot("dictionary")]
public class SerializableDictionary<TKey, TValue>
    : Dictionary<TKey, TValue>, IXmlSerializable
{
    public XmlSchema GetSchema()
    {
        return null;
    }

    public void ReadXml(XmlReader reader)
    {
        try
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(TKey));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(TValue));

            // A self-closed element has no end tag, so after stepping past it there is nothing
            // more to consume.
            bool wasEmpty = reader.IsEmptyElement;
            reader.Read();

            if (wasEmpty)
                return;

            while (reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                reader.ReadStartElement("item");

                reader.ReadStartElement("key");
                TKey key = (TKey)keySerializer.Deserialize(reader);
                reader.ReadEndElement();

                reader.ReadStartElement("value");
                TValue value = (TValue)valueSerializer.Deserialize(reader);
                reader.ReadEndElement();

                // A duplicate key makes Add throw, which stops reading at that item and reports to
                // the handler.
                this.Add(key, value);

                reader.ReadEndElement();
                // Skips whitespace and comments so the loop test sees either the next item or the
                // wrapper's end tag.
                reader.MoveToContent();
            }
            reader.ReadEndElement();
        }catch(Exception ex)
        {
            ExamDll.ExceptionHandlerDelegate del = ExamDll.Exam.GetExceptionHandlerDelegate();
            if (del != null)
            {
                del(ex);
            }
        }
    }

    public void WriteXml(XmlWriter writer)
    {
        try
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(TKey));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(TValue));

            // The caller has already opened the wrapper element, so only the items are written
            // here.
            foreach (TKey key in this.Keys)
            {
                writer.WriteStartElement("item");

                writer.WriteStartElement("key");
                keySerializer.Serialize(writer, key);
                writer.WriteEndElement();

                writer.WriteStartElement("value");
                TValue value = this[key];
                valueSerializer.Serialize(writer, value);
                writer.WriteEndElement();

                writer.WriteEndElement();
            }
        }
        catch (Exception ex)
        {
            ExamDll.ExceptionHandlerDelegate del = ExamDll.Exam.GetExceptionHandlerDelegate();
            if (del != null)
            {
                del(ex);
            }
        }
    }
}
