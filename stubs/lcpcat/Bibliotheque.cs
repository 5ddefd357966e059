// Stand-in for the maker's library-database library lcpcat, which is not available here.
// Only the members GfxGateway calls, doing the work on plain files:
// - configuration: <folder>/<code>.xml, <Configuration Code="..."><Table Code="..."><Champ Nom="..."/></Table></Configuration>
// - library (.xml): <Bibliotheque Code="..."><Table Code="..."><Champ Nom="..."/>
//                   <Enregistrement Id="1"><Valeur Champ="...">text</Valeur></Enregistrement></Table></Bibliotheque>
// - library (.scx): the same document, gzip-compressed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;

namespace lcpcat
{
    /// <summary>The tables and fields of one library code.</summary>
    public class XConfiguration
    {
        internal readonly Dictionary<string, List<string>> Tables = new Dictionary<string, List<string>>();

        public string Code { get; private set; }

        /// <summary>The configuration of library <paramref name="code"/>, or null when there is none.</summary>
        public static XConfiguration Charger(string cheminBecpnet, string code)
        {
            string chemin = Path.Combine(cheminBecpnet ?? string.Empty, code + ".xml");
            if (!File.Exists(chemin)) return null;
            XElement racine = XDocument.Load(chemin).Root;
            var configuration = new XConfiguration { Code = (string)racine.Attribute("Code") ?? code };
            foreach (XElement table in racine.Elements("Table"))
            {
                configuration.Tables[(string)table.Attribute("Code")] = table.Elements("Champ").Select(c => (string)c.Attribute("Nom")).ToList();
            }
            return configuration;
        }

        public XBib CreerBibliotheque(bool initialiser)
        {
            var bib = new XBib(Code);
            bib.RendreCompatible(this);
            return bib;
        }
    }

    /// <summary>An open library: its tables and records, and the file it came from.</summary>
    public class XBib
    {
        private readonly Dictionary<string, XTable> _Tables = new Dictionary<string, XTable>();
        private string _Chemin;
        private string _Code;

        internal XBib(string code)
        {
            _Code = code;
        }

        /// <summary>Opens the library file (.xml form).</summary>
        public XBib(XConfiguration configuration, string chemin, bool lectureSeule, string cx)
            : this(configuration.Code)
        {
            _Chemin = chemin;
            EstLectureSeule = lectureSeule || new FileInfo(chemin).IsReadOnly;
            using (var flux = File.OpenRead(chemin)) Charger(XDocument.Load(flux));
        }

        public bool EstLectureSeule { get; private set; }

        internal void Charger(XDocument document)
        {
            _Code = (string)document.Root.Attribute("Code") ?? _Code;
            foreach (XElement eltTable in document.Root.Elements("Table"))
            {
                XTable table = AjouterTable((string)eltTable.Attribute("Code"));
                table.Champs.AddRange(eltTable.Elements("Champ").Select(c => (string)c.Attribute("Nom")).Where(c => !table.Champs.Contains(c)));
                foreach (XElement eltEnr in eltTable.Elements("Enregistrement"))
                {
                    var enr = new XEnregistrement(table, (int)eltEnr.Attribute("Id"));
                    foreach (XElement valeur in eltEnr.Elements("Valeur")) enr.Valeurs[(string)valeur.Attribute("Champ")] = valeur.Value;
                    table.Enregistrements.Add(enr);
                }
            }
        }

        internal XDocument VersDocument()
        {
            return new XDocument(new XElement("Bibliotheque", new XAttribute("Code", _Code),
                _Tables.Values.Select(t => new XElement("Table", new XAttribute("Code", t.Code),
                    t.Champs.Select(c => new XElement("Champ", new XAttribute("Nom", c))),
                    t.Enregistrements.Select(e => new XElement("Enregistrement", new XAttribute("Id", e.Id),
                        e.Valeurs.Select(v => new XElement("Valeur", new XAttribute("Champ", v.Key), v.Value))))))));
        }

        private XTable AjouterTable(string code)
        {
            XTable table;
            if (!_Tables.TryGetValue(code, out table))
            {
                table = new XTable(this, code);
                _Tables.Add(code, table);
            }
            return table;
        }

        /// <summary>Adds the tables and fields the configuration has and the library lacks.</summary>
        public void RendreCompatible(XConfiguration configuration)
        {
            foreach (KeyValuePair<string, List<string>> table in configuration.Tables)
            {
                XTable xTable = AjouterTable(table.Key);
                xTable.Champs.AddRange(table.Value.Where(c => !xTable.Champs.Contains(c)));
            }
        }

        /// <summary>The table of that code, or null.</summary>
        public XTable RecupererTable(string code)
        {
            XTable table;
            _Tables.TryGetValue(code, out table);
            return table;
        }

        public void Sauver()
        {
            Sauver(_Chemin);
        }

        public void Sauver(string chemin)
        {
            _Chemin = chemin;
            VersDocument().Save(chemin);
        }

        public void Fermer()
        {
            _Tables.Clear();
        }
    }

    public class XTable
    {
        internal readonly List<string> Champs = new List<string>();
        internal readonly List<XEnregistrement> Enregistrements = new List<XEnregistrement>();
        private int _DernierId;

