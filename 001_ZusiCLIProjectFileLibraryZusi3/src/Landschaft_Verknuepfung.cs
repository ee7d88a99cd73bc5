using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    public partial class Landschaft
    {
        /// <summary>
        /// Another file placed in the landscape at a position (p) with a rotation (phi).
        /// </summary>
        public class Verknuepfung
        {
            private Datei fn;
            private Location fo;
            private Location fp;
            private string fq;
            private XmlAttribute[] fr;
            private XmlElement[] fs;
            [XmlElement("Datei")]
            public Datei Datei
            {
                get => fn;
                set => fn = value;
            }
            /// <summary>
            /// Location is reused for both the position and the rotation vectors.
            /// </summary>
            [XmlElement("p")]
            public Location Location
            {
                get => fo;
                set => fo = value;
            }
            [XmlElement("phi")]
            public Location Rotaion
            {
                get => fp;
                set => fp = value;
            }
            /// <summary>
            /// Null when the attribute is absent, and in that case it is not written on save.
            /// </summary>
            [XmlAttribute("GruppenName")]
            public string GruppenName
            {
                get => fq;
                set => fq = value;
            }
            [XmlAnyAttribute]
            public XmlAttribute[] Attributes
            {
                get => fr;
                set => fr = value;
            }
            [XmlAnyElement]
            public XmlElement[] Elements
            {
                get => fs;
                set => fs = value;
            }
        }
    }
}
