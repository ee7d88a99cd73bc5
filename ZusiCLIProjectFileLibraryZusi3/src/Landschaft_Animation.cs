/*
 * Adds the Animation type to Landschaft, read from its Animation child elements: attributes for
 * looping, id and description, plus a list of AniNrs children each carrying one AniNr number, with
 * unmapped XML kept in Attributes and Elements at both levels.
 */
using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    public partial class Landschaft
    {
        public class Animation
        {
            private bool aniLoopen;
            private int aniID;
            private string aniBeschreibung;
            private AniNrs[] aniNummern;
            private XmlAttribute[] attributes;
            private XmlElement[] elements;
            /// <summary>
            /// Read by XML boolean rules, which accept true, false, 1 and 0; when written through
            /// Zusi.Serialize the value comes out as 1 or 0.
            /// </summary>
            [XmlAttribute("AniLoopen")]
            public bool AniLoopen
            {
                get => aniLoopen;
                set => aniLoopen = value;
            }
            /// <summary>
            /// A missing AniID attribute leaves the value at 0.
            /// </summary>
            [XmlAttribute("AniID")]
            public int AniID
            {
                get => aniID;
                set => aniID = value;
            }
            /// <summary>
            /// Null when the attribute is absent.
            /// </summary>
            [XmlAttribute("AniBeschreibung")]
            public string AniBeschreibung
            {
                get => aniBeschreibung;
                set => aniBeschreibung = value;
            }
            [XmlElement("AniNrs")]
            public AniNrs[] AniNummern
            {
                get => aniNummern;
                set => aniNummern = value;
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
            /// Wraps a single AniNr attribute; each AniNrs child element of an Animation becomes
            /// one instance.
            /// </summary>
            public class AniNrs
            {
                private int aniNr;
                private XmlAttribute[] attributes;
                private XmlElement[] elements;
                [XmlAttribute("AniNr")]
                public int AniNr
                {
                    get => aniNr;
                    set => aniNr = value;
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
}
