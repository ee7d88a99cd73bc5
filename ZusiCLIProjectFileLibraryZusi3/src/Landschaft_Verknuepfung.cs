/*
 * Adds the Verknuepfung type to Landschaft, one per Verknuepfte element: a linked file in Datei, a
 * position p and rotation phi as Location, an optional group name attribute, and catch-alls for
 * unmapped attributes and child elements.
 */
using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    public partial class Landschaft
    {
        public class Verknuepfung
        {
            private Datei datei;
            private Location location;
            private Location rotation;
            private string gruppenName;
            private XmlAttribute[] attributes;
            private XmlElement[] elements;
            [XmlElement("Datei")]
            public Datei Datei
            {
                get => datei;
                set => datei = value;
            }
            /// <summary>
            /// Stays null when the element has no p child; the same holds for phi below.
            /// </summary>
            [XmlElement("p")]
            public Location Location
            {
                get => location;
                set => location = value;
            }
            [XmlElement("phi")]
            public Location Rotation
            {
                get => rotation;
                set => rotation = value;
            }
            /// <summary>
            /// Null when the GruppenName attribute is absent, and XmlSerializer writes no attribute
            /// for a null string.
            /// </summary>
            [XmlAttribute("GruppenName")]
            public string GruppenName
            {
                get => gruppenName;
                set => gruppenName = value;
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
}
