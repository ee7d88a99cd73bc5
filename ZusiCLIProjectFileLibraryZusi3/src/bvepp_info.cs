/*
 * XML-serializable classes: Location carries three float coordinates, and Datei names a referenced
 * file and can load its parsed Zusi content. Both keep unknown attributes and elements in their
 * Any arrays, so XmlSerializer writes them back on save. Datei.Load reads only while Content is
 * null, and Reload looks first in a shared name-keyed buffer before reading from disk.
 */
namespace ZusiCLIProject.FileLibrary.Zusi3 {
    using System.Xml.Serialization;


    public class Location {
        
        private float x;
        
        private float y;
        
        private float z;

        private System.Xml.XmlAttribute[] anyAttributes;

        private System.Xml.XmlElement[] anyElements;

        [XmlAttribute("X")]
        public float X {
            get => x;
            set => x = value;
        }
        
        [XmlAttribute("Y")]
        public float Y {
            get => y;
            set => y = value;
        }
        
        [XmlAttribute("Z")]
        public float Z {
            get => z;
            set => z = value;
        }

        /// <summary>
        /// Collects any attribute other than X, Y and Z that the serializer does not map.
        /// </summary>
        [System.Xml.Serialization.XmlAnyAttributeAttribute()]
        public System.Xml.XmlAttribute[] Attributes {
            get => anyAttributes;
            set => anyAttributes = value;
        }
        
        [System.Xml.Serialization.XmlAnyElementAttribute()]
        public System.Xml.XmlElement[] Elements {
            get => anyElements;
            set => anyElements = value;
        }
    }

    public class Datei {
        
        private bool nurInfo;
        
        private string dateiname;

        private Zusi content;
        
        private System.Xml.XmlAttribute[] anyAttributes;

        private System.Xml.XmlElement[] anyElements;

        [XmlAttribute("NurInfo")]
        public bool NurInfo {
            get => nurInfo;
            set => nurInfo = value;
        }
        
        [XmlAttribute("Dateiname")]
        public string Dateiname {
            get => dateiname;
            set => dateiname = value;
        }

        /// <summary>
        /// Never serialized; only Reload fills it.
        /// </summary>
        [XmlIgnore]
        public Zusi Content {
            get => content;
            set => content = value;
        }


        [XmlIgnore]
        public string NameOnly {
            get {
                // Splitting on both slash kinds, "Routes\\Strecke/a.st3" gives "a.st3", while "\\"
                // splits to nothing and is returned as is.
                var xPath = Dateiname.Split(new[] {'\\', '/'}, System.StringSplitOptions.RemoveEmptyEntries);
                if (xPath.Length == 0) return Dateiname;
                return xPath[xPath.Length - 1];
            }
        }

        public void Reload(string zusiBasepath, System.Collections.Generic.Dictionary<string, Zusi> buffer) {
            Zusi content = null;
            // A missing key falls through to the load below; a null Dateiname is looked up as ""
            // because Dictionary throws on a null key.
            if (buffer != null) buffer.TryGetValue(Dateiname ?? "", out content);
            // A name that is null, empty or only a separator points at the folder itself, so
            // nothing is read and Content becomes null.
            if (content == null && !string.IsNullOrEmpty(Dateiname) && Dateiname != "\\" && Dateiname != "/") {
                // The base path and the name are joined with a backslash, whichever separator the
                // name itself uses.
                var xIn = System.IO.File.OpenRead(zusiBasepath + "\\" + Dateiname);
                try {
                    content = Zusi.Deserialize(xIn);
                }
                finally {
                    xIn.Close();
                    xIn.Dispose();
                }

                // Later Datei entries with the same name then reuse this Zusi instance instead of
                // reading the file again.
                if (buffer != null) buffer.Add(Dateiname, content);
            }

            // Assigned even when null, so a name that points at no file clears earlier content.
            Content = content;
        }   

        public void Load(string zusiBasepath, System.Collections.Generic.Dictionary<string, Zusi> buffer) {
            // A Datei whose content resolved to null is read again on every Load.
            if (Content == null) Reload(zusiBasepath, buffer);
        }

        [System.Xml.Serialization.XmlAnyAttributeAttribute()]
        public System.Xml.XmlAttribute[] Attributes {
            get => anyAttributes;
            set => anyAttributes = value;
        }
        
        [System.Xml.Serialization.XmlAnyElementAttribute()]
        public System.Xml.XmlElement[] Elements {
            get => anyElements;
            set => anyElements = value;
        }
    }
}
