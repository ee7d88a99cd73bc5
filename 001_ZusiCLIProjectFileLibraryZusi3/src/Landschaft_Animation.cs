using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    public partial class Landschaft
    {
        /// <summary>
        /// One animation definition. The AniNrs children list the numbers it refers to.
        /// </summary>
        public class Animation
        {
            private bool fe;
            private int ff;
            private string fg;
            private AniNrs[] fh;
            private XmlAttribute[] fi;
            private XmlElement[] fj;
            /// <summary>
            /// When written, this is emitted as 1 or 0 by the writer in Zusi.Serialize. When read,
            /// the standard XML boolean forms are accepted, which include 1/0 and true/false.
            /// </summary>
            [XmlAttribute("AniLoopen")]
            public bool AniLoopen
            {
                get => fe;
                set => fe = value;
            }
            /// <summary>
            /// A missing attribute leaves this at 0, so 0 cannot be told apart from an absent ID.
            /// </summary>
            [XmlAttribute("AniID")]
            public int AniID
            {
                get => ff;
                set => ff = value;
            }
            [XmlAttribute("AniBeschreibung")]
            public string AniBeschreibung
            {
                get => fg;
                set => fg = value;
            }
            [XmlElement("AniNrs")]
            public AniNrs[] AniNummern
            {
                get => fh;
                set => fh = value;
            }
            [XmlAnyAttribute]
            public XmlAttribute[] Attributes
            {
                get => fi;
                set => fi = value;
            }
            [XmlAnyElement]
            public XmlElement[] Elements
            {
                get => fj;
                set => fj = value;
            }

            /// <summary>
            /// Wraps a single AniNr attribute. Unknown content is kept so that a round trip
            /// preserves it.
            /// </summary>
            public class AniNrs
            {
                private int fk;
                private XmlAttribute[] fl;
                private XmlElement[] fm;
                [XmlAttribute("AniNr")]
                public int AniNr
                {
                    get => fk;
                    set => fk = value;
                }
                [XmlAnyAttribute]
                public XmlAttribute[] Attributes
                {
                    get => fl;
                    set => fl = value;
                }
                [XmlAnyElement]
                public XmlElement[] Elements
                {
                    get => fm;
                    set => fm = value;
                }
            }
        }
    }
}
