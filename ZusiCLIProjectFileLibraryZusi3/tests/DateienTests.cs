/*
 * Checks how Datei resolves a relative name against a data folder. Load fills Content only when it
 * is empty, and Reload always replaces it. A buffer keyed by name hands the same Zusi object to
 * every Datei of that name instead of reading the disk again. The tests also cover names that
 * denote no file, NameOnly, and a timetable that loads its route and train files while skipping
 * missing entries.
 */
using System.Collections.Generic;
using Xunit;
using static ZusiCLIProject.FileLibrary.Zusi3.Tests.Zusidaten;

namespace ZusiCLIProject.FileLibrary.Zusi3.Tests
{
    public class DateienTests
    {
        /// <summary>
        /// The {0} placeholder becomes the animation description, so the assertions can tell which
        /// version of the file was read.
        /// </summary>
        private const string Landschaft = @"<Zusi><Landschaft><Animation AniBeschreibung=""{0}""/></Landschaft></Zusi>";

        [Fact]
        public void Load_reads_a_backslash_path_once_and_the_buffer_shares_it()
        {
            using (var daten = new Zusidaten())
            {
                daten.Schreib(@"Routes\A\land.ls3", string.Format(Landschaft, "alt"));
                var buffer = new Dictionary<string, Zusi>();
                var datei = new Datei { Dateiname = @"Routes\A\land.ls3" };
                datei.Load(daten.Basis, buffer);
                Assert.Equal("alt", datei.Content.Landschaften[0].Animationen[0].AniBeschreibung);

                // The file changes on disk, yet a second Datei of the same name gets the buffered
                // object. Reload with the buffer takes it too, so nothing here sees neu.
                daten.Schreib(@"Routes\A\land.ls3", string.Format(Landschaft, "neu"));
                var zweite = new Datei { Dateiname = @"Routes\A\land.ls3" };
                zweite.Load(daten.Basis, buffer);
                Assert.Same(datei.Content, zweite.Content);
                datei.Reload(daten.Basis, buffer);
                Assert.Same(zweite.Content, datei.Content);

                var geladen = datei.Content;
                // Without a buffer, Load leaves content that is already loaded in place, while
                // Reload reads the disk again and picks up the new text.
                datei.Load(daten.Basis, null);
                Assert.Same(geladen, datei.Content);
                datei.Reload(daten.Basis, null);
                Assert.Equal("neu", datei.Content.Landschaften[0].Animationen[0].AniBeschreibung);
            }
        }

        [Theory]
        [InlineData(null)]
        [InlineData("")]
        [InlineData("\\")]
        [InlineData("/")]
        public void A_name_without_file_gives_no_content(string dateiname)
        {
            var buffer = new Dictionary<string, Zusi>();
            // Content starts out non-null, so the assertions show that Reload clears it. A lone
            // separator counts as no file, and nothing goes into the buffer.
            var datei = new Datei { Dateiname = dateiname, Content = new Zusi() };
            datei.Reload("Zusi", buffer);
            Assert.Null(datei.Content);
            Assert.Empty(buffer);
        }

        [Theory]
        [InlineData(@"Routes\A\land.ls3", "land.ls3")]
        [InlineData(@"Routes/A\", "A")]
        [InlineData(@"\", @"\")]
        public void NameOnly_is_the_last_piece_of_the_path(string dateiname, string name)
        {
            // The path splits at both kinds of slash and a trailing separator is dropped, so
            // Routes/A\ gives A. A name that is only a separator comes back unchanged.
            Assert.Equal(name, new Datei { Dateiname = dateiname }.NameOnly);
        }

        [Fact]
        public void Timetable_loads_and_reloads_its_route_modules_and_train_files()
        {
            using (var daten = new Zusidaten())
            {
                daten.Schreib(@"Strecken\Nord\Nord.st3", @"<Zusi><Strecke><StrElement Nr=""1""/></Strecke></Zusi>");
                daten.Schreib(@"Strecken\Sued\Sued.st3", @"<Zusi><Strecke><StrElement Nr=""2""/></Strecke></Zusi>");
                daten.Schreib(@"Fahrplaene\RB.trn", @"<Zusi><Zug Nummer=""1""/></Zusi>");
                // The second StrModul and the first Zug carry no Datei, so loading has to skip
                // them.
                daten.Schreib("Fahrplan.fpn", @"<Zusi><Fahrplan>
  <StrModul><Datei Dateiname=""Strecken\Nord\Nord.st3""/></StrModul>
  <StrModul/>
  <StrModul><Datei Dateiname=""Strecken\Sued\Sued.st3""/></StrModul>
  <Zug/>
  <Zug><Datei Dateiname=""Fahrplaene\RB.trn""/></Zug>
</Fahrplan></Zusi>");
                var buffer = new Dictionary<string, Zusi>();
                var fahrplanDatei = new Datei { Dateiname = "Fahrplan.fpn" };
                fahrplanDatei.Load(daten.Basis, buffer);
                var fahrplan = fahrplanDatei.Content.Fahrplaene[0];
                // Null slots are added on top. The modules become Nord, null, no file, Sued, and
                // the trains become null, no file, RB, so index 3 is Sued and train index 2 is RB.
                fahrplan.Streckendateien = new[] { fahrplan.Streckendateien[0], null, fahrplan.Streckendateien[1], fahrplan.Streckendateien[2] };
                fahrplan.Zugdateien = new[] { null, fahrplan.Zugdateien[0], fahrplan.Zugdateien[1] };

                fahrplan.LoadStr(daten.Basis, buffer);
                fahrplan.LoadZug(daten.Basis, buffer);
                Assert.Equal(2, fahrplan.Streckendateien[3].Datei.Content.Strecken[0].Streckenelemente[0].Nummer);
                Assert.Equal("Zug", fahrplan.Zugdateien[2].Datei.Content.Elements[0].Name);
                // The four buffer entries are the timetable, both route modules and the train
                // file.
                Assert.Equal(4, buffer.Count);

                daten.Schreib(@"Strecken\Nord\Nord.st3", @"<Zusi><Strecke><StrElement Nr=""3""/></Strecke></Zusi>");
                daten.Schreib(@"Fahrplaene\RB.trn", @"<Zusi><Zug Nummer=""2""/></Zusi>");
                // With a null buffer, LoadStr keeps the Nord content already loaded (element 1),
                // while ReloadStr and ReloadZug read the changed files again.
                fahrplan.LoadStr(daten.Basis, null);
                Assert.Equal(1, fahrplan.Streckendateien[0].Datei.Content.Strecken[0].Streckenelemente[0].Nummer);
                fahrplan.ReloadStr(daten.Basis, null);
                fahrplan.ReloadZug(daten.Basis, null);
                Assert.Equal(3, fahrplan.Streckendateien[0].Datei.Content.Strecken[0].Streckenelemente[0].Nummer);
                Assert.Equal("2", fahrplan.Zugdateien[2].Datei.Content.Elements[0].GetAttribute("Nummer"));
            }
        }
    }
}
