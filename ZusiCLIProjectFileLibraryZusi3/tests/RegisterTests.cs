/*
 * Checks how register numbers are indexed. RefreshRegisterById maps each register of a route to
 * the places that use it and records the used range below 5000 and from 5000 on.
 * RefreshRegisterTable then renumbers the registers of every module in a timetable into one
 * simulation-wide sequence.
 */
using System.Linq;
using Xunit;
using static ZusiCLIProject.FileLibrary.Zusi3.Tests.Zusidaten;

namespace ZusiCLIProject.FileLibrary.Zusi3.Tests
{
    public class RegisterTests
    {
        /// <summary>
        /// Reads one route from the given StrElement XML and builds its register index.
        /// </summary>
        private static Strecke Strecke(string elemente)
        {
            var strecke = Lies("<Zusi><Strecke>" + elemente + "</Strecke></Zusi>").Strecken[0];
            strecke.RefreshRegisterById();
            return strecke;
        }

        [Fact]
        public void RefreshRegisterById_collects_both_directions_and_the_bounds()
        {
            // Register 3 is used three times, and 0 counts as no register and is left out. Element
            // 5 has no direction info at all.
            var strecke = Strecke(@"
  <StrElement Nr=""1""><InfoNormRichtung Reg=""3""/><InfoGegenRichtung Reg=""5002""/></StrElement>
  <StrElement Nr=""2""><InfoNormRichtung Reg=""4999""/><InfoGegenRichtung Reg=""5000""/></StrElement>
  <StrElement Nr=""3""><InfoNormRichtung Reg=""3""/><InfoGegenRichtung Reg=""3""/></StrElement>
  <StrElement Nr=""4""><InfoNormRichtung Reg=""0""/></StrElement>
  <StrElement Nr=""5""/>");
            Assert.Equal(new[] { 3, 4999, 5000, 5002 }, strecke.RegisterById.Keys.OrderBy(k => k));
            var ziele = strecke.RegisterById[3];
            // Targets come in element order with green before blue: element 1 green, then element
            // 3 green and blue.
            Assert.Equal(new[] { 1, 3, 3 }, ziele.Select(z => z.DestElement.Nummer));
            Assert.Same(strecke.Streckenelemente[0].GreenDirectionInfo, ziele[0].DestElementInfo);
            Assert.Same(strecke.Streckenelemente[2].BlueDirectionInfo, ziele[1].DestElementInfo);
            Assert.Same(strecke, ziele[2].DestStr);
            // Numbers below 5000 count as manual and numbers from 5000 on as automatic, giving
            // bounds of 3 to 4999 and 5000 to 5002.
            Assert.Equal(new[] { 3, 4999, 5000, 5002 },
                new[] { strecke.MinUsedManualRegister, strecke.MaxUsedManualRegister, strecke.MinUsedAutoRegister, strecke.MaxUsedAutoRegister });

            // A route without registers gets no index and zero for every bound.
            var leer = Strecke("");
            Assert.Null(leer.RegisterById);
            Assert.Equal(new[] { 0, 0, 0, 0 },
                new[] { leer.MinUsedManualRegister, leer.MaxUsedManualRegister, leer.MinUsedAutoRegister, leer.MaxUsedAutoRegister });
        }

        [Fact]
        public void RefreshRegisterTable_packs_each_module_behind_the_one_before()
        {
            // There are five modules: Nord, one without registers, an empty file name, one without
            // Datei, and Sued. Only three of them get content below.
            var fahrplan = Lies(@"<Zusi><Fahrplan>
  <StrModul><Datei Dateiname=""Nord.st3""/></StrModul>
  <StrModul><Datei Dateiname=""Ohne.st3""/></StrModul>
  <StrModul><Datei Dateiname=""""/></StrModul>
  <StrModul/>
  <StrModul><Datei Dateiname=""Sued.st3""/></StrModul>
</Fahrplan></Zusi>").Fahrplaene[0];
            var nord = Strecke(@"<StrElement Nr=""1""><InfoNormRichtung Reg=""10""/><InfoGegenRichtung Reg=""5003""/></StrElement>
  <StrElement Nr=""2""><InfoNormRichtung Reg=""11""/><InfoGegenRichtung Reg=""5004""/></StrElement>");
            var ohne = Strecke(@"<StrElement Nr=""1""/>");
            var sued = Strecke(@"<StrElement Nr=""1""><InfoNormRichtung Reg=""4""/><InfoGegenRichtung Reg=""5000""/></StrElement>");
            fahrplan.Streckendateien[0].Datei.Content = new Zusi { Strecken = new[] { nord } };
            fahrplan.Streckendateien[1].Datei.Content = new Zusi { Strecken = new[] { ohne } };
            fahrplan.Streckendateien[4].Datei.Content = new Zusi { Strecken = new[] { sued } };

            // Manual registers are numbered from 0 and automatic ones from 5001, each module
            // continuing after the one before. Nord's 10 and 11 become 0 and 1, and Sued's 4
            // becomes 2. Nord's 5003 and 5004 become 5001 and 5002, and Sued's 5000 becomes 5003.
            fahrplan.RefreshRegisterTable();
            Assert.Equal(new[] { "10:0", "11:1", "5003:5001", "5004:5002" }, fahrplan.StrRegisterToGlobal[nord].Select(r => r.Key + ":" + r.Value).OrderBy(r => r));
            Assert.Empty(fahrplan.StrRegisterToGlobal[ohne]);
            Assert.Equal(new[] { "4:2", "5000:5003" }, fahrplan.StrRegisterToGlobal[sued].Select(r => r.Key + ":" + r.Value).OrderBy(r => r));
            // Modules without content get no entry, and a route without registers gets an empty
            // map. The simulation-wide index points back at the owning route.
            Assert.Equal(3, fahrplan.StrRegisterToGlobal.Count);
            Assert.Same(sued, fahrplan.SimRegisterById[5003][0].DestStr);

            // Without any modules, both tables end up null.
            fahrplan.Streckendateien = null;
            fahrplan.RefreshRegisterTable();
            Assert.Null(fahrplan.SimRegisterById);
            Assert.Null(fahrplan.StrRegisterToGlobal);
        }
    }
}
