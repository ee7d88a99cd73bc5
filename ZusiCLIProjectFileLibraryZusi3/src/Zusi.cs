/*
 * Root of a Zusi XML document, holding its Strecke, Landschaft, Fahrplan and Fuehrerstand children
 * as arrays and any unmapped content in Attributes and Elements. Deserialize and Serialize share
 * one XmlSerializer, created on the first call to either. Serialize writes through
 * XmlWriterReplaceTrueFalse, which passes every call on to the given writer and only turns the
 * text true and false into 1 and 0, so boolean values are saved as digits.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    [XmlType("Zusi")]
    public class Zusi
    {
        private Strecke[] strecken;
        private Landschaft[] landschaften;
        private Fahrplan[] fahrplaene;
        private Fuehrerstand[] fuehrerstaende;
        private XmlAttribute[] attributes;
        private XmlElement[] elements;
        [XmlElement("Strecke")]
        public Strecke[] Strecken
        {
            get => strecken;
            set => strecken = value;
        }
        [XmlElement("Landschaft")]
        public Landschaft[] Landschaften
        {
            get => landschaften;
            set => landschaften = value;
        }
        [XmlElement("Fahrplan")]
        public Fahrplan[] Fahrplaene
        {
            get => fahrplaene;
            set => fahrplaene = value;
        }
        [XmlElement("Fuehrerstand")]
        public Fuehrerstand[] Fuehrerstaende
        {
            get => fuehrerstaende;
            set => fuehrerstaende = value;
        }
        [XmlAnyAttribute]
        public XmlAttribute[] Attributes
        {
            get => attributes;
            set => attributes = value;
        }
        [XmlAnyElement]
        public XmlElement[] Elements
        {
            get => elements;
            set => elements = value;
        }
        /// <summary>
        /// Created lazily by whichever of the two methods runs first, then reused by both.
        /// </summary>
        private static XmlSerializer Serializer = null;
        /// <summary>
        /// Reads one Zusi root element from the stream; XmlSerializer reports malformed XML as an
        /// InvalidOperationException.
        /// </summary>
        public static Zusi Deserialize(System.IO.Stream stream)
        {
            if (Serializer == null)
                Serializer = new XmlSerializer(typeof(Zusi));
            return (Zusi)Serializer.Deserialize(stream);
        }
        public void Serialize(XmlWriter stream)
        {
            if (Serializer == null)
                Serializer = new XmlSerializer(typeof(Zusi));
            // The wrapper is neither flushed nor closed here, so the caller keeps control of the
            // writer passed in.
            Serializer.Serialize(new XmlWriterReplaceTrueFalse(stream), this);
        }

        /// <summary>
        /// Forwards each abstract XmlWriter member to Base. Members it does not override, such as
        /// WriteAttributeString and WriteElementString, are XmlWriter's own implementations that
        /// call the start method, WriteString and the end method here, so attribute values and
        /// element text written that way also pass the replacement.
        /// </summary>
        public class XmlWriterReplaceTrueFalse : XmlWriter
        {
            private XmlWriter baseWriter;
            public XmlWriter Base
            {
                get => baseWriter;
                private set => baseWriter = value;
            }

            /// <summary>
            /// base_ is stored without a null check, so a null writer fails only on the first
            /// forwarded call, with NullReferenceException.
            /// </summary>
            public XmlWriterReplaceTrueFalse(XmlWriter base_)
            {
                Base = base_;
            }

            /// <summary>
            /// Closing the wrapper closes the underlying writer too.
            /// </summary>
            public override void Close()
            {
                Base.Close();
            }

            public override void Flush()
            {
                Base.Flush();
            }

            /// <summary>
            /// Prefix lookups go to the underlying writer, which tracks the namespace scopes opened
            /// through the forwarded calls.
            /// </summary>
            public override string LookupPrefix(string ns)
            {
                return Base.LookupPrefix(ns);
            }

            public override void WriteBase64(byte[] buffer, int index, int count)
            {
                Base.WriteBase64(buffer, index, count);
            }

            public override void WriteCData(string text)
            {
                Base.WriteCData(text);
            }

            public override void WriteCharEntity(char ch)
            {
                Base.WriteCharEntity(ch);
            }

            /// <summary>
            /// Text passed as a char array is forwarded as is, without the true/false replacement;
            /// the WriteRaw overloads below behave the same way.
            /// </summary>
            public override void WriteChars(char[] buffer, int index, int count)
            {
                Base.WriteChars(buffer, index, count);
            }

            public override void WriteComment(string text)
            {
                Base.WriteComment(text);
            }

            public override void WriteDocType(string name, string pubid, string sysid, string subset)
            {
                Base.WriteDocType(name, pubid, sysid, subset);
            }

            public override void WriteEndAttribute()
            {
                Base.WriteEndAttribute();
            }

            public override void WriteEndDocument()
            {
                Base.WriteEndDocument();
            }

            public override void WriteEndElement()
            {
                Base.WriteEndElement();
            }

            public override void WriteEntityRef(string name)
            {
                Base.WriteEntityRef(name);
            }

            public override void WriteFullEndElement()
            {
                Base.WriteFullEndElement();
            }

            public override void WriteProcessingInstruction(string name, string text)
            {
                Base.WriteProcessingInstruction(name, text);
            }

            public override void WriteRaw(char[] buffer, int index, int count)
            {
                Base.WriteRaw(buffer, index, count);
            }

            public override void WriteRaw(string data)
            {
                Base.WriteRaw(data);
            }

            public override void WriteStartAttribute(string prefix, string localName, string ns)
            {
                Base.WriteStartAttribute(prefix, localName, ns);
            }

            public override void WriteStartDocument()
            {
                Base.WriteStartDocument();
            }

            public override void WriteStartDocument(bool standalone)
            {
                Base.WriteStartDocument(standalone);
            }

            public override void WriteStartElement(string prefix, string localName, string ns)
            {
                Base.WriteStartElement(prefix, localName, ns);
            }

            /// <summary>
            /// Reports the underlying writer's state, since the wrapper keeps none of its own.
            /// </summary>
            public override WriteState WriteState
            {
                get
                {
                    return Base.WriteState;
                }
            }

            public override void WriteString(string text)
            {
                // XmlSerializer writes bool values as lower-case "true" or "false", so only those
                // are rewritten; a string value that reads exactly so is rewritten as well, but one
                // such as "False" is kept.
                if (text == "true") text = "1";
                else if (text == "false") text = "0";
                Base.WriteString(text);
            }

            public override void WriteSurrogateCharEntity(char lowChar, char highChar)
            {
                Base.WriteSurrogateCharEntity(lowChar, highChar);
            }

            public override void WriteWhitespace(string ws)
            {
                Base.WriteWhitespace(ws);
            }
        }
    }
}
