/*
 * xUnit tests of the zip helpers, folder listing, the fixed-size record file, the recycle-bin
 * argument checks and the logger. xUnit builds a new instance per test, so each test gets its own
 * temporary folder, created in the constructor and deleted with all its content in Dispose. Tests
 * write their inputs into that folder through Ecrire and assert on what the library produces
 * there.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using BeldaTia;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;

namespace BeldaTia.Tests
{
    public class FichiersTests : IDisposable
    {
        private readonly string dossier = Path.Combine(Path.GetTempPath(), "beldatia_" + Guid.NewGuid().ToString("N"));

        public FichiersTests()
        {
            Directory.CreateDirectory(dossier);
        }

        public void Dispose()
        {
            Directory.Delete(dossier, true);
        }

        private string Ecrire(string nom, string contenu)
        {
            string chemin = Path.Combine(dossier, nom);
            File.WriteAllText(chemin, contenu);
            return chemin;
        }

        [Fact]
        public void ZipCreepuisExtrait_LesFichiersEtUnZipVide()
        {
            string zip = Path.Combine(dossier, "lot.zip");
            // The .zip given as input is expected to come back as an empty entry of 0 bytes, while
            // the .txt keeps its content.
            FichierZip.Creer(zip, new[] { Ecrire("a.txt", "bonjour"), Ecrire("b.zip", "pas lu") }, "essai", 5);
            string sortie = Path.Combine(dossier, "sortie");

            FichierZip.Extraire(zip, sortie, null);

            Assert.Equal("bonjour", File.ReadAllText(Path.Combine(sortie, "a.txt")));
            Assert.Equal(0, new FileInfo(Path.Combine(sortie, "b.zip")).Length);

            // Sizes written after the data, as a streaming writer does.
            var fluxContinu = new FluxSansPosition();
            using (var flux = new ZipOutputStream(fluxContinu))
            {
                flux.PutNextEntry(new ZipEntry("continu.txt"));
                flux.Write(new byte[] { 65, 66, 67 }, 0, 3);
            }
            File.WriteAllBytes(zip, fluxContinu.ToArray());
            FichierZip.Extraire(zip, sortie, null);
            Assert.Equal("ABC", File.ReadAllText(Path.Combine(sortie, "continu.txt")));
        }

        /// <summary>
        /// Only CanSeek is overridden; ToArray still returns everything written.
        /// </summary>
        private class FluxSansPosition : MemoryStream
        {
            public override bool CanSeek => false;
        }

        [Fact]
        public void ZipExtraire_IgnoreUneEntreeHorsDuDossier()
        {
            string zip = Path.Combine(dossier, "piege.zip");
            using (var flux = new ZipOutputStream(File.Create(zip)))
            {
                // "../evade.txt" would resolve into dossier, one level above sortie; the test
                // expects that entry to be skipped without an exception while ok.txt is still
                // extracted.
                foreach (string nom in new[] { "../evade.txt", "ok.txt" })
                {
                    flux.PutNextEntry(new ZipEntry(nom));
                    flux.Write(new byte[] { 65 }, 0, 1);
                }
            }
            string sortie = Path.Combine(dossier, "sortie");

            FichierZip.Extraire(zip, sortie, null);

            Assert.True(File.Exists(Path.Combine(sortie, "ok.txt")));
            Assert.False(File.Exists(Path.Combine(dossier, "evade.txt")));
        }

        [Fact]
        public void ListerFichiers_FiltreParExtensionEtLimite()
        {
            // b.TXT checks that extension matching ignores case, and the folder named d.txt checks
            // that directories are left out.
            Ecrire("a.txt", "1");
            Ecrire("b.TXT", "2");
            Ecrire("c.xml", "3");
            Directory.CreateDirectory(Path.Combine(dossier, "d.txt"));

            var texte = Repertoire.ListerFichiers(dossier, new List<string> { "*.txt" }, -1);
            // Filters may be given with or without the leading "*"; here ".xml" and "*.*" overlap,
            // yet the expected count is 3, the three files each counted once.
            var tous = Repertoire.ListerFichiers(dossier, new List<string> { ".xml", "*.*" }, -1);
            // A limit of 1 stops after one file, while -1 sets no limit.
            var premier = Repertoire.ListerFichiers(dossier, new List<string> { ".txt" }, 1);

            Assert.Equal(new[] { "a.txt", "b.TXT" }, texte.Select(Path.GetFileName).OrderBy(n => n).ToArray());
            Assert.Equal(3, tous.Count);
            Assert.Single(premier);
            // Assert.Throws needs the exact type, so a pattern with a second wildcard must raise a
            // plain Exception.
            Assert.Throws<Exception>(() => Repertoire.ListerFichiers(dossier, new List<string> { "*.t*t" }, -1));
        }

        /// <summary>
        /// With Pack = 1 and the default Ansi charset each char marshals to one byte, so a record
        /// is 2 + 40 = 42 bytes, which the file length 3 * 42 = 126 checks.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        private struct Enregistrement
        {
            public short Type;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 40)]
            public char[] Texte;
        }

        [Fact]
        public void FichierStructure_EcritLitEtRepositionne()
        {
            string chemin = Path.Combine(dossier, "blocs.tmp");
            var fichier = new FichierStructure<Enregistrement>(chemin, FileMode.Create, FileAccess.ReadWrite);
            for (short i = 1; i <= 3; i++)
            {
                fichier.EcrireBloc(new Enregistrement { Type = i, Texte = Utilitaire.VersTableauChar("b" + i, 40) });
            }
            Assert.Equal(3, fichier.NombreBloc);
            Assert.Equal(3 * 42, new FileInfo(chemin).Length);

            var lu = new Enregistrement();
            // Block 1 is byte 42; reading one block moves the stream to byte 84, hence
            // PositionBloc 2 afterwards.
            fichier.PositionBloc = 1;
            Assert.True(fichier.LireBloc(ref lu));
            Assert.Equal(2, lu.Type);
            Assert.Equal("b2", Utilitaire.VersChaine(lu.Texte));
            Assert.Equal(2, fichier.PositionBloc);
            // Block 3 is byte 126, the end of the file: Read returns 0, fewer than 42, so LireBloc
            // gives false and the position stays at 126.
            fichier.PositionBloc = 3;
            Assert.False(fichier.LireBloc(ref lu));

            // Texte is left null here; EcrireBloc zeroes its buffer before marshalling, so the
            // text reads back as 40 '\0' characters.
            fichier.EcrireBloc(new Enregistrement { Type = 4 });
            fichier.PositionBloc = 3;
            Assert.True(fichier.LireBloc(ref lu));
            Assert.Equal(new char[40], lu.Texte);
            fichier.Fermer();
        }

        [Fact]
        public void RecycleBin_RefuseUnCheminRelatifOuAbsent()
        {
            // A relative path is refused with ArgumentException before any check that the file or
            // folder exists.
            Assert.Throws<ArgumentException>(() => RecycleBin.MoveFileToRB("relatif.txt"));
            Assert.Throws<FileNotFoundException>(() => RecycleBin.MoveFileToRB(Path.Combine(dossier, "absent.txt")));
            Assert.Throws<ArgumentException>(() => RecycleBin.MoveDirectoryToRB("relatif"));
            Assert.Throws<DirectoryNotFoundException>(() => RecycleBin.MoveDirectoryToRB(Path.Combine(dossier, "absent")));
        }

        [Fact]
        public void Loggeur_EcritDansLeFichierAvecIndentationEtCodeErreur()
        {
            string trace = Path.Combine(dossier, "trace.log");
            // Loggeur keeps static state, so the finally block must reset the log file and
            // indentation, or later tests would write into a deleted folder.
            Loggeur.FichierLog = trace;
            try
            {
                // Indentation 1 gives two leading spaces before "<-"; the -3 set later gives none
                // at all rather than failing.
                Loggeur.Indentation = 1;
                Loggeur.Notifier("étape {0}", 1);
                Loggeur.Indentation = -3;
                Loggeur.NotifierErr("échec {0}", "x");
                // NotifierErr is expected to leave a six-character code that is not "000000" in
                // DernierMessageErreur.
                string code = Loggeur.DernierMessageErreur;

                // The log is read back with the Latin encoding so that the accented "é" compares
                // equal.
                string[] lignes = File.ReadAllLines(trace, Utilitaire.EncodageLatin);
                Assert.StartsWith("  <-", lignes[0]);
                Assert.EndsWith("::étape 1", lignes[0]);
                Assert.Equal("<-échec x", lignes[1]);
                Assert.Equal(6, code.Length);
                Assert.NotEqual("000000", code);
            }
            finally
            {
                Loggeur.FichierLog = null;
                Loggeur.Indentation = 0;
            }
        }
    }
}
