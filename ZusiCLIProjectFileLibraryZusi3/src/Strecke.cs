/*
 * Holds a track's data as classes that XmlSerializer maps to XML attributes and child elements,
 * and most of the classes carry catch-all Attributes and Elements arrays so unmapped content is
 * kept. After deserializing, RefreshBuffer or UpdateBufferIfInvalidated builds number-keyed
 * dictionaries so Get_ElementById and Get_ReferenzById can avoid linear scans, and
 * InvalidateBuffer has to be called when the arrays change. References resolve in two hops: a
 * Referenz.Eintrag in a route finds a Referenz by number, either in this track or in the tracks of
 * a linked file, and that Referenz finds an element and picks its green or blue direction info.
 * RefreshRegisterById separately groups element directions by register number and records the
 * manual and automatic ranges. Signal frames count their animations from the landscapes of their
 * linked files.
 */
using System;

namespace ZusiCLIProject.FileLibrary.Zusi3 {
    
    
    /// <summary>
    /// Root object of a track. Only the public properties that are not marked XmlIgnore are read
    /// and written. The dictionaries and register bounds are derived state: after deserializing
    /// they are null or 0, and they stay that way until the refresh methods run.
    /// </summary>
    public class Strecke {
        /// <summary>
        /// Serialized as the child element Datei. It uses the same Datei type that route entries,
        /// signal frames and foreign-module successors use to name another file.
        /// </summary>
        private Datei landschaftsDatei;

        private Standort[] standorte;

        /// <summary>
        /// RefreshBuffer keys each entry by its ReferenzNr and rejects two entries with the same
        /// number. Without the buffer, the lookup scans this array in order.
        /// </summary>
        private Referenz[] referenzen;

        /// <summary>
        /// Keyed by Nummer for Get_ElementById. RefreshRegisterById walks this array in order, so
        /// the array order decides the order of destinations stored under each register.
        /// </summary>
        private Element[] streckenelemente;

        /// <summary>
        /// Routes. Their entries hold reference numbers that stay unresolved until Load or Reload
        /// is called on each entry with a track.
        /// </summary>
        private Fahrstrasse[] fahrstrassen;

        /// <summary>
        /// A struct, so when the UTM element is absent its numbers stay 0 and its string stays
        /// null; the property itself is never null.
        /// </summary>
        private UTM utmPoint;

        /// <summary>
        /// Lookup caches for Get_ReferenzById and Get_ElementById; null means not built, and the
        /// lookups then fall back to a linear scan.
        /// </summary>
        private System.Collections.Generic.Dictionary<int, Referenz> referenzenById;
        /// <summary>
        /// Keyed by Element.Nummer, while the references map is keyed by Referenz.ReferenzNr;
        /// RefreshBuffer builds both maps.
        /// </summary>
        private System.Collections.Generic.Dictionary<int, Element> streckenelementeById;

        /// <summary>
        /// Register number mapped to every element direction that uses it; filled only by
        /// RefreshRegisterById.
        /// </summary>
        private System.Collections.Generic.Dictionary<int, RegisterDestination[]> registerById;

        /// <summary>
        /// Lowest register below MinAutomatikRegister found by the last RefreshRegisterById. It is
        /// 0 before the first call and after a call made without elements.
        /// </summary>
        private int minUsedManualRegister;

        /// <summary>
        /// Highest manual register of the last refresh. A value below MinUsedManualRegister means
        /// no manual register was found.
        /// </summary>
        private int maxUsedManualRegister;

        /// <summary>
        /// Lowest register of 5000 or more from the last refresh. It is int.MaxValue when elements
        /// exist but none of them uses such a register.
        /// </summary>
        private int minUsedAutoRegister;

        /// <summary>
        /// Highest automatic register of the last refresh. It is int.MinValue when elements exist
        /// but none of them uses such a register.
        /// </summary>
        private int maxUsedAutoRegister;

        /// <summary>
        /// Backs Attributes, the catch-all for attributes of the track element that no property
        /// maps.
        /// </summary>
        private System.Xml.XmlAttribute[] attributes;

        /// <summary>
        /// Backs Elements, the catch-all for child elements of the track that no property maps.
        /// </summary>
        private System.Xml.XmlElement[] elements;

        /// <summary>
        /// Register numbers from this value up count as automatic, lower ones as manual.
        /// </summary>
        public const int MinAutomatikRegister = 5000;

        /// <summary>
        /// The property name differs from the XML name; XmlSerializer reads and writes it as the
        /// child element Datei.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Datei")]
        public Datei LandschaftsDatei {
            get {
                return this.landschaftsDatei;
            }
            set {
                this.landschaftsDatei = value;
            }
        }

        /// <summary>
        /// An array marked with XmlElementAttribute is written as one StreckenStandort element per
        /// item, placed directly under the track with no wrapping element. The other array
        /// properties below follow the same pattern with their own element names.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("StreckenStandort")]
        public Standort[] Standorte {
            get {
                return this.standorte;
            }
            set {
                this.standorte = value;
            }
        }

        /// <summary>
        /// Each reference is one ReferenzElemente element, despite the plural name.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("ReferenzElemente")]
        public Referenz[] Referenzen {
            get {
                return this.referenzen;
            }
            set {
                this.referenzen = value;
            }
        }

        /// <summary>
        /// Each track element is one StrElement element; lookups by number need either this array
        /// or the buffer built from it.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("StrElement")]
        public Element[] Streckenelemente {
            get {
                return this.streckenelemente;
            }
            set {
                this.streckenelemente = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Fahrstrasse")]
        public Fahrstrasse[] Fahrstrassen {
            get {
                return this.fahrstrassen;
            }
            set {
                this.fahrstrassen = value;
            }
        }

        /// <summary>
        /// Written as the single element UTM, with the struct's values as attributes of that
        /// element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("UTM")]
        public UTM UTMPoint {
            get {
                return this.utmPoint;
            }
            set {
                this.utmPoint = value;
            }
        }

        /// <summary>
        /// Kept out of the XML; private, so it is set only by RefreshBuffer and InvalidateBuffer.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        private System.Collections.Generic.Dictionary<int, Referenz> ReferenzenById {
            get {
                return this.referenzenById;
            }
            set {
                this.referenzenById = value;
            }
        }

        [System.Xml.Serialization.XmlIgnore]
        private System.Collections.Generic.Dictionary<int, Element> StreckenelementeById {
            get {
                return this.streckenelementeById;
            }
            set {
                this.streckenelementeById = value;
            }
        }

        /// <summary>
        /// XmlIgnore is required here, because XmlSerializer cannot handle a public Dictionary
        /// property and would fail when it builds a serializer for this class. The public setter
        /// lets callers clear the map, and RefreshRegisterById replaces the whole map rather than
        /// clearing its entries.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public System.Collections.Generic.Dictionary<int, RegisterDestination[]> RegisterById {
            get {
                return this.registerById;
            }
            set {
                this.registerById = value;
            }
        }

