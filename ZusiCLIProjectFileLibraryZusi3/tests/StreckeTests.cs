/*
 * Checks the lookups of a route and the way references are resolved. Get_ReferenzById and
 * Get_ElementById scan the arrays until RefreshBuffer builds a buffer, then answer from that
 * buffer until InvalidateBuffer. Referenz and Eintrag objects resolve Destination on Load and
 * again on Reload. Signal frames count the animations of their linked landscape file.
 */
using System;
using System.Collections.Generic;
using Xunit;
using static ZusiCLIProject.FileLibrary.Zusi3.Tests.Zusidaten;

namespace ZusiCLIProject.FileLibrary.Zusi3.Tests
{
    public class StreckeTests
    {
        [Fact]
        public void Lookups_scan_until_the_buffer_is_built_and_then_answer_from_it()
        {
            // Before any buffer exists, lookups scan the arrays, and a missing number gives null.
            var strecke = Lies(Zusidaten.Strecke).Strecken[0];
            var referenz = strecke.Get_ReferenzById(8);
            Assert.Equal(8, referenz.ReferenzNr);
            Assert.Equal(2, strecke.Get_ElementById(2).Nummer);
            Assert.Null(strecke.Get_ReferenzById(99));

            // Once built, the buffer answers even after the arrays are replaced, and
            // UpdateBufferIfInvalidated leaves a valid buffer alone.
            strecke.RefreshBuffer();
            var neu = new Strecke.Referenz { ReferenzNr = 8 };
            strecke.Referenzen = new[] { neu };
            strecke.Streckenelemente = new Strecke.Element[0];
            Assert.Same(referenz, strecke.Get_ReferenzById(8));
            Assert.Equal(2, strecke.Get_ElementById(2).Nummer);
            Assert.Null(strecke.Get_ElementById(99));
            strecke.UpdateBufferIfInvalidated();
            Assert.Same(referenz, strecke.Get_ReferenzById(8));

            // After invalidating, lookups scan the current arrays again. The next
            // UpdateBufferIfInvalidated rebuilds from them, so later array changes are once more
            // not seen.
            strecke.InvalidateBuffer();
            Assert.Same(neu, strecke.Get_ReferenzById(8));
            Assert.Null(strecke.Get_ElementById(2));
            strecke.UpdateBufferIfInvalidated();
            strecke.Referenzen = new Strecke.Referenz[0];
            Assert.Same(neu, strecke.Get_ReferenzById(8));
        }

        [Fact]
        public void RefreshBuffer_names_a_number_used_twice()
        {
            var strecke = Lies(Zusidaten.Strecke).Strecken[0];
            // A duplicate number in either array makes RefreshBuffer throw, and the message names
            // the kind and the number.
            strecke.Referenzen[1].ReferenzNr = 7;
            Assert.Contains("Referenz 7", Assert.Throws<ArgumentException>(() => strecke.RefreshBuffer()).Message);
            strecke.Referenzen[1].ReferenzNr = 8;
            strecke.Streckenelemente[1].Nummer = 1;
            Assert.Contains("Streckenelement 1", Assert.Throws<ArgumentException>(() => strecke.RefreshBuffer()).Message);
        }

        [Fact]
        public void Referenz_points_at_the_direction_that_StrNorm_names()
        {
            var strecke = Lies(Zusidaten.Strecke).Strecken[0];
            var element = strecke.Streckenelemente[0];
            var gruen = strecke.Referenzen[0];
            var blau = strecke.Referenzen[1];
            // StrNorm true points at the element's green direction, and false points at the blue
            // one.
            gruen.Load(strecke);
            blau.Load(strecke);
            Assert.Same(element.GreenDirectionInfo, gruen.Destination);
            Assert.Same(element.BlueDirectionInfo, blau.Destination);

            // Load keeps a destination it has already found, while Reload resolves it anew from
            // the changed flag.
            blau.StreckenelementNormrichtung = true;
            blau.Load(strecke);
            Assert.Same(element.BlueDirectionInfo, blau.Destination);
            blau.Reload(strecke);
            Assert.Same(element.GreenDirectionInfo, blau.Destination);

            // When the element number does not exist, Reload leaves the previous destination in
            // place.
            blau.StreckenelementNr = 99;
            blau.StreckenelementNormrichtung = false;
            blau.Reload(strecke);
            Assert.Same(element.GreenDirectionInfo, blau.Destination);
        }

