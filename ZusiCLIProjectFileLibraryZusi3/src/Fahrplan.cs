/*
 * Maps a timetable XML element onto arrays of route-module entries (StrModul) and train entries
 * (Zug), each holding a Datei, and keeps unmapped attributes and child elements in Attributes and
 * Elements so they are written back on save. The four load methods walk one array and pass the
 * same base path and string-keyed Zusi buffer to each entry's Datei. RefreshRegisterTable reads
 * the Strecke objects reached through Datei.Content and gives every register one number across all
 * routes, so routes whose content is still null add nothing.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

namespace ZusiCLIProject.FileLibrary.Zusi3
{
    public class Fahrplan
    {
        private Streckendateieintrag[] streckendateien;
        private Zugdateieintrag[] zugdateien;
        private XmlAttribute[] attributes;
        private XmlElement[] elements;
        /// <summary>
        /// XmlElement on an array makes each StrModul child element one array item, with no
        /// wrapping element around them.
        /// </summary>
        [XmlElement("StrModul")]
        public Streckendateieintrag[] Streckendateien
        {
            get => streckendateien;
            set => streckendateien = value;
        }
        [XmlElement("Zug")]
        public Zugdateieintrag[] Zugdateien
        {
            get => zugdateien;
            set => zugdateien = value;
        }
        /// <summary>
        /// Collects each attribute that no other member maps, and the next property does the same
        /// for child elements, so such data survives a load and save.
        /// </summary>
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
        /// A null array returns at once, and null entries or entries without a Datei are skipped;
        /// the three methods below keep the same guard.
        /// </summary>
        public void ReloadStr(string zusiBasepath, Dictionary<string, Zusi> buffer)
        {
            if (Streckendateien == null)
                return;
            foreach (var streckendatei in Streckendateien)
            {
                if (streckendatei is null || streckendatei.Datei is null)
                    continue;
                streckendatei.Datei.Reload(zusiBasepath, buffer);
            }
        }
        public void LoadStr(string zusiBasepath, Dictionary<string, Zusi> buffer)
        {
            if (Streckendateien == null)
                return;
            foreach (var streckendatei in Streckendateien)
            {
                if (streckendatei is null || streckendatei.Datei is null)
                    continue;
                streckendatei.Datei.Load(zusiBasepath, buffer);
            }
        }
        public void ReloadZug(string zusiBasepath, Dictionary<string, Zusi> buffer)
        {
            if (Zugdateien == null)
                return;
            foreach (var zugdatei in Zugdateien)
            {
                if (zugdatei is null || zugdatei.Datei is null)
                    continue;
                zugdatei.Datei.Reload(zusiBasepath, buffer);
            }
        }
        public void LoadZug(string zusiBasepath, Dictionary<string, Zusi> buffer)
        {
            if (Zugdateien == null)
                return;
            foreach (var zugdatei in Zugdateien)
            {
                if (zugdatei is null || zugdatei.Datei is null)
                    continue;
                zugdatei.Datei.Load(zusiBasepath, buffer);
            }
        }

        /// <summary>
        /// Excluded from XML and filled only by RefreshRegisterTable; the key is the global
        /// register number.
        /// </summary>
        [XmlIgnore]
        public Dictionary<int, Strecke.RegisterDestination[]> SimRegisterById { get; set; }
        /// <summary>
        /// For each Strecke, maps the register numbers used inside that route to the global keys of
        /// SimRegisterById.
        /// </summary>
        [XmlIgnore]
        public Dictionary<Strecke, Dictionary<int, int>> StrRegisterToGlobal { get; set; }
        /// <summary>
        /// Numbers manual registers from 0 and automatic ones from 5001, packing routes one after
        /// another in the order of Streckendateien and Strecken. For example, a first route with
        /// manual registers 3 to 5 gets 0 to 2 and moves minMan to 3; a second route using 10 and
        /// 11 then gets 3 and 4. Gaps inside one route are kept, since its whole span from minimum
        /// to maximum is reserved.
        /// </summary>
        public void RefreshRegisterTable()
        {
            if (Streckendateien is null)
            {
                SimRegisterById = null;
                StrRegisterToGlobal = null;
            }
            else
            {
                SimRegisterById = new Dictionary<int, Strecke.RegisterDestination[]>();
                StrRegisterToGlobal = new Dictionary<Strecke, Dictionary<int, int>>();
                int minMan = 0;
                int minAuto = 5001;
                foreach (var str in Streckendateien)
                {
                    if (str is null || str.Datei is null || str.Datei.Content?.Strecken is null)
                        continue;
                    foreach (var str2 in str.Datei.Content.Strecken)
                    {
                        Dictionary<int, int> strRegToGlob = new Dictionary<int, int>();
                        foreach (var reg in str2.RegisterById)
                        {
                            int id = reg.Key;
                            // Ids below Strecke.MinAutomatikRegister count as manual; each kind is
                            // shifted so the route's lowest used register lands on the current
                            // start value.
                            if (id < Strecke.MinAutomatikRegister)
                                id += minMan - str2.MinUsedManualRegister;
                            else
                                id += minAuto - str2.MinUsedAutoRegister;
                            // Dictionary.Add throws ArgumentException if a global id repeats;
                            // adding the route's table below throws likewise if the same Strecke
                            // object occurs twice.
                            SimRegisterById.Add(id, reg.Value);
                            strRegToGlob.Add(reg.Key, id);
                        }
                        StrRegisterToGlobal.Add(str2, strRegToGlob);
                        // A minimum of int.MaxValue is treated as a route without manual
                        // registers, so the counter stays put; the automatic counter follows the
                        // same rule.
                        if (str2.MinUsedManualRegister != int.MaxValue)
                            minMan += str2.MaxUsedManualRegister - str2.MinUsedManualRegister + 1;
                        if (str2.MinUsedAutoRegister != int.MaxValue)
                            minAuto += str2.MaxUsedAutoRegister - str2.MinUsedAutoRegister + 1;
                    }
                }
            }
        }

        /// <summary>
        /// One StrModul entry: the route file reference plus its position p and rotation phi, both
        /// read as Location.
        /// </summary>
        public class Streckendateieintrag
        {
            private Datei datei;
            private Location location;
            private Location rotation;
            private XmlAttribute[] attributes;
            private XmlElement[] elements;
            [XmlElement("Datei")]
            public Datei Datei
            {
                get => datei;
                set => datei = value;
            }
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
        /// <summary>
        /// One Zug entry, holding only the train file reference besides unmapped XML content.
        /// </summary>
        public class Zugdateieintrag
        {
            private Datei datei;
            private XmlAttribute[] attributes;
            private XmlElement[] elements;
            [XmlElement("Datei")]
            public Datei Datei
            {
                get => datei;
                set => datei = value;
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
