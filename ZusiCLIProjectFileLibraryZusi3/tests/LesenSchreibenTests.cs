/*
 * Reads hand-written Zusi XML for a route, a landscape, a timetable and a cab. Each test checks
 * that every element and attribute lands in its mapped property, while unmapped ones are kept in
 * Attributes and Elements. Further tests check that writing back keeps that unmapped content,
 * writes booleans as 1 and 0, and stays stable over a second round trip. The last two cover the
 * bit packing of Signalbild and the UTM conversion between kilometres and metres.
 */
using System;
using System.Drawing;
using Xunit;
using static ZusiCLIProject.FileLibrary.Zusi3.Tests.Zusidaten;

namespace ZusiCLIProject.FileLibrary.Zusi3.Tests
{
    public class LesenSchreibenTests
    {
        [Fact]
        public void Route_is_read_with_its_elements_references_routes_and_signals()
        {
            // The constant is qualified because, inside this namespace, the bare name Strecke
            // means the route type.
            var zusi = Lies(Zusidaten.Strecke);
            var strecke = zusi.Strecken[0];
            // Ver and RekTiefe have no property of their own, so they sit in Attributes, and the
            // Unbekannt element sits in Elements.
            Assert.Equal("A.1", zusi.Attributes[0].Value);
            Assert.Equal("RekTiefe", strecke.Attributes[0].Name);
            Assert.Equal("Unbekannt", strecke.Elements[0].Name);
            Assert.Equal(@"Strecken\Nord\Nord.ls3", strecke.LandschaftsDatei.Dateiname);
            Assert.Equal("U", strecke.UTMPoint.Zone2);
            Assert.Equal(4f, strecke.Standorte[0].LookAt.X);

            Assert.Equal(new[] { 7, 8 }, Array.ConvertAll(strecke.Referenzen, r => r.ReferenzNr));
            Assert.True(strecke.Referenzen[0].StreckenelementNormrichtung);

            var element = strecke.Streckenelemente[0];
            // InfoNormRichtung becomes the green direction and InfoGegenRichtung the blue one.
            // NachNorm and NachGegen fill GreenNachfolger and BlueNachfolger, and NachGegenModul
            // fills BlueNachfolgerFremdmodul, keeping its Nr as AnschlussReferenz 12.
            Assert.Equal(3L, element.Functions);
            Assert.Equal(100f, element.BlueLocation.Y);
            Assert.Equal(10, element.GreenDirectionInfo.Register);
            Assert.True(element.GreenDirectionInfo.KilometrierungPositiv);
            Assert.Equal(5003, element.BlueDirectionInfo.Register);
            Assert.Equal("Farbe", element.BlueDirectionInfo.Attributes[0].Name);
            Assert.Equal(2, element.GreenNachfolger[0].Nummer);
            Assert.Equal(12L, element.BlueNachfolgerFremdmodul[0].AnschlussReferenz);
            Assert.Equal(1, strecke.Streckenelemente[1].BlueNachfolger[0].Nummer);

            var signal = element.GreenDirectionInfo.Signale[0];
            Assert.Equal("Nordstadt", signal.Stellwerk);
            Assert.Equal(2, signal.Dateilinks[0].AnimationenCount);
            // Signalbild 5 is binary 101, unpacked lowest bit first into true, false, true. The
            // Ersatzsignal entry's 8 is checked in its packed form.
            Assert.Equal(new[] { true, false, true }, signal.Matrixzellen[0].Signalbild);
            Assert.Equal(16.5f, signal.Matrixzellen[0].MatrixGeschw);
            Assert.Equal("Zs1", signal.Ersatzsignale[0].ErsatzsigBezeichnung);
            Assert.Equal(8L, signal.Ersatzsignale[0].Matrixzellen[0].SignalbildInternal);

            var fahrstrasse = strecke.Fahrstrassen[0];
            Assert.Equal("TypZug", fahrstrasse.FahrstrTyp);
            Assert.Equal(@"Strecken\Sued\Sued.st3", fahrstrasse.Zielpunkte[0].Datei.Dateiname);
            // Every Fahrstrasse child reads its Ref into ReferenzNr: FahrstrStart 7,
            // FahrstrRegister 9, FahrstrAufloesung 10, FahrstrTeilaufloesung 11,
            // FahrstrSigHaltfall 12 and FahrstrWeiche 13.
            Assert.Equal(new[] { 7, 9, 10, 11, 12, 13 }, new[] { fahrstrasse.Startpunkte[0].ReferenzNr, fahrstrasse.Register[0].ReferenzNr,
                fahrstrasse.AufloesungenGes[0].ReferenzNr, fahrstrasse.AufloesungenTeil[0].ReferenzNr, fahrstrasse.Haltfall[0].ReferenzNr, fahrstrasse.Weichen[0].ReferenzNr });
            // FahrstrWeichenlage stays an unmapped attribute. FahrstrSignalZeile maps to
            // ValidZeile, FahrstrSignalErsatzsignal=1 to IsErsatzsignal, and FahrstrSignalSpalte
            // to ValidSpalte.
            Assert.Equal("FahrstrWeichenlage", fahrstrasse.Weichen[0].Attributes[0].Name);
            Assert.Equal(3, fahrstrasse.Signale[0].ValidZeile);
            Assert.True(fahrstrasse.Signale[0].IsErsatzsignal);
            Assert.Equal(14, fahrstrasse.Vorsignale[0].ReferenzNr);
            Assert.Equal(2, fahrstrasse.Vorsignale[0].ValidSpalte);
        }

