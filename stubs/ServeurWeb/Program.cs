// Stand-in for the remote SOAP web service and the reporting service, which cannot be reached here.
// An HttpListener on 127.0.0.1 at the port given on the command line (ServeurWeb.exe <port>):
// - POST with a SOAPAction header: an XML reply naming the action's method, the posted document's
//   root element and its element count;
// - POST to /reporting: the XML (key in the query's "cle") or a zip (Cle.txt and the XML inside),
//   the XML read in the encoding that its declaration names;
//   with a key and a document that parses, a small PDF naming the root element and its element
//   count; otherwise an XML message with a Libelle attribute and a CodeRetour element;
// - anything else: 404.
// Each request is written on the standard output as "<method> <path and query>", and each reporting
// document read as "reporting <key> <its text, URL-escaped>".
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace ServeurWeb
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            var ecoute = new HttpListener();
            ecoute.Prefixes.Add("http://127.0.0.1:" + int.Parse(args[0]) + "/");
            ecoute.Start();
            Console.WriteLine("pret");
            while (true)
            {
                HttpListenerContext contexte = ecoute.GetContext();
                try
                {
                    Repondre(contexte);
                }
                catch (Exception ex)
                {
                    Console.Error.WriteLine(ex);
                    contexte.Response.StatusCode = 500;
                }
                contexte.Response.Close();
            }
        }

        private static void Repondre(HttpListenerContext contexte)
        {
            HttpListenerRequest requete = contexte.Request;
            Console.WriteLine(requete.HttpMethod + " " + requete.Url.PathAndQuery);
            byte[] corps;
            using (var memoire = new MemoryStream())
            {
                requete.InputStream.CopyTo(memoire);
                corps = memoire.ToArray();
            }

            string action = requete.Headers["SOAPAction"];
            if (requete.HttpMethod == "POST" && action != null)
            {
                XDocument document = XDocument.Parse(Encoding.UTF8.GetString(corps));
                string methode = action.Trim('"').Trim('/').Split('/').Last();
                var reponse = new XElement("Reponse", new XAttribute("Methode", methode),
                    new XAttribute("Racine", document.Root.Name.LocalName),
                    new XAttribute("NombreElements", document.Descendants().Count()));
                Envoyer(contexte, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(reponse.ToString(SaveOptions.DisableFormatting)));
            }
            else if (requete.HttpMethod == "POST" && requete.Url.AbsolutePath == "/reporting")
            {
                string cle = requete.QueryString["cle"];
                byte[] xml = null;
                if (requete.ContentType == "application/zip")
                {
                    using (var archive = new ZipArchive(new MemoryStream(corps)))
                    {
                        foreach (ZipArchiveEntry entree in archive.Entries)
                        {
                            using (Stream flux = entree.Open())
                            using (var contenu = new MemoryStream())
                            {
                                flux.CopyTo(contenu);
                                if (entree.Name == "Cle.txt") cle = Encoding.UTF8.GetString(contenu.ToArray());
                                else if (entree.Name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase)) xml = contenu.ToArray();
                            }
                        }
                    }
                }
                else
                {
                    xml = corps;
                }

                XDocument document = null;
                try
                {
                    // Read in the encoding that the declaration names, UTF-8 without one.
                    document = XDocument.Load(new MemoryStream(xml ?? new byte[0]));
                }
                catch (Exception)
                {
                }
                if (string.IsNullOrEmpty(cle))
                    EnvoyerMessage(contexte, "Clé absente", "CLE_ABSENTE");
                else if (document == null)
                    EnvoyerMessage(contexte, "Document illisible", "DOCUMENT_ILLISIBLE");
                else
                {
                    Console.WriteLine("reporting " + cle + " " + Uri.EscapeDataString(document.Root.Value));
                    Envoyer(contexte, "application/pdf", Pdf(string.Format("Racine {0}, {1} elements", document.Root.Name.LocalName, document.Descendants().Count())));
                }
            }
            else
            {
                contexte.Response.StatusCode = 404;
            }
        }

        private static void EnvoyerMessage(HttpListenerContext contexte, string libelle, string code)
        {
            var message = new XDocument(new XDeclaration("1.0", "utf-8", null),
                new XElement("Reponse", new XAttribute("Libelle", libelle), new XElement("CodeRetour", code)));
            Envoyer(contexte, "text/xml", Encoding.UTF8.GetBytes(message.Declaration + message.ToString(SaveOptions.DisableFormatting)));
        }

        private static void Envoyer(HttpListenerContext contexte, string type, byte[] contenu)
        {
            contexte.Response.ContentType = type;
            contexte.Response.ContentLength64 = contenu.Length;
            contexte.Response.OutputStream.Write(contenu, 0, contenu.Length);
        }

        /// <summary>A one-page PDF showing one line of text.</summary>
        private static byte[] Pdf(string texte)
        {
            string flux = "BT /F1 12 Tf 20 50 Td (" + texte + ") Tj ET";
            string[] objets =
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 400 100] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                "<< /Length " + flux.Length + " >>\nstream\n" + flux + "\nendstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"
            };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var positions = new int[objets.Length];
            for (int i = 0; i < objets.Length; i++)
            {
                positions[i] = pdf.Length;
                pdf.AppendFormat("{0} 0 obj\n{1}\nendobj\n", i + 1, objets[i]);
            }
            int xref = pdf.Length;
            pdf.AppendFormat("xref\n0 {0}\n0000000000 65535 f \n", objets.Length + 1);
            foreach (int position in positions) pdf.AppendFormat("{0:D10} 00000 n \n", position);
            pdf.AppendFormat("trailer\n<< /Size {0} /Root 1 0 R >>\nstartxref\n{1}\n%%EOF\n", objets.Length + 1, xref);
            return Encoding.ASCII.GetBytes(pdf.ToString());
        }
    }
}
