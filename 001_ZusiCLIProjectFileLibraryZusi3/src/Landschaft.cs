using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    public partial class Landschaft
    {
        private Animation[] fa;
        private Verknuepfung[] fb;
        private XmlAttribute[] fc;
        private XmlElement[] fd;
        /// <summary>
        /// Each Animation child maps to one entry. The array is null when the landscape has none.
        /// </summary>
        [XmlElement("Animation")]
        public Animation[] Animationen
        {
            get => fa;
            set => fa = value;
        }
        /// <summary>
        /// The XML element name is "Verknuepfte", which differs from the property name.
        /// </summary>
        [XmlElement("Verknuepfte")]
        public Verknuepfung[] Verknuepfungen
        {
            get => fb;
            set => fb = value;
        }
        [XmlAnyAttribute]
        public XmlAttribute[] Attributes
        {
            get => fc;
            set => fc = value;
        }
        [XmlAnyElement]
        public XmlElement[] Elements
        {
            get => fd;
            set => fd = value;
        }
    }
}