        [Fact]
        public void Eintrag_looks_in_the_given_route_or_in_the_linked_module()
        {
            using (var daten = new Zusidaten())
            {
                daten.Schreib(@"Strecken\Sued\Sued.st3", @"<Zusi><Strecke><ReferenzElemente ReferenzNr=""4""/></Strecke><Strecke><ReferenzElemente ReferenzNr=""3"" Info=""Sued""/></Strecke></Zusi>");
                var strecke = Lies(Zusidaten.Strecke).Strecken[0];
                var fahrstrasse = strecke.Fahrstrassen[0];
                // A FahrstrSignal has no Datei, so Ref 7 is looked up in the route passed in.
                fahrstrasse.Signale[0].Load(strecke);
                Assert.Same(strecke.Referenzen[0], fahrstrasse.Signale[0].Destination);

                // Sued.st3 holds Ref 3 only in its second route, so every route of the loaded
                // module is searched.
                var ziel = fahrstrasse.Zielpunkte[0];
                ziel.Datei.Load(daten.Basis, new Dictionary<string, Zusi>());
                ziel.Load(strecke);
                Assert.Equal("Sued", ziel.Destination.Info);
                // Load keeps the destination it found. Reload with 8, which the module lacks,
                // gives null.
                ziel.ReferenzNr = 8;
                ziel.Load(strecke);
                Assert.Equal("Sued", ziel.Destination.Info);
                ziel.Reload(strecke);
                Assert.Null(ziel.Destination);

                // An empty or null file name falls back to the route passed in, where 8 is the
                // second reference.
                ziel.Datei.Dateiname = "";
                ziel.Reload(strecke);
                Assert.Same(strecke.Referenzen[1], ziel.Destination);
                ziel.Datei.Dateiname = null;
                ziel.Reload(strecke);
                Assert.Same(strecke.Referenzen[1], ziel.Destination);
            }
        }

        [Fact]
        public void Frames_count_the_animations_of_their_linked_landscape()
        {
            using (var daten = new Zusidaten())
            {
                daten.Schreib(@"Signale\Hs.ls3", @"<Zusi><Landschaft><Animation AniBeschreibung=""Fluegel""/><Animation AniBeschreibung=""Licht""/></Landschaft>
<Landschaft/><Landschaft><Animation AniBeschreibung=""Blende""/></Landschaft></Zusi>");
                // This frame links Hs.ls3 and already carries Animationen=2 from the route XML.
                var frame = Lies(Zusidaten.Strecke).Strecken[0].Streckenelemente[0].GreenDirectionInfo.Signale[0].Dateilinks[0];
                frame.Datei.Load(daten.Basis, null);
                // The descriptions of all landscapes in the linked file are listed in order, and
                // the empty middle landscape adds none.
                Assert.Equal(new[] { "Fluegel", "Licht", "Blende" }, frame.CalculateAnimationen());
                // SetAnimationen keeps an existing count, RefreshAnimationen always recounts, and
                // SetAnimationen fills in a null count.
                frame.SetAnimationen();
                Assert.Equal(2, frame.AnimationenCount);
                frame.RefreshAnimationen();
                Assert.Equal(3, frame.AnimationenCount);
                frame.AnimationenCount = null;
                frame.SetAnimationen();
                Assert.Equal(3, frame.AnimationenCount);
            }
        }

        [Fact]
        public void Signal_counts_a_frame_without_animations_as_one()
        {
            var signal = Lies(@"<Zusi><Strecke><StrElement><InfoNormRichtung><Signal>
  <SignalFrame Animationen=""0""/><SignalFrame Animationen=""3""/><SignalFrame Animationen=""2""/>
</Signal></InfoNormRichtung></StrElement></Strecke></Zusi>").Strecken[0].Streckenelemente[0].GreenDirectionInfo.Signale[0];
            // A frame with 0 animations counts as 1, so the frames before the third give 1 + 3 = 4
            // and all frames give 4 + 2 = 6. A frame that is not in the signal throws.
            Assert.Equal(4, signal.CountAnimationenBefore(signal.Dateilinks[2]));
            Assert.Equal(6, signal.CountAnimationen());
            Assert.Throws<ArgumentOutOfRangeException>(() => signal.CountAnimationenBefore(new Strecke.Signal.Frame()));
        }
    }
}
