/*
 * Reads the timetable file with one buffer shared by every load, then handles each timetable in
 * turn: it loads the route modules and train files, rebuilds each route's own register index, and
 * then builds the timetable-wide table from those indexes. For each route it prints which local
 * register maps to which simulation-wide one. At the end it serializes the timetable back to the
 * console.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace ZusiCLIProject.FileLibrary.Zusi3.Example
{
    /// <summary>
    /// Loads a timetable with its route modules and train files, prints the register numbers of
    /// every module, local and simulation-wide, and writes the timetable back.
    /// Usage: ZusiCLIProjectFileLibraryZusi3Example.exe zusiDataFolder timetablePath
    /// </summary>
    public static class Program
    {
        public static void Main(string[] args)
        {
            // Because every Load call shares this buffer, a file named in several places is read
            // only once.
            var buffer = new Dictionary<string, Zusi>();
            var fahrplanDatei = new Datei { Dateiname = args[1] };
            fahrplanDatei.Load(args[0], buffer);
            foreach (var fahrplan in fahrplanDatei.Content.Fahrplaene)
            {
                fahrplan.LoadStr(args[0], buffer);
                fahrplan.LoadZug(args[0], buffer);
                foreach (var modul in fahrplan.Streckendateien)
                    foreach (var strecke in modul.Datei.Content.Strecken)
                        strecke.RefreshRegisterById();
                fahrplan.RefreshRegisterTable();
                foreach (var modul in fahrplan.Streckendateien)
                    foreach (var strecke in modul.Datei.Content.Strecken)
                        Console.WriteLine("{0}: {1}", modul.Datei.NameOnly,
                            string.Join(", ", fahrplan.StrRegisterToGlobal[strecke].OrderBy(r => r.Key).Select(r => r.Key + " -> " + r.Value)));
            }
            var writer = XmlWriter.Create(Console.Out, new XmlWriterSettings { Indent = true });
            fahrplanDatei.Content.Serialize(writer);
            // The writer is never disposed, so this Flush is what pushes the XML out.
            writer.Flush();
            Console.WriteLine();
        }
    }
}
