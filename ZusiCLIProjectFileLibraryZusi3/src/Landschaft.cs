/*
 * Maps a landscape XML element: its repeated Animation and Verknuepfte children become the two
 * arrays, and any attribute or child element no member names is kept in Attributes or Elements so
 * saving writes it back.
 */
using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    public partial class Landschaft
    {
        private Animation[] animationen;
        private Verknuepfung[] verknuepfungen;
        private XmlAttribute[] attributes;
        private XmlElement[] elements;
        [XmlElement("Animation")]
        public Animation[] Animationen
        {
            get => animationen;
            set => animationen = value;
        }
        [XmlElement("Verknuepfte")]
        public Verknuepfung[] Verknuepfungen
        {
            get => verknuepfungen;
            set => verknuepfungen = value;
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
    }
}
