/*
 * Provides helpers that the tests import with using static. It gives a temporary data folder that
 * files are written into by Zusi-style relative names, plus helpers that turn XML text into a Zusi
 * object and back. A test holds the folder in a using block, so it is removed at the end, and
 * passes Basis as the data folder to Load.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;

namespace ZusiCLIProject.FileLibrary.Zusi3.Tests
{
    /// <summary>
    /// A Zusi data folder under the temp folder, removed again after the test.
    /// </summary>
    public sealed class Zusidaten : IDisposable
    {
        /// <summary>
        /// The name is random under the temp folder, and the folder itself is created only by
        /// Schreib.
        /// </summary>
        public readonly string Basis = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        /// <summary>
        /// Writes a file under its Zusi name, whose backslashes are this machine's separators.
        /// </summary>
        public void Schreib(string dateiname, string xml)
        {
            var pfad = Path.Combine(Basis, dateiname.Replace('\\', Path.DirectorySeparatorChar));
            // Missing parent folders are created first, so a nested name can be written into an
            // empty data folder.
            Directory.CreateDirectory(Path.GetDirectoryName(pfad));
            File.WriteAllText(pfad, xml);
        }

        /// <summary>
        /// Removes the whole folder tree together with everything written into it.
        /// </summary>
        public void Dispose() => Directory.Delete(Basis, true);

        /// <summary>
        /// Parses the XML text by way of its UTF-8 bytes.
        /// </summary>
        public static Zusi Lies(string xml) => Zusi.Deserialize(new MemoryStream(Encoding.UTF8.GetBytes(xml)));

        /// <summary>
        /// Writes without an XML declaration, so the output can be compared and fed back into Lies.
        /// Disposing the writer flushes it before the text is taken.
        /// </summary>
        public static string Schreib(Zusi zusi)
        {
            var text = new StringBuilder();
            using (var writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
                zusi.Serialize(writer);
            return text.ToString();
        }

        /// <summary>
        /// A route that holds every part the library maps, and some that it does not.
        /// </summary>
        public const string Strecke = @"<Zusi Ver=""A.1""><Strecke RekTiefe=""2"">
  <Datei Dateiname=""Strecken\Nord\Nord.ls3""/>
  <UTM UTM_WE=""500"" UTM_NS=""5400"" UTM_Zone=""32"" UTM_Zone2=""U""/>
  <StreckenStandort StrInfo=""Bahnhof""><p X=""1"" Y=""2"" Z=""3""/><lookat X=""4""/><up Z=""1""/></StreckenStandort>
  <ReferenzElemente ReferenzNr=""7"" StrElement=""1"" StrNorm=""1"" RefTyp=""4"" Info=""Signal A""/>
  <ReferenzElemente ReferenzNr=""8"" StrElement=""1"" StrNorm=""0""/>
  <StrElement Nr=""1"" Fkt=""3"" Anschluss=""1"">
    <g X=""0"" Y=""0""/><b X=""0"" Y=""100""/>
    <InfoNormRichtung Reg=""10"" vMax=""27.5"" km=""1.5"" pos=""1"">
      <Signal Signalname=""A"" Stellwerk=""Nordstadt"" SignalTyp=""1"">
        <SignalFrame Animationen=""2""><Datei Dateiname=""Signale\Hs.ls3""/></SignalFrame>
        <MatrixEintrag Signalbild=""5"" MatrixGeschw=""16.5""/>
        <Ersatzsignal ErsatzsigBezeichnung=""Zs1""><MatrixEintrag Signalbild=""8""/></Ersatzsignal>
      </Signal>
    </InfoNormRichtung>
    <InfoGegenRichtung Reg=""5003"" Farbe=""blau""/>
    <NachNorm Nr=""2""/>
    <NachGegenModul Nr=""12""><Datei Dateiname=""Strecken\Sued\Sued.st3""/></NachGegenModul>
  </StrElement>
  <StrElement Nr=""2""><NachGegen Nr=""1""/></StrElement>
  <Fahrstrasse FahrstrName=""A - B"" FahrstrTyp=""TypZug"" Laenge=""500"">
    <FahrstrStart Ref=""7""/>
    <FahrstrZiel Ref=""3""><Datei Dateiname=""Strecken\Sued\Sued.st3""/></FahrstrZiel>
    <FahrstrRegister Ref=""9""/>
    <FahrstrAufloesung Ref=""10""/>
    <FahrstrTeilaufloesung Ref=""11""/>
    <FahrstrSigHaltfall Ref=""12""/>
    <FahrstrWeiche Ref=""13"" FahrstrWeichenlage=""2""/>
    <FahrstrSignal Ref=""7"" FahrstrSignalZeile=""3"" FahrstrSignalErsatzsignal=""1""/>
    <FahrstrVSignal Ref=""14"" FahrstrSignalSpalte=""2""/>
  </Fahrstrasse>
  <Unbekannt A=""1""/>
</Strecke></Zusi>";
    }
}