        [Fact]
        public void Landscape_is_read_with_animations_and_linked_files()
        {
            // The AniNrs children become AniNummern, and p and phi inside Verknuepfte become
            // Location and Rotation.
            var landschaft = Lies(@"<Zusi><Landschaft Neu=""1"">
  <Animation AniID=""4"" AniBeschreibung=""Fluegel"" AniLoopen=""1""><AniNrs AniNr=""2""/><AniNrs AniNr=""3""/></Animation>
  <Verknuepfte GruppenName=""Mast""><Datei Dateiname=""Signale\Mast.ls3""/><p X=""1""/><phi Z=""2""/></Verknuepfte>
</Landschaft></Zusi>").Landschaften[0];
            var animation = landschaft.Animationen[0];
            Assert.Equal(4, animation.AniID);
            Assert.True(animation.AniLoopen);
            Assert.Equal(new[] { 2, 3 }, Array.ConvertAll(animation.AniNummern, n => n.AniNr));
            var verknuepfung = landschaft.Verknuepfungen[0];
            Assert.Equal("Mast", verknuepfung.GruppenName);
            Assert.Equal(@"Signale\Mast.ls3", verknuepfung.Datei.Dateiname);
            Assert.Equal(1f, verknuepfung.Location.X);
            Assert.Equal(2f, verknuepfung.Rotation.Z);
            Assert.Equal("Neu", landschaft.Attributes[0].Name);
        }

        [Fact]
        public void Timetable_is_read_with_route_modules_and_trains()
        {
            var fahrplan = Lies(@"<Zusi><Fahrplan Zeitmodus=""1"">
  <StrModul><Datei Dateiname=""Strecken\Nord\Nord.st3""/><p X=""10""/><phi Z=""1""/></StrModul>
  <Zug><Datei Dateiname=""Fahrplaene\RB.trn""/></Zug>
  <Begruessung/>
</Fahrplan></Zusi>").Fahrplaene[0];
            Assert.Equal(@"Strecken\Nord\Nord.st3", fahrplan.Streckendateien[0].Datei.Dateiname);
            Assert.Equal(10f, fahrplan.Streckendateien[0].Location.X);
            Assert.Equal(1f, fahrplan.Streckendateien[0].Rotation.Z);
            Assert.Equal(@"Fahrplaene\RB.trn", fahrplan.Zugdateien[0].Datei.Dateiname);
            Assert.Equal("Zeitmodus", fahrplan.Attributes[0].Name);
            Assert.Equal("Begruessung", fahrplan.Elements[0].Name);
        }

        [Fact]
        public void Cab_is_read_with_instruments_points_and_textures()
        {
            // The four InstrPkt children become Pt1 to Pt4, and the EinzelTextur inside FstTextur
            // becomes a nested Texturen list.
            var melder = Lies(@"<Zusi><Fuehrerstand><Grafik><Melder PhysikGroesse=""3"" Faktor=""0.5"" InstrName=""Tacho"" MaxBildNr=""9"">
  <InstrPkt1 X=""12.5"" Y=""40""/>
  <FstTextur><EinzelTextur Uol=""0.25"" Vur=""1""><Datei Dateiname=""Fst\Tacho.png""/></EinzelTextur></FstTextur>
  <InstrPkt2 X=""2""/><InstrPkt3 X=""3""/><InstrPkt4 X=""4"" Y=""5""/>
</Melder></Grafik></Fuehrerstand></Zusi>").Fuehrerstaende[0].Grafiken[0].Melders[0];
            Assert.Equal(3, melder.PhysikGroesse);
            Assert.Equal(0.5f, melder.Faktor);
            Assert.Equal("Tacho", melder.InstrName);
            Assert.Equal(9, melder.MaxBildNr);
            Assert.Equal(new PointF(12.5f, 40f), melder.Pt1.Point);
            Assert.Equal(new[] { 2f, 3f, 4f }, new[] { melder.Pt2.X, melder.Pt3.X, melder.Pt4.X });
            // Setting Point writes both coordinates, so Pt4.Y becomes 8.
            melder.Pt4.Point = new PointF(7f, 8f);
            Assert.Equal(8f, melder.Pt4.Y);
            var textur = melder.Texturen[0].Texturen[0];
            Assert.Equal(0.25f, textur.Uol);
            Assert.Equal(1f, textur.Vur);
            Assert.Equal(@"Fst\Tacho.png", textur.TexturDatei.Dateiname);
        }

        [Fact]
        public void Serialize_writes_booleans_as_digits_and_keeps_unknown_content()
        {
            // On writing, booleans come out as 1 or 0 and never as true, Signalbild is written in
            // packed form, and unmapped content is written back. A second round trip gives the
            // same text.
            var text = Schreib(Lies(Zusidaten.Strecke));
            Assert.Contains(@"pos=""1""", text);
            Assert.Contains(@"StrNorm=""0""", text);
            Assert.Contains(@"FahrstrSignalErsatzsignal=""1""", text);
            Assert.Contains(@"Ver=""A.1""", text);
            Assert.Contains(@"<Unbekannt A=""1"" />", text);
            Assert.Contains(@"FahrstrWeichenlage=""2""", text);
            Assert.Contains(@"Signalbild=""5""", text);
            Assert.DoesNotContain("true", text);
            Assert.Equal(text, Schreib(Lies(text)));
        }

        [Fact]
        public void Signalbild_is_packed_into_bits_up_to_64_entries()
        {
            // Entry i sets bit i, so true, false, true gives 1 + 4 = 5.
            var matrix = new Strecke.Signal.Matrix { Signalbild = new[] { true, false, true } };
            Assert.Equal(5L, matrix.SignalbildInternal);
            matrix.SignalbildInternal = 5L;
            Assert.Equal(new[] { true, false, true }, matrix.Signalbild);
            // long.MinValue has only bit 63 set, so it unpacks to 64 entries with the last one
            // true and packs back to the same value.
            matrix.SignalbildInternal = long.MinValue;
            Assert.Equal(64, matrix.Signalbild.Length);
            Assert.Equal(long.MinValue, matrix.SignalbildInternal);
            // A null array packs to 0. Sixty-five entries do not fit into a long, so reading the
            // packed value throws.
            matrix.Signalbild = null;
            Assert.Equal(0L, matrix.SignalbildInternal);
            matrix.Signalbild = new bool[65];
            Assert.Throws<ArgumentOutOfRangeException>(() => matrix.SignalbildInternal);
        }

        [Fact]
        public void UTM_converts_whole_kilometres_to_metres_and_back()
        {
            // UTM_WE 500 and UTM_NS 5400 are kilometres, giving 500000 and 5400000 metres with Z
            // at 0.
            var ort = Lies(Zusidaten.Strecke).Strecken[0].UTMPoint.ToLocation();
            Assert.Equal(new[] { 500000f, 5400000f, 0f }, new[] { ort.X, ort.Y, ort.Z });
            // Converting back keeps whole kilometres and drops the fraction toward zero, so
            // 500999.9 gives 500 and -1500 gives -1.
            var utm = Strecke.UTM.FromLocationGrob(new Location { X = 500999.9f, Y = -1500f }, 32, "U");
            Assert.Equal(new[] { 500, -1, 32 }, new[] { utm.WE, utm.NS, utm.Zone });
            Assert.Equal("U", utm.Zone2);
        }
    }
}