        internal XTable(XBib bib, string code)
        {
            XBib = bib;
            Code = code;
        }

        internal XBib XBib { get; private set; }

        public string Code { get; private set; }

        internal int ProchainId()
        {
            _DernierId = Math.Max(_DernierId, Enregistrements.Count == 0 ? 0 : Enregistrements.Max(e => e.Id)) + 1;
            return _DernierId;
        }

        /// <summary>The record of that id, or null.</summary>
        public XEnregistrement RecupererElement(int id)
        {
            return Enregistrements.FirstOrDefault(e => e.Id == id);
        }

        public IEnumerable<T> RecupererListeElement<T>() where T : XEnregistrement
        {
            return Enregistrements.OfType<T>().ToList();
        }

        /// <summary>A new record with the next free id, not yet in the table.</summary>
        public XEnregistrement CreerNouvelEnregistrement(bool attribuerId, object parent, object champParent, object valeurs, object options)
        {
            return new XEnregistrement(this, attribuerId ? ProchainId() : 0);
        }

        /// <summary>Adds the record, or copies it onto the record of the same id, and returns the kept instance.</summary>
        public T AjouterEtRecupererEnregistrement<T>(T enregistrement) where T : XEnregistrement
        {
            var existant = RecupererElement(enregistrement.Id) as T;
            if (existant != null && !ReferenceEquals(existant, enregistrement))
            {
                foreach (KeyValuePair<string, string> valeur in enregistrement.Valeurs) existant.Valeurs[valeur.Key] = valeur.Value;
                return existant;
            }
            enregistrement.Table = this;
            if (existant == null) Enregistrements.Add(enregistrement);
            return enregistrement;
        }
    }

    public class XEnregistrement
    {
        internal readonly Dictionary<string, string> Valeurs = new Dictionary<string, string>();

        internal XEnregistrement(XTable table, int id)
        {
            Table = table;
            Id = id;
        }

        internal XTable Table { get; set; }

        public int Id { get; private set; }

        public XBib XBib
        {
            get { return Table.XBib; }
        }

        /// <summary>The field's value as text ("" when not set).</summary>
        public string RecupererValeur(string champ)
        {
            string valeur;
            return Valeurs.TryGetValue(champ, out valeur) ? valeur : string.Empty;
        }

        /// <summary>The field's value in the type of <paramref name="defaut"/>, or the default when empty.</summary>
        public T RecupererValeur<T>(string champ, T defaut)
        {
            string valeur = RecupererValeur(champ);
            if (valeur.Length == 0) return defaut;
            return (T)Convert.ChangeType(valeur, typeof(T), CultureInfo.InvariantCulture);
        }

        public void DefinirValeur(string champ, object valeur)
        {
            Valeurs[champ] = Convert.ToString(valeur, CultureInfo.InvariantCulture);
        }

        public void Supprimer()
        {
            Table.Enregistrements.Remove(this);
        }

        /// <summary>
        /// Copies the record into the table of the same code in <paramref name="bibDest"/> under a new id,
        /// with <paramref name="champParent"/> set to <paramref name="idParent"/>; returns the new id.
        /// </summary>
        public int Dupliquer(string champParent, int idParent, XBib bibDest, object correspondances, bool recursif, object filtre, object options)
        {
            XTable destination = bibDest.RecupererTable(Table.Code);
            var copie = new XEnregistrement(destination, destination.ProchainId());
            foreach (KeyValuePair<string, string> valeur in Valeurs) copie.Valeurs[valeur.Key] = valeur.Value;
            if (!string.IsNullOrEmpty(champParent)) copie.DefinirValeur(champParent, idParent);
            destination.Enregistrements.Add(copie);
            return copie.Id;
        }
    }

    /// <summary>The configuration folder the .scx files are read and written with.</summary>
    public class ContexteBiblio
    {
        public ContexteBiblio(string cheminBecpnet)
        {
            EnregistreurFichierCat = new EnregistreurFichierCat();
        }

        public EnregistreurFichierCat EnregistreurFichierCat { get; private set; }
    }

    /// <summary>Writes a library in the .scx form.</summary>
    public class EnregistreurFichierCat
    {
        public void GenererFichierCat(string chemin, XBib bib, string code)
        {
            using (var flux = new GZipStream(File.Create(chemin), CompressionMode.Compress))
            {
                bib.VersDocument().Save(flux);
            }
        }
    }

    public static class GestionFichierCat
    {
        /// <summary>Reads a library in the .scx form.</summary>
        public class LecteurFichierCat
        {
            private readonly string _Chemin;

            public LecteurFichierCat(string chemin, ContexteBiblio contexte)
            {
                _Chemin = chemin;
            }

            public XBib RecupererXBib(XConfiguration configuration)
            {
                var bib = new XBib(configuration.Code);
                using (var flux = new GZipStream(File.OpenRead(_Chemin), CompressionMode.Decompress))
                {
                    bib.Charger(XDocument.Load(flux));
                }
                bib.RendreCompatible(configuration);
                return bib;
            }
        }
    }
}
