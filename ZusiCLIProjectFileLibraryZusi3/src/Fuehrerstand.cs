/*
 * Maps an XML document of nested Fuehrerstand, Grafik, Melder, FstTextur and EinzelTextur elements
 * onto plain classes that XmlSerializer reads and writes. Each class exposes fields only through
 * get/set properties, with no checks. Known attributes and child elements bind to typed
 * properties, and each level also has XmlAnyAttribute and XmlAnyElement catch-alls, so unmapped
 * content is kept and written back on a round trip. Punkt is the one type with logic of its own:
 * it exposes its X and Y pair as a System.Drawing PointF that is never serialized.
 */
using System.Xml.Serialization;
using System.Xml;
using System.Drawing;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    /// <summary>
    /// It has no XmlRoot attribute, so when it is the root type given to XmlSerializer, its element
    /// name defaults to the class name, Fuehrerstand.
    /// </summary>
    public class Fuehrerstand
    {
        /// <summary>
        /// XmlSerializer fills these through the public properties. Each array stays null when the
        /// input has no matching attribute or element, so callers must check for null before
        /// iterating.
        /// </summary>
        private XmlAttribute[] attributes;
        private XmlElement[] elements;
        private Fuehrerstand.Grafik[] grafiken;


        /// <summary>
        /// The field type is the DOM node System.Xml.XmlAttribute, not the serialization attribute.
        /// The bracketed XmlAttribute elsewhere still resolves to XmlAttributeAttribute because the
        /// DOM class is not an attribute class. This property collects every attribute on the
        /// element that no other member maps.
        /// </summary>
        [XmlAnyAttribute]
        public XmlAttribute[] Attributes
        {
            get
            {
                return this.attributes;
            }
            set
            {
                this.attributes = value;
            }
        }


        /// <summary>
        /// Collects child elements that no other member claims, for example anything other than
        /// Grafik here. They are written back when serializing, so unknown content round-trips.
        /// </summary>
        [XmlAnyElement]
        public XmlElement[] Elements
        {
            get
            {
                return this.elements;
            }
            set
            {
                this.elements = value;
            }
        }


        /// <summary>
        /// There is no wrapper element: each direct Grafik child becomes one array entry, in
        /// document order. A null array writes no Grafik elements.
        /// </summary>
        [XmlElement("Grafik")]
        public Fuehrerstand.Grafik[] Grafiken
        {
            get
            {
                return this.grafiken;
            }
            set
            {
                this.grafiken = value;
            }
        }


        /// <summary>
        /// Same pattern one level down: only Melder children are typed, and everything else lands
        /// in the catch-alls.
        /// </summary>
        public class Grafik
        {
            private XmlAttribute[] attributes;
            private XmlElement[] elements;
            private Fuehrerstand.Grafik.Melder[] melders;


            [XmlAnyAttribute]
            public XmlAttribute[] Attributes
            {
                get
                {
                    return this.attributes;
                }
                set
                {
                    this.attributes = value;
                }
            }


            [XmlAnyElement]
            public XmlElement[] Elements
            {
                get
                {
                    return this.elements;
                }
                set
                {
                    this.elements = value;
                }
            }


            /// <summary>
            /// Each repeated Melder child of a Grafik element becomes one entry. With no Melder
            /// children the array stays null rather than empty.
            /// </summary>
            [XmlElement("Melder")]
            public Fuehrerstand.Grafik.Melder[] Melders
            {
                get
                {
                    return this.melders;
                }
                set
                {
                    this.melders = value;
                }
            }


            /// <summary>
            /// Combines four typed XML attributes, four single point elements and a repeatable
            /// FstTextur element, alongside the catch-alls.
            /// </summary>
            public class Melder
            {
                private XmlAttribute[] attributes;
                private XmlElement[] elements;
                /// <summary>
                /// Value-type fields default to 0 when their attribute is absent, so a missing
                /// attribute cannot be told apart from an explicit 0. With no ShouldSerialize or
                /// Specified members here, these are always written back on output.
                /// </summary>
                private int physikGroesse;
                private float faktor;
                /// <summary>
                /// Stays null when InstrName is absent, and a null string writes no attribute.
                /// </summary>
                private string instrName;
                private int maxBildNr;
                private Fuehrerstand.Grafik.Punkt pt1;
                private Fuehrerstand.Grafik.Melder.FstTextur[] texturen;
                private Fuehrerstand.Grafik.Punkt pt2;
                private Fuehrerstand.Grafik.Punkt pt3;
                private Fuehrerstand.Grafik.Punkt pt4;


                [XmlAnyAttribute]
                public XmlAttribute[] Attributes
                {
                    get
                    {
                        return this.attributes;
                    }
                    set
                    {
                        this.attributes = value;
                    }
                }


                [XmlAnyElement]
                public XmlElement[] Elements
                {
                    get
                    {
                        return this.elements;
                    }
                    set
                    {
                        this.elements = value;
                    }
                }


                [XmlAttribute("PhysikGroesse")]
                public int PhysikGroesse
                {
                    get
                    {
                        return this.physikGroesse;
                    }
                    set
                    {
                        this.physikGroesse = value;
                    }
                }


                /// <summary>
                /// XmlSerializer parses floats with XmlConvert in invariant format, so a value like
                /// "0,5" fails to deserialize while "0.5" reads as 0.5.
                /// </summary>
                [XmlAttribute("Faktor")]
                public float Faktor
                {
                    get
                    {
                        return this.faktor;
                    }
                    set
                    {
                        this.faktor = value;
                    }
                }


                [XmlAttribute("InstrName")]
                public string InstrName
                {
                    get
                    {
                        return this.instrName;
                    }
                    set
                    {
                        this.instrName = value;
                    }
                }


                /// <summary>
                /// Read and written only as an int. Nothing in this class checks it against the
                /// number of textures or images.
                /// </summary>
                [XmlAttribute("MaxBildNr")]
                public int MaxBildNr
                {
                    get
                    {
                        return this.maxBildNr;
                    }
                    set
                    {
                        this.maxBildNr = value;
                    }
                }


                /// <summary>
                /// Each of the four point properties maps one named element, InstrPkt1 through
                /// InstrPkt4, to the shared Punkt type from Grafik. A missing element leaves the
                /// property null, so every point needs a null check before use.
                /// </summary>
                [XmlElement("InstrPkt1")]
                public Fuehrerstand.Grafik.Punkt Pt1
                {
                    get
                    {
                        return this.pt1;
                    }
                    set
                    {
                        this.pt1 = value;
                    }
                }


                /// <summary>
                /// Each direct FstTextur child becomes one entry. FstTextur also has a property
                /// named Texturen, but it maps a different element, EinzelTextur, one level deeper.
                /// </summary>
                [XmlElement("FstTextur")]
                public Fuehrerstand.Grafik.Melder.FstTextur[] Texturen
                {
                    get
                    {
                        return this.texturen;
                    }
                    set
                    {
                        this.texturen = value;
                    }
                }


                [XmlElement("InstrPkt2")]
                public Fuehrerstand.Grafik.Punkt Pt2
                {
                    get
                    {
                        return this.pt2;
                    }
                    set
                    {
                        this.pt2 = value;
                    }
                }


                [XmlElement("InstrPkt3")]
                public Fuehrerstand.Grafik.Punkt Pt3
                {
                    get
                    {
                        return this.pt3;
                    }
                    set
                    {
                        this.pt3 = value;
                    }
                }


                [XmlElement("InstrPkt4")]
                public Fuehrerstand.Grafik.Punkt Pt4
                {
                    get
                    {
                        return this.pt4;
                    }
                    set
                    {
                        this.pt4 = value;
                    }
                }


                /// <summary>
                /// Groups EinzelTextur entries for one Melder. Like every level here, it keeps
                /// unmapped content in its catch-alls.
                /// </summary>
                public class FstTextur
                {
                    private XmlAttribute[] attributes;
                    private XmlElement[] elements;
                    private Fuehrerstand.Grafik.Melder.FstTextur.EinzelTextur[] texturen;


                    [XmlAnyAttribute]
                    public XmlAttribute[] Attributes
                    {
                        get
                        {
                            return this.attributes;
                        }
                        set
                        {
                            this.attributes = value;
                        }
                    }


                    [XmlAnyElement]
                    public XmlElement[] Elements
                    {
                        get
                        {
                            return this.elements;
                        }
                        set
                        {
                            this.elements = value;
                        }
                    }


                    /// <summary>
                    /// Repeated EinzelTextur children become entries here. The array is null when
                    /// there are none.
                    /// </summary>
                    [XmlElement("EinzelTextur")]
                    public Fuehrerstand.Grafik.Melder.FstTextur.EinzelTextur[] Texturen
                    {
                        get
                        {
                            return this.texturen;
                        }
                        set
                        {
                            this.texturen = value;
                        }
                    }


                    /// <summary>
                    /// Holds four float attributes and one Datei element. Absent attributes read as
                    /// 0.
                    /// </summary>
                    public class EinzelTextur
                    {
                        private XmlAttribute[] attributes;
                        private XmlElement[] elements;
                        /// <summary>
                        /// All four attributes default to 0 when missing and are always written
                        /// back, each in invariant float format.
                        /// </summary>
                        private float uol;
                        private float vol;
                        private float uur;
                        private float vur;
                        private Datei texturDatei;


                        [XmlAnyAttribute]
                        public XmlAttribute[] Attributes
                        {
                            get
                            {
                                return this.attributes;
                            }
                            set
                            {
                                this.attributes = value;
                            }
                        }


                        [XmlAnyElement]
                        public XmlElement[] Elements
                        {
                            get
                            {
                                return this.elements;
                            }
                            set
                            {
                                this.elements = value;
                            }
                        }


                        [XmlAttribute("Uol")]
                        public float Uol
                        {
                            get
                            {
                                return this.uol;
                            }
                            set
                            {
                                this.uol = value;
                            }
                        }


                        [XmlAttribute("Vol")]
                        public float Vol
                        {
                            get
                            {
                                return this.vol;
                            }
                            set
                            {
                                this.vol = value;
                            }
                        }


                        [XmlAttribute("Uur")]
                        public float Uur
                        {
                            get
                            {
                                return this.uur;
                            }
                            set
                            {
                                this.uur = value;
                            }
                        }


                        [XmlAttribute("Vur")]
                        public float Vur
                        {
                            get
                            {
                                return this.vur;
                            }
                            set
                            {
                                this.vur = value;
                            }
                        }


                        /// <summary>
                        /// Maps a single Datei child. The Datei type's own members decide what is
                        /// read from and written to that element, and the property stays null when
                        /// the element is absent.
                        /// </summary>
                        [XmlElement("Datei")]
                        public Datei TexturDatei
                        {
                            get
                            {
                                return this.texturDatei;
                            }
                            set
                            {
                                this.texturDatei = value;
                            }
                        }
                    }
                }
            }


            /// <summary>
            /// Used for the InstrPkt1 to InstrPkt4 elements of Melder. Only X and Y are mapped, and
            /// other content goes to the catch-alls.
            /// </summary>
            public class Punkt
            {
                private XmlAttribute[] attributes;
                private XmlElement[] elements;
                private float x;
                private float y;


                [XmlAnyAttribute]
                public XmlAttribute[] Attributes
                {
                    get
                    {
                        return this.attributes;
                    }
                    set
                    {
                        this.attributes = value;
                    }
                }


                [XmlAnyElement]
                public XmlElement[] Elements
                {
                    get
                    {
                        return this.elements;
                    }
                    set
                    {
                        this.elements = value;
                    }
                }


                /// <summary>
                /// X and Y are the only serialized coordinates, and each reads as 0 when absent.
                /// The Point property is derived from them and stores nothing.
                /// </summary>
                [XmlAttribute("X")]
                public float X
                {
                    get
                    {
                        return this.x;
                    }
                    set
                    {
                        this.x = value;
                    }
                }


                [XmlAttribute("Y")]
                public float Y
                {
                    get
                    {
                        return this.y;
                    }
                    set
                    {
                        this.y = value;
                    }
                }

                /// <summary>
                /// XmlIgnore keeps XmlSerializer from writing a Point element, since the same data
                /// is already in the X and Y attributes.
                /// </summary>
                [XmlIgnore()]
                public PointF Point
                {
                    get
                    {
                        // Builds a new PointF on each read. PointF is a struct, so changing a
                        // returned copy, such as p.X = 5, leaves this Punkt unchanged. Assign the
                        // whole Point to write back.
                        return new PointF(X, Y);
                    }

                    set
                    {
                        // Writes through the X and Y properties, so setting Point to (3.5, 2)
                        // serializes as the attributes X and Y with those values.
                        X = value.X;
                        Y = value.Y;
                    }
                }

            }
        }
    }

}
