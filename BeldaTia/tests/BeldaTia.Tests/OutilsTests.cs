/*
 * xUnit tests pinning the expected results of the text, unit, XML, message and conversion helpers
 * and of the image and colour utilities. Each test calls a helper with fixed input and asserts the
 * exact output, so they document edge cases such as null input, unknown keys and case. Decimal
 * output is built with the current culture's separator, and the image tests rely on
 * System.Drawing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Xml.Linq;
using BeldaTia;
using Xunit;

namespace BeldaTia.Tests
{
    public class OutilsTests
    {
        [Fact]
        public void Unites_LibelleEtUniteDepuisIntitule()
        {
            Assert.Equal("m²", GestUnite.ObtenirLibelle(GestUnite.CstUnite.Metre_Carre));
            Assert.Equal("€", GestUnite.ObtenirLibelle(GestUnite.CstUnite.Franc));
            Assert.Equal(string.Empty, GestUnite.ObtenirLibelle(GestUnite.CstUnite.NonDefini));
            // The test pins the exact text returned for inconnue3, not an empty string.
            Assert.Equal("CSTUNITENORECONNUE2", GestUnite.ObtenirLibelle(GestUnite.CstUnite.inconnue3));
            // TexteVersUnite matches the enum name with case: "Metre" is found, "metre" gives
            // Inexistante.
            Assert.Equal(GestUnite.CstUnite.Metre, GestUnite.TexteVersUnite("Metre"));
            Assert.Equal(GestUnite.CstUnite.Inexistante, GestUnite.TexteVersUnite("metre"));

            // Unlike TexteVersUnite, title matching ignores case ("NMK/mK", "M"). "K12 zone" still
            // gives K, while "KAb" and null give NonDefini.
            Assert.Equal(GestUnite.CstUnite.Lambda, GestUnite.DeterminerUniteAPartirIntitule("NMK/mK"));
            Assert.Equal(GestUnite.CstUnite.Metre, GestUnite.DeterminerUniteAPartirIntitule("M"));
            Assert.Equal(GestUnite.CstUnite.Metre_Carre, GestUnite.DeterminerUniteAPartirIntitule("m²"));
            Assert.Equal(GestUnite.CstUnite.K, GestUnite.DeterminerUniteAPartirIntitule("K"));
            Assert.Equal(GestUnite.CstUnite.K, GestUnite.DeterminerUniteAPartirIntitule("K12 zone"));
            Assert.Equal(GestUnite.CstUnite.NonDefini, GestUnite.DeterminerUniteAPartirIntitule("KAb"));
            Assert.Equal(GestUnite.CstUnite.NonDefini, GestUnite.DeterminerUniteAPartirIntitule(null));
        }

        [Fact]
        public void Unite2_FormateValeurSingulierPlurielZeroEtNull()
        {
            // With format "0.0", 1 gives "1,0 jour" (or "1.0 jour", by culture) and 2.5 gives the
            // plural. Zero with true gives TexteSi0, zero with false gives the bare number without
            // unit, and null gives TexteNull.
            var unite = new Unite2<int>(1, "jour", "0.0") { TexteUnitePluriel = "jours", TexteSi0 = "aucun", TexteNull = "-" };
            string sep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

            Assert.Equal("1" + sep + "0 jour", unite.FormateValeur(1, true));
            Assert.Equal("2" + sep + "5 jours", unite.FormateValeur(2.5, true));
            Assert.Equal("aucun", unite.FormateValeur(0, true));
            Assert.Equal("0" + sep + "0", unite.FormateValeur(0, false));
            Assert.Equal("-", unite.FormateValeur(null, true));
        }

        [Fact]
        public void ExplorateurTexte_ParcourtEtExtrait()
        {
            var explorateur = new ExplorateurTexte("Nom=Dupont;Ville=PARIS;");

            // "Nom=Dupont;Ville=PARIS;" has ';' at 10 and '=' at 16. The first call returns the
            // text before ';' and moves past it to 11, so the next call starts at "Ville".
            Assert.Equal("Nom=Dupont", explorateur.RecupererJusquA(";"));
            Assert.Equal("Ville=", explorateur.RecupererJusquA("=", ExplorateurTexte.EnumInclureChaineRecherche.Oui));
            // Search is case-sensitive until EstInsensibleCasse is set; the failed search must not
            // move the position, or the later search could miss "PARIS".
            Assert.False(explorateur.TrouverSuivant("paris"));
            explorateur.EstInsensibleCasse = true;
            // DebutChaineRecherche leaves the position on the first character of the match, index
            // 17, which TexteAPartirPosition shows.
            Assert.True(explorateur.TrouverSuivant("paris", ExplorateurTexte.EnumNouveauPositionnement.DebutChaineRecherche_HandleWithCare));
            Assert.Equal("PARIS;", explorateur.TexteAPartirPosition);
            // Searching back from 17 finds the '=' at 16.
            Assert.True(explorateur.TrouverPrecedent("="));
            Assert.Equal(16, explorateur.Position);
            // A separator that is not found gives null rather than the rest of the text.
            Assert.Null(explorateur.RecupererJusquA("#"));

            // In "x,y,z" the commas are at 1 and 3. Two backward searches give 3 and then 1, so
            // each one starts strictly before the current position, and a third finds nothing.
            var arriere = new ExplorateurTexte("x,y,z");
            arriere.TrouverSuivant("z");
            Assert.True(arriere.TrouverPrecedent(","));
            Assert.Equal(3, arriere.Position);
            Assert.True(arriere.TrouverPrecedent(","));
            Assert.Equal(1, arriere.Position);
            Assert.False(arriere.TrouverPrecedent(","));
        }

        [Fact]
        public void XExtensionEtXTools_XPathSynchroEtMinuscules()
        {
            var document = XDocument.Parse("<Lot><Ligne v='1'/><Ligne v='2'><Sous NomFichierSrc='s'/></Ligne></Lot>");
            XElement racine = document.Root;
            XElement seconde = racine.Elements("Ligne").Last();

            // The path uses a 1-based index among same-name siblings and starts with "//", and
            // evaluating it finds the same element back.
            Assert.Equal("//Lot/Ligne[2]", seconde.XPathRecupererChemin());
            Assert.Same(seconde, document.XPathEvaluerXElement(seconde.XPathRecupererChemin()));
            Assert.Equal("2", document.XPathEvaluerString("/Lot/Ligne[2]/@v"));
            Assert.Equal(2, document.XPathEvaluerInt("/Lot/Ligne[2]/@v"));
            Assert.Equal(2, racine.XPathEvaluerInt("Ligne[2]/@v"));
            // Ligne[9] does not exist, so the given default 0.0 is returned.
            Assert.Equal(0.0, racine.XPathEvaluer("Ligne[9]/@v", 0.0));
            // count() yields a number, not a node or attribute, and XPathEvaluerString is expected
            // to give null for it.
            Assert.Null(racine.XPathEvaluerString("count(Ligne)"));

            var source = XElement.Parse("<a x='1' y='2' z='3'/>");
            var dest = XElement.Parse("<a x='9' w='4' z='0'/>");
            // Source x=1 y=2 z=3 into x=9 w=4 z=0 with z excluded: x is overwritten to 1, w is
            // removed, z keeps 0 and y is appended last, giving x z y. True reports that dest
            // changed.
            Assert.True(XTools.SynchroniserAttributs(source, dest, new List<string> { "z" }));
            Assert.Equal("<a x=\"1\" z=\"0\" y=\"2\" />", dest.ToString());

            // NomBalise lowers element names through the whole tree, so both children become
            // "ligne".
            XTools.ConvertirToutesBalisesEnMinuscule(racine, XTools.EnumElementConversionMinuscule.NomBalise);
            Assert.Equal("lot", racine.Name.LocalName);
            Assert.Equal(2, racine.Elements("ligne").Count());
        }

        [Fact]
        public void MessageLogEtListeLibelle_RangentEtRetrouvent()
        {
            var log = new MessageLog(MessageLog.EnumType.Normal, "racine");
            var erreur = log.AjouterEtRecupererMessage(MessageLog.EnumType.Erreur, "code {0}", 12);
            // The same message object is passed again, yet the test expects only one Erreur entry.
            log.AjouterMessage(erreur);
            log.AjouterMessage(MessageLog.EnumType.Avertissement, "attention");

            Assert.Equal("code 12", log.RecupererListeMessageLog()[MessageLog.EnumType.Erreur].Single().Message);
            Assert.Single(log.RecupererListeMessageLog()[MessageLog.EnumType.Avertissement]);

            var libelles = new ListeLibelle<int> { { 1, "un" } };
            Assert.Equal("un", libelles.Libelle(1));
            // A missing key gives this fixed text instead of throwing.
            Assert.Equal("LibelleListeCleNonTrouvee", libelles.Libelle(7));
        }

        [Fact]
        public void Utilitaire_ChainesEtConversions()
        {
            // The trailing space is dropped before the backslash is added.
            Assert.Equal(@"C:\dossier\", @"C:\dossier ".AvecSlash());
            Assert.Equal(@"C:\dossier", Utilitaire.SansSlash(@"C:\dossier\"));
            // The end delimiter is taken as the last one in the text, so "a[b]c]" gives "b]c". In
            // "<<a" no "<" follows the start, so the result is null.
            Assert.Equal("b]c", Utilitaire.ChaineEntre("a[b]c]", "[", "]"));
            Assert.Equal("b", Utilitaire.ChaineEntre("a<<b>>c", "<<", ">>"));
            Assert.Null(Utilitaire.ChaineEntre("<<a", "<<", "<"));
            // Replacement ignores case: "UN" and "Un" are both replaced, and "DEUX" is left alone.
            Assert.Equal("un DEUX un", Utilitaire.RemplacerChaine("UN DEUX Un", "un", "un"));
            Assert.Equal("a_b", Utilitaire.FiltrerChaineAlphaNumerique("a-b", '_'));
            // Quotes group words into one argument and are removed; the double space gives no
            // empty argument.
            Assert.Equal(new[] { "prog", "mon fichier.txt", "-v" }, Utilitaire.ExtraireArguments("prog \"mon fichier.txt\"  -v"));
            Assert.Equal(42, Utilitaire.Convertir("42", 0));
            // Text that does not parse returns the default given.
            Assert.Equal(-1, Utilitaire.Convertir("abc", -1));
            Assert.Equal(true, Utilitaire.Convertir<bool?>("True", null));
            Assert.Equal(5L, Utilitaire.Convertir<long?>("5", null));
            Assert.False(Utilitaire.CommenceParChiffre("a1"));
            Assert.Equal("Surface1", Utilitaire.FiltrerNomBalise("Surface1"));
            // A name starting with a digit gets a "c" prefix; other names are kept.
            Assert.Equal("c1a", Utilitaire.FiltrerNomBalise("1a"));

            var format = new StringFormat();
            Utilitaire.AssignerPropriete(format, "Alignment", "Center", null);
            Assert.Equal(StringAlignment.Center, format.Alignment);
            // "Image:logo" is resolved through the resource manager, whose override returns a 1×1
            // bitmap for "logo".
            Assert.NotNull(Utilitaire.ParseValeurChaine(typeof(Image), "Image:logo", new Ressources(), true));

            // '|' separates rows and ';' separates columns, so [1,1] is the second value of the
            // second row, 4.
            double[,] grille = Utilitaire.ConvertirChaineEnTableau2Dimensions("1;2|3;4");
            Assert.Equal(4.0, grille[1, 1]);
            Assert.Equal("1;2|3;4", Utilitaire.ConvertirTableauEnChaine(new[,] { { 1, 2 }, { 3, 4 } }));
            // An item that does not parse becomes 0.
            Assert.Equal(new[] { 1.0, 0.0 }, Utilitaire.ConvertirChaineEnTableau1Dimension("1;x"));
            Assert.Equal(new[] { 1.0, 2.5, 3.0 }, Utilitaire.ConvertirChaineEnTableau1Dimension(Utilitaire.ConvertirTableauEnChaine(new[] { 1, 2.5, 3 })));
        }

        private class Ressources : System.Resources.ResourceManager
        {
            public override object GetObject(string name) => name == "logo" ? new Bitmap(1, 1) : null;
        }

        [Fact]
        public void Utilitaire_CouleursMimeHachageEncodages()
        {
            // Eight hex digits are read as ARGB, with alpha 0x80 = 128; "r;g;b" gives an opaque
            // colour, and unreadable text gives Fuchsia.
            Assert.Equal(Color.FromArgb(128, 255, 0, 0), Utilitaire.ChaineVersCouleur("#80FF0000"));
            Assert.Equal(Color.FromArgb(1, 2, 3), Utilitaire.ChaineVersCouleur("1;2;3"));
            Assert.Equal(Color.Fuchsia, Utilitaire.ChaineVersCouleur("pasunecouleur"));
            Assert.Equal("rgb(1,2,3)", Utilitaire.CouleurVersChaine(Color.FromArgb(1, 2, 3)));

            Assert.Equal("application/pdf", Utilitaire.RecupererTypeMime(@"c:\a\rapport.PDF"));
            Assert.Equal("application/octet-stream", Utilitaire.RecupererTypeMime("sans_extension"));

            // MD5 of "abc" is the standard test vector, so the hash is written in lower-case hex.
            Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Utilitaire.GenererHachage("abc", MD5.Create()));
            // Paths differing only in case must hash alike.
            Assert.Equal(Utilitaire.HacherCheminComplet(@"C:\A"), Utilitaire.HacherCheminComplet(@"c:\a"));

            Assert.Equal(new byte[] { 0xE9 }, Utilitaire.EncodageLatin.GetBytes("é"));
            // ISO-8859-1 maps "é" to 0xE9, and ISO-8859-15 maps "€" to 0xA4.
            Assert.Equal(new byte[] { 0xA4 }, Utilitaire.EncodageLatin15.GetBytes("€"));
        }

        [Fact]
        public void Utilitaire_ImagesEtFichiers()
        {
            var image = new Bitmap(40, 20);
            using (Graphics g = Graphics.FromImage(image)) g.Clear(Color.Red);

            // 40×20 within 20×20 scales by 0.5 and keeps the aspect ratio, giving 20×10.
            Assert.Equal(new Size(20, 10), Utilitaire.RedimensionnerImageParTailleMax(image, 20, 20).Size);
            // The rotated box is 100·cos30 + 50·sin30 ≈ 111.6 wide and 100·sin30 + 50·cos30 ≈ 93.3
            // high, rounded up to 112×94.
            Assert.Equal(new Size(112, 94), Utilitaire.EffectuerRotationImage(new Bitmap(100, 50), 30).Size);
            var coin = new Bitmap(100, 50);
            using (Graphics g = Graphics.FromImage(coin)) g.FillRectangle(Brushes.Blue, 0, 0, 20, 20);
            // 390° is 30° plus a full turn; the loop samples every fourth pixel to check that both
            // give the same picture.
            Bitmap a30 = Utilitaire.EffectuerRotationImage(coin, 30), a390 = Utilitaire.EffectuerRotationImage(coin, 390);
            for (int x = 0; x < a30.Width; x += 4)
                for (int y = 0; y < a30.Height; y += 4)
                    Assert.Equal(a30.GetPixel(x, y), a390.GetPixel(x, y));
            Color gris = Utilitaire.AppliquerFiltreImage(image, Utilitaire.EnumFiltreImage.GrisNtsc).GetPixel(5, 5);
            Assert.True(gris.R == gris.G && gris.G == gris.B);
            // The width is fixed at 30, so the height scales to 20 × 30 / 40 = 15.
            Assert.Equal(new Size(30, 15), Utilitaire.DeterminerTailleRedimensionnement(
                Utilitaire.EnumMethodeDeterminationRedimensionnement.LargeurFixeImposee, new Size(40, 20), 30, 5));

            string absent = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            // A missing file is reported as such, whatever version is asked for.
            Assert.Equal(Utilitaire.EnumStatutVersionFichier.FichierInexistant, Utilitaire.TesterVersionFichier(absent, "1.0"));
            Assert.Equal("a_b.txt", Utilitaire.FiltrerNomFichier("a/b.txt", '_'));
        }
    }
}