        /// <summary>
        /// EditorBrowsable Advanced hides this member from code completion in editors that honor
        /// that setting. The value exists in memory only and means something only after
        /// RefreshRegisterById has run.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int MinUsedManualRegister {
            get {
                return this.minUsedManualRegister;
            }
            set {
                this.minUsedManualRegister = value;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int MaxUsedManualRegister {
            get {
                return this.maxUsedManualRegister;
            }
            set {
                this.maxUsedManualRegister = value;
            }
        }

        /// <summary>
        /// Example: registers 3, 12 and 5001 on the elements give a manual range of 3 to 12 and an
        /// automatic range of 5001 to 5001.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int MinUsedAutoRegister {
            get {
                return this.minUsedAutoRegister;
            }
            set {
                this.minUsedAutoRegister = value;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int MaxUsedAutoRegister {
            get {
                return this.maxUsedAutoRegister;
            }
            set {
                this.maxUsedAutoRegister = value;
            }
        }
        /// <summary>
        /// Rebuilds RegisterById from both directions of every track element and tracks the lowest
        /// and highest register used, with manual registers below MinAutomatikRegister and
        /// automatic ones at or above it. Register 0 means none and is skipped. Without elements
        /// the map is null and all four bounds are 0.
        /// </summary>
        public void RefreshRegisterById() {
            // Without elements the previous map is also dropped, so stale destinations do not
            // survive into a later refresh.
            if(Streckenelemente == null) {
                RegisterById = null;
                MinUsedManualRegister = 0;
                MaxUsedManualRegister = 0;
                MinUsedAutoRegister = 0;
                MaxUsedAutoRegister = 0;
                return;
            }
            // A new dictionary is built on each call, so registers that were removed from elements
            // since the last call disappear from the map.
            RegisterById = new System.Collections.Generic.Dictionary<int, RegisterDestination[]>();
            // Bounds start at the extremes so the first register found sets both. If a group has
            // no register at all, its minimum stays int.MaxValue and its maximum int.MinValue, so
            // callers must check min <= max before using the range.
            MinUsedManualRegister = int.MaxValue;
            MaxUsedManualRegister = int.MinValue;
            MinUsedAutoRegister = int.MaxValue;
            MaxUsedAutoRegister = int.MinValue;
            // Elements are visited in array order, and that order carries over into each
            // register's array of destinations.
            foreach(Element StreckenElement in Streckenelemente) {
                // The null check comes before Register is read, because either direction info of
                // an element can be missing.
                if(StreckenElement.BlueDirectionInfo != null && StreckenElement.BlueDirectionInfo.Register != 0) {
                    int TestRegister = StreckenElement.BlueDirectionInfo.Register;
                    // 5000 and above count as automatic; 4999 and below, negative values included,
                    // count as manual.
                    if(TestRegister >= MinAutomatikRegister) {
                        MinUsedAutoRegister = Math.Min(MinUsedAutoRegister, TestRegister);
                        MaxUsedAutoRegister = Math.Max(MaxUsedAutoRegister, TestRegister);
                    }
                    else {
                        MinUsedManualRegister = Math.Min(MinUsedManualRegister, TestRegister);
                        MaxUsedManualRegister = Math.Max(MaxUsedManualRegister, TestRegister);
                    }
                    RegisterDestination[] ExistingValues;
                    System.Collections.Generic.List<RegisterDestination> ExistingList;
                    // Each array is rebuilt with the new entry appended, so one register number
                    // used on several elements or in both directions collects every destination in
                    // order of appearance.
                    if(RegisterById.TryGetValue(TestRegister, out ExistingValues))
                    {
                        // Arrays cannot grow, so the stored array is copied into a list and a new
                        // array replaces it. An array a caller fetched earlier is not changed in
                        // place and keeps its old contents.
                        ExistingList = new System.Collections.Generic.List<RegisterDestination>(ExistingValues);
                    }
                    else
                    {
                        ExistingList = new System.Collections.Generic.List<RegisterDestination>();
                    }
                    // The destination keeps the element, the exact direction info and this track,
                    // so a caller can tell which side of which element uses the register.
                    ExistingList.Add(new RegisterDestination(TestRegister, StreckenElement, StreckenElement.BlueDirectionInfo, this));
                    RegisterById[TestRegister] = ExistingList.ToArray();
                }
                // The green direction is handled after the blue one, so for one element the blue
                // destination comes first in the array.
                if(StreckenElement.GreenDirectionInfo != null && StreckenElement.GreenDirectionInfo.Register != 0) {
                    // Uses the same classification and append steps as the blue branch. Example:
                    // element 7 with register 12 in both directions gives RegisterById[12] = {
                    // blue of 7, green of 7 }, and the manual range becomes 12 to 12 if nothing
                    // else is set.
                    int TestRegister = StreckenElement.GreenDirectionInfo.Register;
                    if(TestRegister >= MinAutomatikRegister) {
                        MinUsedAutoRegister = Math.Min(MinUsedAutoRegister, TestRegister);
                        MaxUsedAutoRegister = Math.Max(MaxUsedAutoRegister, TestRegister);
                    }
                    else {
                        MinUsedManualRegister = Math.Min(MinUsedManualRegister, TestRegister);
                        MaxUsedManualRegister = Math.Max(MaxUsedManualRegister, TestRegister);
                    }
                    RegisterDestination[] ExistingValues;
                    System.Collections.Generic.List<RegisterDestination> ExistingList;
                    if(RegisterById.TryGetValue(TestRegister, out ExistingValues))
                    {
                        ExistingList = new System.Collections.Generic.List<RegisterDestination>(ExistingValues);
                    }
                    else
                    {
                        ExistingList = new System.Collections.Generic.List<RegisterDestination>();
                    }
                    ExistingList.Add(new RegisterDestination(TestRegister, StreckenElement, StreckenElement.GreenDirectionInfo, this));
                    RegisterById[TestRegister] = ExistingList.ToArray();
                }
            }
        }

        /// <summary>
        /// Uses the dictionary when it is built, else a linear scan that returns the first match.
        /// Returns null when nothing matches. The scan needs Referenzen to be non-null.
        /// </summary>
        public Referenz Get_ReferenzById(int id) {
            // The dictionary is checked first, so once RefreshBuffer has run, the Referenzen array
            // is no longer consulted at all.
            if(ReferenzenById != null) {
                Referenz Result = null;
                // TryGetValue leaves Result null when the id is missing, so a missing id returns
                // null, not an exception.
                ReferenzenById.TryGetValue(id, out Result);
                return Result;
            }
            // Without a buffer, duplicate numbers are tolerated and the earliest entry wins,
            // whereas RefreshBuffer throws on the same data.
            foreach(Referenz CurrentReferenz in Referenzen) {
                if(CurrentReferenz.ReferenzNr == id) {
                    return CurrentReferenz;
                }
            }
            return null;
        }

        /// <summary>
        /// Same lookup rule as Get_ReferenzById, over the track elements by Nummer; the scan needs
        /// Streckenelemente to be non-null.
        /// </summary>
        public Element Get_ElementById(int id) {
            // Referenz.Reload resolves its StrElement number through this method, so building the
            // buffer first turns each resolution into a hash lookup instead of a scan.
            if(StreckenelementeById != null) {
                Element Result = null;
                StreckenelementeById.TryGetValue(id, out Result);
                return Result;
            }
            // The scan compares every element until a match is found, so resolving many references
            // without a buffer costs roughly elements times references comparisons.
            foreach(Element CurrentElement in Streckenelemente) {
                if(CurrentElement.Nummer == id) {
                    return CurrentElement;
                }
            }
            return null;
        }

        /// <summary>
        /// Ensure that the internal buffer with references can be used
        /// </summary>
        public void UpdateBufferIfInvalidated() {
            // Both dictionaries must exist; if either is missing both are rebuilt.
            if(ReferenzenById != null && StreckenelementeById != null) {
                return;
            }
            // Rebuilding can throw the duplicate-number ArgumentException from RefreshBuffer, and
            // in that case the missing maps are not all rebuilt.
            RefreshBuffer();
        }

        /// <summary>
        /// Call after changing Referenzen or Streckenelemente, since the lookups otherwise keep
        /// answering from the old dictionaries.
        /// </summary>
        public void InvalidateBuffer() {
            // Only the two number lookups are cleared. RegisterById and the register bounds keep
            // their values until RefreshRegisterById runs again.
            ReferenzenById = null;
            StreckenelementeById = null;
        }

        /// <summary>
        /// Builds the number lookups for references and elements. A number used twice throws
        /// ArgumentException naming it; both arrays must be non-null.
        /// </summary>
        public void RefreshBuffer() {
            // Dictionary.Add throws ArgumentException on a repeated key. The catch replaces it
            // with a message carrying the number and keeps the original as the inner exception.
            System.Collections.Generic.Dictionary<int, Referenz> NewReferenzenById = new System.Collections.Generic.Dictionary<int, Referenz>();
            // Example: two references with ReferenzNr 4 stop the loop at the second one, and
            // ReferenzenById keeps whatever value it had before the call.
            foreach(Referenz CurrentReferenz in Referenzen) {
                try {
                    NewReferenzenById.Add(CurrentReferenz.ReferenzNr, CurrentReferenz);
                }
                catch(ArgumentException ex) {
                    throw new ArgumentException(string.Format("Referenz {0} ist doppelt", CurrentReferenz.ReferenzNr), ex);
                }
            }
            // Each dictionary is stored only after it is complete, so a duplicate never leaves a
            // half-filled map. A duplicate among the elements still leaves the new references map
            // in place beside the old elements map.
            ReferenzenById = NewReferenzenById;
            // Element numbers go through the same steps, keyed by Nummer and with their own
            // duplicate message.
            System.Collections.Generic.Dictionary<int, Element> NewStreckenelementeById = new System.Collections.Generic.Dictionary<int, Element>();
            foreach(Element CurrentElement in Streckenelemente) {
                try {
                    NewStreckenelementeById.Add(CurrentElement.Nummer, CurrentElement);
                }
                catch(ArgumentException ex) {
                    throw new ArgumentException(string.Format("Streckenelement {0} ist doppelt", CurrentElement.Nummer), ex);
                }
            }
            StreckenelementeById = NewStreckenelementeById;
        }

        /// <summary>
        /// Attributes and elements not mapped to a property are collected here and written back, so
        /// unknown content survives a read and write.
        /// </summary>
        [System.Xml.Serialization.XmlAnyAttributeAttribute()]
        public System.Xml.XmlAttribute[] Attributes {
            get {
                return this.attributes;
            }
            set {
                this.attributes = value;
            }
        }

        /// <summary>
        /// Child elements of the track whose names no property claims are collected here and
        /// written back out.
        /// </summary>
        [System.Xml.Serialization.XmlAnyElementAttribute()]
        public System.Xml.XmlElement[] Elements {
            get {
                return this.elements;
            }
            set {
                this.elements = value;
            }
        }

        /// <summary>
        /// One use of a register number: the element direction that carries it and the track that
        /// holds it.
        /// </summary>
        public struct RegisterDestination {
            /// <summary>
            /// Because this is a struct, a destination copied into a local variable is independent
            /// of the one stored in the RegisterById array. Both copies still point to the same
            /// Element, ElementInfo and Strecke objects.
            /// </summary>
            public RegisterDestination(int Register, Element DestElement, ElementInfo DestElementInfo, Strecke DestStr) {
                // Zeroes all fields first, since a struct constructor must assign every field
                // before the property setters can be used.
                this = new RegisterDestination();
                this.Register = Register;
                this.DestElement = DestElement;
                this.DestElementInfo = DestElementInfo;
                this.DestStr = DestStr;
            }

            /// <summary>
            /// The same number as the dictionary key under which RefreshRegisterById stores this
            /// destination.
            /// </summary>
            private int register;

            /// <summary>
            /// Element whose blue or green direction info carries the register.
            /// </summary>
            private Element destElement;

            /// <summary>
            /// The exact direction info, so the blue and green uses of one element stay distinct.
            /// </summary>
            private ElementInfo destElementInfo;

            /// <summary>
            /// Track that built the map; RefreshRegisterById passes itself.
            /// </summary>
            private Strecke destStr;

            public int Register {
                get {
                    return this.register;
                }
                set {
                    this.register = value;
                }
            }

            public Element DestElement {
                get {
                    return this.destElement;
                }
                set {
                    this.destElement = value;
                }
            }

            public ElementInfo DestElementInfo {
                get {
                    return this.destElementInfo;
                }
                set {
                    this.destElementInfo = value;
                }
            }

            public Strecke DestStr {
                get {
                    return this.destStr;
                }
                set {
                    this.destStr = value;
                }
            }
        }
        
        /// <summary>
        /// Value type holding the track's UTM position. Assigning it copies the four values and the
        /// references to the catch-all arrays.
        /// </summary>
        public struct UTM {
            private int we;

            private int ns;

            private int zone;

            /// <summary>
            /// Second zone part, kept as text; FromLocationGrob passes it through unchanged.
            /// </summary>
            private string zone2;

            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;

            [System.Xml.Serialization.XmlAttributeAttribute("UTM_WE")]
            public int WE {
                get {
                    return this.we;
                }
                set {
                    this.we = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("UTM_NS")]
            public int NS {
                get {
                    return this.ns;
                }
                set {
                    this.ns = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("UTM_Zone")]
            public int Zone {
                get {
                    return this.zone;
                }
                set {
                    this.zone = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("UTM_Zone2")]
            public string Zone2 {
                get {
                    return this.zone2;
                }
                set {
                    this.zone2 = value;
                }
            }

            /// <summary>
            /// Extra attributes on the UTM element are kept here across a read and write, as in the
            /// other classes.
            /// </summary>
            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }
            
            /// <summary>
            /// Converts the stored whole-kilometre UTM values to metres. Example: WE 500 and NS
            /// 5400 give X 500000 and Y 5400000; Z is always 0.
            /// </summary>
            public Location ToLocation() {
                // Location is filled field by field, and Z is not derived from the UTM data.
                Location Result = new Location();
                Result.X = this.WE * 1000;
                Result.Y = this.NS * 1000;
                Result.Z = 0.0f;
                return Result;
            }

            /// <summary>
            /// Inverse of ToLocation, truncating toward zero to whole kilometres, so the metres
            /// below one kilometre are lost. Example: X 500999.9 gives WE 500.
            /// </summary>
            public static UTM FromLocationGrob(Location l, int Zone, string Zone2) {
                UTM Result = new UTM();
                // Dividing by 1000.0 keeps the fraction until the cast, which then truncates
                // toward zero. So X -1500 gives WE -1, not -2.
                Result.WE = (int)(l.X / 1000.0);
                Result.NS = (int)(l.Y / 1000.0);
                // Neither zone value is derived from the location; the caller supplies both.
                Result.Zone = Zone;
                Result.Zone2 = Zone2;
                return Result;
            }
        }
        /// <summary>
        /// Event entry with a float Wert, a text Beschr and an int Er, all stored as XML
        /// attributes. ElementInfo, Signal.Frame and Signal.Matrix hold lists of these under the
        /// element name Ereignis.
        /// </summary>
        public class Event {
            private float wert;

            private string beschr;

            private int er;

            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;
            [System.Xml.Serialization.XmlAttributeAttribute("Wert")]
            public float Wert {
                get {
                    return this.wert;
                }
                set {
                    this.wert = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Beschr")]
            public string Beschr {
                get {
                    return this.beschr;
                }
                set {
                    this.beschr = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Er")]
            public int Er {
                get {
                    return this.er;
                }
                set {
                    this.er = value;
                }
            }
            
            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }
        }

        /// <summary>
        /// Named entry with three Location child elements, p, lookat and up, listed under the track
        /// as StreckenStandort.
        /// </summary>
        public class Standort {
            private string name;

            private Location location;

            private Location lookAt;

            private Location up;

            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;
            /// <summary>
            /// The name is read from the attribute StrInfo, not from an attribute called Name.
            /// </summary>
            [System.Xml.Serialization.XmlAttributeAttribute("StrInfo")]
            public string Name {
                get {
                    return this.name;
                }
                set {
                    this.name = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("p")]
            public Location Location {
                get {
                    return this.location;
                }
                set {
                    this.location = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("lookat")]
            public Location LookAt {
                get {
                    return this.lookAt;
                }
                set {
                    this.lookAt = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("up")]
            public Location Up {
                get {
                    return this.up;
                }
                set {
                    this.up = value;
                }
            }

            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }
        }

        /// <summary>
        /// Numbered reference to one direction of a track element. The file stores the element and
        /// the direction as a number and a flag, and Load or Reload turns them into an ElementInfo
        /// object.
        /// </summary>
        public class Referenz {
            private string info;

            /// <summary>
            /// RefTyp, kept as a raw int and not interpreted by the shown code.
            /// </summary>
            private int typ;

            /// <summary>
            /// When true, Reload selects GreenDirectionInfo; when false, BlueDirectionInfo.
            /// </summary>
            private bool streckenelementNormrichtung;

            /// <summary>
            /// Element number, matched against Element.Nummer through Get_ElementById.
            /// </summary>
            private int streckenelementNr;

            /// <summary>
            /// Key used by Get_ReferenzById and by the duplicate check in RefreshBuffer.
            /// </summary>
            private int referenzNr;
            /// <summary>
            /// Resolved target, which is not serialized. It stays null until Load or Reload finds
            /// the element.
            /// </summary>
            private ElementInfo destination;
            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;
            [System.Xml.Serialization.XmlAttributeAttribute("Info")]
            public string Info {
                get {
                    return this.info;
                }
                set {
                    this.info = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("RefTyp")]
            public int Typ {
                get {
                    return this.typ;
                }
                set {
                    this.typ = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("StrNorm")]
            public bool StreckenelementNormrichtung {
                get {
                    return this.streckenelementNormrichtung;
                }
                set {
                    this.streckenelementNormrichtung = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("StrElement")]
            public int StreckenelementNr {
                get {
                    return this.streckenelementNr;
                }
                set {
                    this.streckenelementNr = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("ReferenzNr")]
            public int ReferenzNr {
                get {
                    return this.referenzNr;
                }
                set {
                    this.referenzNr = value;
                }
            }

            /// <summary>
            /// XmlIgnore stops the resolved ElementInfo from being written a second time inside the
            /// reference, since it is already written as part of its element.
            /// </summary>
            [System.Xml.Serialization.XmlIgnore()]
            public ElementInfo Destination {
                get {
                    return this.destination;
                }
                set {
                    this.destination = value;
                }
            }

            /// <summary>
            /// Points Destination at the direction info of the element this reference names: green
            /// when StrNorm is set, blue otherwise. An unknown element number leaves Destination
            /// unchanged.
            /// </summary>
            public void Reload(Strecke file) {
                // Uses the element buffer when it is built; otherwise it scans Streckenelemente,
                // which must then be non-null.
                Element TargetElement = file.Get_ElementById(StreckenelementNr);
                if(TargetElement == null) return;
                // Example: StrElement 7 with StrNorm true points Destination at the
                // InfoNormRichtung data of element 7.
                if(StreckenelementNormrichtung) Destination = TargetElement.GreenDirectionInfo;
                else Destination = TargetElement.BlueDirectionInfo;
            }
            /// <summary>
            /// Resolves only once; use Reload after the element data has changed.
            /// </summary>
            public void Load(Strecke file) {
                // A reference whose element was not found keeps Destination null, so each later
                // Load searches again.
                if (Destination != null) return;
                Reload(file);
            }
            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }

            /// <summary>
            /// Route entry that names a reference by number, optionally inside a file given by
            /// Datei. Destination holds the resolved Referenz, and the signal entry subclasses in
            /// Fahrstrasse inherit this logic.
            /// </summary>
            public class Eintrag {
                private int referenzNr;

                private Datei datei;
                /// <summary>
                /// Resolved reference, which is not serialized. It is null until a search succeeds.
                /// </summary>
                private Referenz destination;

                private System.Xml.XmlAttribute[] attributes;

                private System.Xml.XmlElement[] elements;
                /// <summary>
                /// Read from the attribute Ref. It is matched against Referenz.ReferenzNr, not
                /// against element numbers.
                /// </summary>
                [System.Xml.Serialization.XmlAttributeAttribute("Ref")]
                public int ReferenzNr {
                    get {
                        return this.referenzNr;
                    }
                    set {
                        this.referenzNr = value;
                    }
                }

                /// <summary>
                /// An absent element or an empty Dateiname makes Reload search the track passed in,
                /// not a linked file.
                /// </summary>
                [System.Xml.Serialization.XmlElementAttribute("Datei")]
                public Datei Datei {
                    get {
                        return this.datei;
                    }
                    set {
                        this.datei = value;
                    }
                }
                [System.Xml.Serialization.XmlIgnore()]
                public Referenz Destination {
                    get {
                        return this.destination;
                    }
                    set {
                        this.destination = value;
                    }
                }

                /// <summary>
                /// Without a file name the reference number is looked up in the given track;
                /// otherwise each track of the linked file is searched, and the first match wins.
                /// Destination ends null when no track has it.
                /// </summary>
                public void Reload(Strecke file) {
                    // The file argument is used only in this branch; when a file is linked, the
                    // argument is ignored and that file's tracks are searched instead.
                    if(this.Datei == null || string.IsNullOrEmpty(this.Datei.Dateiname)) {
                        Destination = file.Get_ReferenzById(ReferenzNr);
                        return;
                    }
                    // Requires the linked file's Content to be loaded; Destination is overwritten
                    // on each try, so a failed search leaves it null.
                    foreach(Strecke CheckInStrecke in this.Datei.Content.Strecken) {
                        // Each Get_ReferenzById call uses that track's own buffer when it is
                        // built, and otherwise scans its Referenzen.
                        Destination = CheckInStrecke.Get_ReferenzById(ReferenzNr);
                        if(Destination != null) return;
                    }
                }
                /// <summary>
                /// Resolves only once; a found Destination is kept until Reload is called.
                /// </summary>
                public void Load(Strecke file) {
                    // Example: an entry with Ref 4 that was resolved to reference 4 keeps that
                    // object even if Referenzen is later replaced, until Reload runs.
                    if (Destination != null) return;
                    Reload(file);
                }
                [System.Xml.Serialization.XmlAnyAttributeAttribute()]
                public System.Xml.XmlAttribute[] Attributes {
                    get {
                        return this.attributes;
                    }
                    set {
                        this.attributes = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyElementAttribute()]
                public System.Xml.XmlElement[] Elements {
                    get {
                        return this.elements;
                    }
                    set {
                        this.elements = value;
                    }
                }
            }
        }

        /// <summary>
        /// Route read from a Fahrstrasse element. It has scalar attributes plus lists of reference
        /// entries grouped by role, each list under its own element name.
        /// </summary>
        public class Fahrstrasse {
            private string fahrstrName;

            private string fahrstrStrecke;

            /// <summary>
            /// RglGgl, kept as a raw int.
            /// </summary>
            private int rglGgl;

            private string fahrstrTyp;

            private float zufallsWert;

            private float laenge;

            /// <summary>
            /// Start entries. Like the other Eintrag lists, each item resolves on its own through
            /// Load or Reload.
            /// </summary>
            private Referenz.Eintrag[] startpunkte;

            private Referenz.Eintrag[] zielpunkte;

            /// <summary>
            /// Entries under FahrstrRegister, with the same Eintrag shape as the start and target
            /// points.
            /// </summary>
            private Referenz.Eintrag[] register;

            private Referenz.Eintrag[] aufloesungenGes;

            private Referenz.Eintrag[] aufloesungenTeil;

            private Referenz.Eintrag[] haltfall;

            private Referenz.Eintrag[] weichen;

            /// <summary>
            /// Main signal entries use the HauptsignalEintrag subclass, which adds a row number and
            /// a flag.
            /// </summary>
            private HauptsignalEintrag[] signale;

            /// <summary>
            /// Distant signal entries use VorsignalEintrag, which adds a column number.
            /// </summary>
            private VorsignalEintrag[] vorsignale;

            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;
            [System.Xml.Serialization.XmlAttributeAttribute("FahrstrName")]
            public string FahrstrName {
                get {
                    return this.fahrstrName;
                }
                set {
                    this.fahrstrName = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("FahrstrStrecke")]
            public string FahrstrStrecke {
                get {
                    return this.fahrstrStrecke;
                }
                set {
                    this.fahrstrStrecke = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("RglGgl")]
            public int RglGgl {
                get {
                    return this.rglGgl;
                }
                set {
                    this.rglGgl = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("FahrstrTyp")]
            public string FahrstrTyp {
                get {
                    return this.fahrstrTyp;
                }
                set {
                    this.fahrstrTyp = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("ZufallsWert")]
            public float ZufallsWert {
                get {
                    return this.zufallsWert;
                }
                set {
                    this.zufallsWert = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Laenge")]
            public float Laenge {
                get {
                    return this.laenge;
                }
                set {
                    this.laenge = value;
                }
            }

            /// <summary>
            /// Each FahrstrStart element becomes one Referenz.Eintrag with its Ref number and
            /// optional Datei.
            /// </summary>
            [System.Xml.Serialization.XmlElementAttribute("FahrstrStart")]
            public Referenz.Eintrag[] Startpunkte {
                get {
                    return this.startpunkte;
                }
                set {
                    this.startpunkte = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("FahrstrZiel")]
            public Referenz.Eintrag[] Zielpunkte {
                get {
                    return this.zielpunkte;
                }
                set {
                    this.zielpunkte = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("FahrstrRegister")]
            public Referenz.Eintrag[] Register {
                get {
                    return this.register;
                }
                set {
                    this.register = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("FahrstrAufloesung")]
            public Referenz.Eintrag[] AufloesungenGes {
                get {
                    return this.aufloesungenGes;
                }
                set {
                    this.aufloesungenGes = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("FahrstrTeilaufloesung")]
            public Referenz.Eintrag[] AufloesungenTeil {
                get {
                    return this.aufloesungenTeil;
                }
                set {
                    this.aufloesungenTeil = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("FahrstrSigHaltfall")]
            public Referenz.Eintrag[] Haltfall {
                get {
                    return this.haltfall;
                }
                set {
                    this.haltfall = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("FahrstrWeiche")]
            public Referenz.Eintrag[] Weichen {
                get {
                    return this.weichen;
                }
                set {
                    this.weichen = value;
                }
            }

            /// <summary>
            /// For these entries XmlSerializer reads and writes the inherited Ref and Datei members
            /// along with the attributes the subclass adds.
            /// </summary>
            [System.Xml.Serialization.XmlElementAttribute("FahrstrSignal")]
            public HauptsignalEintrag[] Signale {
                get {
                    return this.signale;
                }
                set {
                    this.signale = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("FahrstrVSignal")]
            public VorsignalEintrag[] Vorsignale {
                get {
                    return this.vorsignale;
                }
                set {
                    this.vorsignale = value;
                }
            }

            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }

            /// <summary>
            /// Extra attributes for a main signal entry in a route; the reference number and file
            /// come from Referenz.Eintrag.
            /// </summary>
            public class HauptsignalEintrag : Referenz.Eintrag {
                /// <summary>
                /// Row number taken from FahrstrSignalZeile.
                /// </summary>
                private int validZeile;
                private bool isErsatzsignal;

                [System.Xml.Serialization.XmlAttributeAttribute("FahrstrSignalZeile")]
                public int ValidZeile {
                    get {
                        return this.validZeile;
                    }
                    set {
                        this.validZeile = value;
                    }
                }

                [System.Xml.Serialization.XmlAttributeAttribute("FahrstrSignalErsatzsignal")]
                public bool IsErsatzsignal {
                    get {
                        return this.isErsatzsignal;
                    }
                    set {
                        this.isErsatzsignal = value;
                    }
                }
            }

            /// <summary>
            /// Extra attribute for a distant signal entry in a route; the reference number and file
            /// come from Referenz.Eintrag.
            /// </summary>
            public class VorsignalEintrag : Referenz.Eintrag {
                /// <summary>
                /// Column number taken from FahrstrSignalSpalte.
                /// </summary>
                private int validSpalte;
                [System.Xml.Serialization.XmlAttributeAttribute("FahrstrSignalSpalte")]
                public int ValidSpalte {
                    get {
                        return this.validSpalte;
                    }
                    set {
                        this.validSpalte = value;
                    }
                }
            }
        }

        /// <summary>
        /// Signal with descriptive attributes plus frames, matrix cells and replacement signals.
        /// Its animation slots are counted over its frames.
        /// </summary>
        public class Signal {
            private float zwangshelligkeit;

            private int boundingR;

            private int signalTyp;

            private int signalFlags;

            private float zufallsWert;

            private string signalname;

            private string stellwerk;

            private string nameBetriebsstelle;

            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;
            /// <summary>
            /// Frames in XML order; the position of a frame in this list decides what
            /// CountAnimationenBefore returns for it.
            /// </summary>
            private Frame[] dateilinks;
            /// <summary>
            /// Matrix cells read from MatrixEintrag elements.
            /// </summary>
            private Matrix[] matrixzellen;

            private Ersatzsignal[] ersatzsignale;
            /// <summary>
            /// Passing null walks every frame, so the result is the total over all frames; it
            /// throws if any frame's count is unset.
            /// </summary>
            public int CountAnimationen() {
                return CountAnimationenBefore(null);
            }
            /// <summary>
            /// Sums the animations of every frame before SearchUntil, counting a frame with zero
            /// animations as one. Example: frames with 0, 3 and 2 animations give 1 + 3 = 4 before
            /// the third frame. With null all frames are summed.
            /// </summary>
            public int CountAnimationenBefore(Frame SearchUntil) {
                // Example: frames with 2, 0 and 4 animations give 2 + 1 + 4 = 7 in total.
                int Result = 0;
                // A null Dateilinks makes the foreach throw NullReferenceException.
                foreach(Frame CurrentFrame in this.Dateilinks) {
                    // The check runs before adding, so the matching frame's own animations are not
                    // counted.
                    if(CurrentFrame == SearchUntil) return Result;
                    // AnimationenCount.Value throws InvalidOperationException when the count is
                    // unset, so SetAnimationen or RefreshAnimationen must run first for each
                    // frame.
                    Result += Math.Max(CurrentFrame.AnimationenCount.Value, 1);
                }
                // Reaching here with a non-null SearchUntil means that frame is not in Dateilinks;
                // the match is by reference.
                if(SearchUntil == null) return Result;
                throw new ArgumentOutOfRangeException("SearchUntil");
            }
            [System.Xml.Serialization.XmlAttributeAttribute("Zwangshelligkeit")]
            public float Zwangshelligkeit {
                get {
                    return this.zwangshelligkeit;
                }
                set {
                    this.zwangshelligkeit = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("BoundingR")]
            public int BoundingR {
                get {
                    return this.boundingR;
                }
                set {
                    this.boundingR = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("SignalTyp")]
            public int SignalTyp {
                get {
                    return this.signalTyp;
                }
                set {
                    this.signalTyp = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("SignalFlags")]
            public int SignalFlags {
                get {
                    return this.signalFlags;
                }
                set {
                    this.signalFlags = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("ZufallsWert")]
            public float ZufallsWert {
                get {
                    return this.zufallsWert;
                }
                set {
                    this.zufallsWert = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Signalname")]
            public string Signalname {
                get {
                    return this.signalname;
                }
                set {
                    this.signalname = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Stellwerk")]
            public string Stellwerk {
                get {
                    return this.stellwerk;
                }
                set {
                    this.stellwerk = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("NameBetriebsstelle")]
            public string NameBetriebsstelle {
                get {
                    return this.nameBetriebsstelle;
                }
                set {
                    this.nameBetriebsstelle = value;
                }
            }

            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("SignalFrame")]
            public Frame[] Dateilinks {
                get {
                    return this.dateilinks;
                }
                set {
                    this.dateilinks = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("MatrixEintrag")]
            public Matrix[] Matrixzellen {
                get {
                    return this.matrixzellen;
                }
                set {
                    this.matrixzellen = value;
                }
            }

            /// <summary>
            /// Replacement signals, each with its own name and matrix cells.
            /// </summary>
            [System.Xml.Serialization.XmlElementAttribute("Ersatzsignal")]
            public Ersatzsignal[] Ersatzsignale {
                get {
                    return this.ersatzsignale;
                }
                set {
                    this.ersatzsignale = value;
                }
            }

            /// <summary>
            /// One linked file of a signal with its position, angle, events and points-group
            /// attributes. Its animation count comes either from the attribute Animationen or from
            /// the landscapes of the linked file.
            /// </summary>
            public class Frame {
                private bool weichenbaugruppePos1;

                private bool weichenbaugruppePos0;

                private string weichenbaugruppeBeschreibung;

                private int weichenbaugruppeNummer;

                private int weichenbaugruppeIndex;
                /// <summary>
                /// Nullable, so an absent or empty Animationen attribute can be told apart from an
                /// explicit 0.
                /// </summary>
                private System.Nullable<int> animationenCount;

                private Location location;

                private Location angle;

                private Datei datei;

                private Event[] ereignisse;

                private System.Xml.XmlAttribute[] attributes;

                private System.Xml.XmlElement[] elements;
                [System.Xml.Serialization.XmlAttributeAttribute("WeichenbaugruppePos1")]
                public bool WeichenbaugruppePos1 {
                    get {
                        return this.weichenbaugruppePos1;
                    }
                    set {
                        this.weichenbaugruppePos1 = value;
                    }
                }

                [System.Xml.Serialization.XmlAttributeAttribute("WeichenbaugruppePos0")]
                public bool WeichenbaugruppePos0 {
                    get {
                        return this.weichenbaugruppePos0;
                    }
                    set {
                        this.weichenbaugruppePos0 = value;
                    }
                }

                [System.Xml.Serialization.XmlAttributeAttribute("WeichenbaugruppeBeschreibung")]
                public string WeichenbaugruppeBeschreibung {
                    get {
                        return this.weichenbaugruppeBeschreibung;
                    }
                    set {
                        this.weichenbaugruppeBeschreibung = value;
                    }
                }

                [System.Xml.Serialization.XmlAttributeAttribute("WeichenbaugruppeNr")]
                public int WeichenbaugruppeNummer {
                    get {
                        return this.weichenbaugruppeNummer;
                    }
                    set {
                        this.weichenbaugruppeNummer = value;
                    }
                }

                [System.Xml.Serialization.XmlAttributeAttribute("WeichenbaugruppeIndex")]
                public int WeichenbaugruppeIndex {
                    get {
                        return this.weichenbaugruppeIndex;
                    }
                    set {
                        this.weichenbaugruppeIndex = value;
                    }
                }

                /// <summary>
                /// Shows the nullable count to XmlSerializer as a string: null is written as "" and
                /// "" reads back as null; any other text must parse as int or the setter throws.
                /// </summary>
                [System.Xml.Serialization.XmlAttributeAttribute("Animationen")]
                public string AnimationenCountInternal {
                    get {
                        return (AnimationenCount.HasValue ? AnimationenCount.Value.ToString() : "");
                    }
                    set {
                        // XmlSerializer does not call this setter when the attribute is absent, so
                        // the count then stays null as well.
                        if(value == "") AnimationenCount = null;
                        else AnimationenCount = int.Parse(value);
                    }
                }

                [System.Xml.Serialization.XmlIgnore()]
                public System.Nullable<int> AnimationenCount {
                    get {
                        return this.animationenCount;
                    }
                    set {
                        this.animationenCount = value;
                    }
                }
                /// <summary>
                /// Collects the animation descriptions of all landscapes in the linked file,
                /// skipping landscapes without animations. Datei, its Content and Landschaften must
                /// be set, and Landschaften must hold at least one entry, since index 0 is read
                /// first.
                /// </summary>
                public string[] CalculateAnimationen() {
                    // Descriptions are appended in landscape order, and inside each landscape in
                    // animation order.
                    System.Collections.Generic.List<string> Result = new System.Collections.Generic.List<string>();
                    Landschaft Ld = this.Datei.Content.Landschaften[0];
                    foreach(Landschaft CurLd in this.Datei.Content.Landschaften) {
                        // A landscape whose Animationen is null adds nothing instead of throwing.
                        if(CurLd.Animationen == null) continue;
                        foreach(Landschaft.Animation CurAnimation in CurLd.Animationen) {
                            Result.Add(CurAnimation.AniBeschreibung);
                        }
                    }
                    // RefreshAnimationen uses only the length of this array. Example: two
                    // landscapes with 2 and 1 animations give 3.
                    return Result.ToArray();
                }

                /// <summary>
                /// The linked file's content is needed only when the count is missing; with a
                /// stored count, Datei is not touched.
                /// </summary>
                public void SetAnimationen() {
                    // Only computes the count when none was read from the file, so a stored value
                    // is kept; RefreshAnimationen always recomputes.
                    if(this.AnimationenCount == null) this.RefreshAnimationen();
                }
                /// <summary>
                /// Overwrites a count that was read from the file, and AnimationenCountInternal
                /// then writes this new number.
                /// </summary>
                public void RefreshAnimationen() {
                    this.AnimationenCount = this.CalculateAnimationen().Length;
                }

                /// <summary>
                /// Position comes from element p; Angle is read from phi.
                /// </summary>
                [System.Xml.Serialization.XmlElementAttribute("p")]
                public Location Location {
                    get {
                        return this.location;
                    }
                    set {
                        this.location = value;
                    }
                }

                [System.Xml.Serialization.XmlElementAttribute("phi")]
                public Location Angle {
                    get {
                        return this.angle;
                    }
                    set {
                        this.angle = value;
                    }
                }

                /// <summary>
                /// Linked file whose Content supplies the landscapes for CalculateAnimationen.
                /// </summary>
                [System.Xml.Serialization.XmlElementAttribute("Datei")]
                public Datei Datei {
                    get {
                        return this.datei;
                    }
                    set {
                        this.datei = value;
                    }
                }

                /// <summary>
                /// Events of this frame, each written as an Ereignis element.
                /// </summary>
                [System.Xml.Serialization.XmlElementAttribute("Ereignis")]
                public Event[] Ereignisse {
                    get {
                        return this.ereignisse;
                    }
                    set {
                        this.ereignisse = value;
                    }
                }
                
                [System.Xml.Serialization.XmlAnyAttributeAttribute()]
                public System.Xml.XmlAttribute[] Attributes {
                    get {
                        return this.attributes;
                    }
                    set {
                        this.attributes = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyElementAttribute()]
                public System.Xml.XmlElement[] Elements {
                    get {
                        return this.elements;
                    }
                    set {
                        this.elements = value;
                    }
                }
            }

            /// <summary>
            /// Matrix cell of a signal, with a signal ID, a float MatrixGeschw, a bit pattern
            /// Signalbild and events.
            /// </summary>
            public class Matrix {
                private int signalID;

                private float matrixGeschw;

                /// <summary>
                /// Held as bool[] in memory and written as a single long attribute through
                /// SignalbildInternal.
                /// </summary>
                private bool[] signalbild;

                private Event[] ereignisse;

                private System.Xml.XmlAttribute[] attributes;

                private System.Xml.XmlElement[] elements;

                [System.Xml.Serialization.XmlAttributeAttribute("SignalID")]
                public int SignalID {
                    get {
                        return this.signalID;
                    }
                    set {
                        this.signalID = value;
                    }
                }

                [System.Xml.Serialization.XmlAttributeAttribute("MatrixGeschw")]
                public float MatrixGeschw {
                    get {
                        return this.matrixGeschw;
                    }
                    set {
                        this.matrixGeschw = value;
                    }
                }

                /// <summary>
                /// Packs Signalbild into one 64-bit attribute, bit i of the result being
                /// Signalbild[i]; null is written as 0. More than 64 entries throws
                /// ArgumentOutOfRangeException, fewer are padded with false. Example: { true,
                /// false, true } gives 5.
                /// </summary>
                [System.Xml.Serialization.XmlAttributeAttribute("Signalbild")]
                public long SignalbildInternal {
                    get {
                        // A null array writes 0, and 0 reads back as an empty array, not as null.
                        if(Signalbild == null) return 0;
                        // The values are copied into a list so that padding to 64 entries does not
                        // change the Signalbild array itself.
                        System.Collections.Generic.List<bool> BoolComponents = new System.Collections.Generic.List<bool>(Signalbild);
                        if(BoolComponents.Count > 64) throw new ArgumentOutOfRangeException("Signalbild");
                        while(BoolComponents.Count < 64) BoolComponents.Add(false);
                        // A BitArray built from bools sets bit i from entry i.
                        System.Collections.BitArray Bits = new System.Collections.BitArray(BoolComponents.ToArray());
                        // 64 bits / 8 = 8 bytes, the size BitConverter.ToInt64 reads from offset
                        // 0.
                        byte[] ByteComponents = new byte[Bits.Count / 8];
                        // CopyTo packs the bits into bytes lowest bit first, so entries 0 to 7
                        // form byte 0. Example: with only entry 63 true, byte 7 is 128, and on a
                        // little-endian machine the long is long.MinValue.
                        Bits.CopyTo(ByteComponents, 0);
                        return BitConverter.ToInt64(ByteComponents, 0);
                    }
                    set {
                        // Unpacks the attribute into 64 booleans in the byte order BitConverter
                        // uses on this machine, matching the getter.
                        System.Collections.BitArray Bits = new System.Collections.BitArray(BitConverter.GetBytes(value));
                        // This length is 64 on every call, because a long always has 8 bytes.
                        bool[] BoolComponents = new bool[Bits.Count];
                        Bits.CopyTo(BoolComponents, 0);
                        System.Collections.Generic.List<bool> CleanedBoolComponents = new System.Collections.Generic.List<bool>(BoolComponents);
                        // Trailing false entries are dropped, so reading 5 gives { true, false,
                        // true }, not 64 entries, and 0 gives an empty array rather than null. A
                        // read then write keeps the same number, but the array length is not kept.
                        while(CleanedBoolComponents.Count > 0 && !CleanedBoolComponents[CleanedBoolComponents.Count - 1]) {
                            CleanedBoolComponents.RemoveAt(CleanedBoolComponents.Count - 1);
                        }
                        // Example: -1 gives 64 true entries, and 4 gives { false, false, true }.
                        Signalbild = CleanedBoolComponents.ToArray();
                    }
                }

                [System.Xml.Serialization.XmlIgnore()]
                public bool[] Signalbild {
                    get {
                        return this.signalbild;
                    }
                    set {
                        this.signalbild = value;
                    }
                }

                [System.Xml.Serialization.XmlElementAttribute("Ereignis")]
                public Event[] Ereignisse {
                    get {
                        return this.ereignisse;
                    }
                    set {
                        this.ereignisse = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyAttributeAttribute()]
                public System.Xml.XmlAttribute[] Attributes {
                    get {
                        return this.attributes;
                    }
                    set {
                        this.attributes = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyElementAttribute()]
                public System.Xml.XmlElement[] Elements {
                    get {
                        return this.elements;
                    }
                    set {
                        this.elements = value;
                    }
                }
            }

            /// <summary>
            /// Named replacement signal with its own matrix cells, written under the same
            /// MatrixEintrag name that Signal uses.
            /// </summary>
            public class Ersatzsignal {
                private string ersatzsigBezeichnung;

                private Matrix[] matrixzellen;

                private System.Xml.XmlAttribute[] attributes;

                private System.Xml.XmlElement[] elements;
                [System.Xml.Serialization.XmlAttributeAttribute("ErsatzsigBezeichnung")]
                public string ErsatzsigBezeichnung {
                    get {
                        return this.ersatzsigBezeichnung;
                    }
                    set {
                        this.ersatzsigBezeichnung = value;
                    }
                }

                [System.Xml.Serialization.XmlElementAttribute("MatrixEintrag")]
                public Matrix[] Matrixzellen {
                    get {
                        return this.matrixzellen;
                    }
                    set {
                        this.matrixzellen = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyAttributeAttribute()]
                public System.Xml.XmlAttribute[] Attributes {
                    get {
                        return this.attributes;
                    }
                    set {
                        this.attributes = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyElementAttribute()]
                public System.Xml.XmlElement[] Elements {
                    get {
                        return this.elements;
                    }
                    set {
                        this.elements = value;
                    }
                }
            }
        }

        /// <summary>
        /// Data for one direction of an element: events, signals, a KoppelWeiche number and flag, a
        /// register number, a kilometre value with its pos flag, and vMax. All of it is stored as
        /// attributes or child elements.
        /// </summary>
        public class ElementInfo {
            private Event[] ereignisse;

            private Signal[] signale;

            private bool koppelWeicheNorm;

            private int koppelWeicheNummer;

            /// <summary>
            /// Read from Reg. RefreshRegisterById skips 0 and counts 5000 or more as automatic.
            /// </summary>
            private int register;

            private bool kilometrierungPositiv;

            /// <summary>
            /// Read from km; the pos attribute sits beside it in KilometrierungPositiv.
            /// </summary>
            private float kilometrierung;

            private float maxSpeed;

            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;
            [System.Xml.Serialization.XmlElementAttribute("Ereignis")]
            public Event[] Ereignisse {
                get {
                    return this.ereignisse;
                }
                set {
                    this.ereignisse = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("Signal")]
            public Signal[] Signale {
                get {
                    return this.signale;
                }
                set {
                    this.signale = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("KoppelWeicheNorm")]
            public bool KoppelWeicheNorm {
                get {
                    return this.koppelWeicheNorm;
                }
                set {
                    this.koppelWeicheNorm = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("KoppelWeicheNr")]
            public int KoppelWeicheNummer {
                get {
                    return this.koppelWeicheNummer;
                }
                set {
                    this.koppelWeicheNummer = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Reg")]
            public int Register {
                get {
                    return this.register;
                }
                set {
                    this.register = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("pos")]
            public bool KilometrierungPositiv {
                get {
                    return this.kilometrierungPositiv;
                }
                set {
                    this.kilometrierungPositiv = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("km")]
            public float Kilometrierung {
                get {
                    return this.kilometrierung;
                }
                set {
                    this.kilometrierung = value;
                }
            }

            /// <summary>
            /// The property vMax is backed by the field maxSpeed.
            /// </summary>
            [System.Xml.Serialization.XmlAttributeAttribute("vMax")]
            public float vMax {
                get {
                    return this.maxSpeed;
                }
                set {
                    this.maxSpeed = value;
                }
            }

            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }
        }

        /// <summary>
        /// Track element keyed by Nummer, with a location, a direction info and successor lists for
        /// each of its two sides. The green members map to the XML names containing Norm, and the
        /// blue members to those containing Gegen.
        /// </summary>
        public class Element {
            private int nummer;

            private int anschluss;

            /// <summary>
            /// Fkt attribute, kept as a 64-bit value.
            /// </summary>
            private long functions;

            private Location greenLocation;

            private Location blueLocation;

            /// <summary>
            /// Green side, read from InfoNormRichtung; Referenz.Reload picks it when StrNorm is
            /// true.
            /// </summary>
            private ElementInfo greenDirectionInfo;

            private ElementInfo blueDirectionInfo;

            /// <summary>
            /// NachNorm entries. The Fremdmodul lists beside it hold successor entries that also
            /// carry a Datei.
            /// </summary>
            private Nachfolger[] greenNachfolger;

            private Nachfolger[] blueNachfolger;

            private NachfolgerFremdmodul[] greenNachfolgerFremdmodul;

            private NachfolgerFremdmodul[] blueNachfolgerFremdmodul;

            private System.Xml.XmlAttribute[] attributes;

            private System.Xml.XmlElement[] elements;
            /// <summary>
            /// Key for Get_ElementById and for the duplicate check in RefreshBuffer.
            /// </summary>
            [System.Xml.Serialization.XmlAttributeAttribute("Nr")]
            public int Nummer {
                get {
                    return this.nummer;
                }
                set {
                    this.nummer = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Anschluss")]
            public int Anschluss {
                get {
                    return this.anschluss;
                }
                set {
                    this.anschluss = value;
                }
            }

            [System.Xml.Serialization.XmlAttributeAttribute("Fkt")]
            public long Functions {
                get {
                    return this.functions;
                }
                set {
                    this.functions = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("g")]
            public Location GreenLocation {
                get {
                    return this.greenLocation;
                }
                set {
                    this.greenLocation = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("b")]
            public Location BlueLocation {
                get {
                    return this.blueLocation;
                }
                set {
                    this.blueLocation = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("InfoNormRichtung")]
            public ElementInfo GreenDirectionInfo {
                get {
                    return this.greenDirectionInfo;
                }
                set {
                    this.greenDirectionInfo = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("InfoGegenRichtung")]
            public ElementInfo BlueDirectionInfo {
                get {
                    return this.blueDirectionInfo;
                }
                set {
                    this.blueDirectionInfo = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("NachNorm")]
            public Nachfolger[] GreenNachfolger {
                get {
                    return this.greenNachfolger;
                }
                set {
                    this.greenNachfolger = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("NachGegen")]
            public Nachfolger[] BlueNachfolger {
                get {
                    return this.blueNachfolger;
                }
                set {
                    this.blueNachfolger = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("NachNormModul")]
            public NachfolgerFremdmodul[] GreenNachfolgerFremdmodul {
                get {
                    return this.greenNachfolgerFremdmodul;
                }
                set {
                    this.greenNachfolgerFremdmodul = value;
                }
            }

            [System.Xml.Serialization.XmlElementAttribute("NachGegenModul")]
            public NachfolgerFremdmodul[] BlueNachfolgerFremdmodul {
                get {
                    return this.blueNachfolgerFremdmodul;
                }
                set {
                    this.blueNachfolgerFremdmodul = value;
                }
            }

            [System.Xml.Serialization.XmlAnyAttributeAttribute()]
            public System.Xml.XmlAttribute[] Attributes {
                get {
                    return this.attributes;
                }
                set {
                    this.attributes = value;
                }
            }

            [System.Xml.Serialization.XmlAnyElementAttribute()]
            public System.Xml.XmlElement[] Elements {
                get {
                    return this.elements;
                }
                set {
                    this.elements = value;
                }
            }

            /// <summary>
            /// Successor entry that holds only the number from attribute Nr, the same attribute
            /// name Element uses for Nummer.
            /// </summary>
            public class Nachfolger {
                private int nummer;

                private System.Xml.XmlAttribute[] attributes;

                private System.Xml.XmlElement[] elements;

                [System.Xml.Serialization.XmlAttributeAttribute("Nr")]
                public int Nummer {
                    get {
                        return this.nummer;
                    }
                    set {
                        this.nummer = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyAttributeAttribute()]
                public System.Xml.XmlAttribute[] Attributes {
                    get {
                        return this.attributes;
                    }
                    set {
                        this.attributes = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyElementAttribute()]
                public System.Xml.XmlElement[] Elements {
                    get {
                        return this.elements;
                    }
                    set {
                        this.elements = value;
                    }
                }
            }

            /// <summary>
            /// Successor entry that pairs an Nr value, kept as long, with a Datei child element.
            /// </summary>
            public class NachfolgerFremdmodul {
                private long anschlussReferenz;

                /// <summary>
                /// File named by this entry's Datei child element; it is not loaded or resolved by
                /// the shown code.
                /// </summary>
                private Datei datei;

                private System.Xml.XmlAttribute[] attributes;

                private System.Xml.XmlElement[] elements;
                /// <summary>
                /// Read from the attribute Nr like Nachfolger.Nummer, but kept as long.
                /// </summary>
                [System.Xml.Serialization.XmlAttributeAttribute("Nr")]
                public long AnschlussReferenz {
                    get {
                        return this.anschlussReferenz;
                    }
                    set {
                        this.anschlussReferenz = value;
                    }
                }

                [System.Xml.Serialization.XmlElementAttribute("Datei")]
                public Datei Datei {
                    get {
                        return this.datei;
                    }
                    set {
                        this.datei = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyAttributeAttribute()]
                public System.Xml.XmlAttribute[] Attributes {
                    get {
                        return this.attributes;
                    }
                    set {
                        this.attributes = value;
                    }
                }

                [System.Xml.Serialization.XmlAnyElementAttribute()]
                public System.Xml.XmlElement[] Elements {
                    get {
                        return this.elements;
                    }
                    set {
                        this.elements = value;
                    }
                }
            }
        }
    }
}
