// Stand-in for the maker's spooler program spoolergfx.exe, a renderer that is not available here.
// Started as "spoolergfx.exe <instance> <indice> …", it reads the lot temp_pag2.lot<instance><indice>.tmp
// of its own folder (records of Impression.BlockRecord's layout, 341 bytes each) and writes beside it,
// in temp_pag2.lot<instance><indice>.txt, a plain text rendering of the document in order: text
// lines, table rows with their cells, image paths, page breaks and inserted docx paths. The lot is
// removed once read.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace spoolergfx
{
    internal static class Program
    {
        private const int TailleBloc = 341;

        private static int Main(string[] args)
        {
            // The caller may name this program with backslashes, which Linux keeps in the file name.
            string dossier = Path.GetDirectoryName(typeof(Program).Assembly.Location.Replace('\\', Path.DirectorySeparatorChar));
            string lot = Path.Combine(dossier, "temp_pag2.lot" + args[0] + args[1] + ".tmp");
            byte[] contenu = File.ReadAllBytes(lot);
            File.Delete(lot);

            var rendu = new List<string>();
            string ligne = null;
            int idLigne = 0, typeLigne = 0;
            Action terminer = () =>
            {
                if (ligne != null) rendu.Add(ligne);
                ligne = null;
            };
            for (int debut = 0; debut + TailleBloc <= contenu.Length; debut += TailleBloc)
            {
                short type = BitConverter.ToInt16(contenu, debut);
                string texte = Encoding.Default.GetString(contenu, debut + 2, 255).TrimEnd(' ', '\0');
                int posY = BitConverter.ToInt32(contenu, debut + 261);
                short colonne = BitConverter.ToInt16(contenu, debut + 325);
                if (type == 2 && colonne == 0)
                {
                    terminer();
                    rendu.Add("[tableau]");
                }
                else if (type == 1 || type == 2 || type == 3)
                {
                    // Text blocks of one line, or the cells of one table row, are joined on one line.
                    if (ligne != null && posY == idLigne && type == typeLigne)
                    {
                        ligne += (type == 1 ? " " : " | ") + texte;
                    }
                    else
                    {
                        terminer();
                        ligne = (type == 1 ? string.Empty : type == 2 ? "# " : "| ") + texte;
                    }
                    idLigne = posY;
                    typeLigne = type;
                }
                else if (type == 4 || type == 5 || type == 10)
                {
                    terminer();
                    rendu.Add(type == 4 ? "[image] " + texte : type == 10 ? "[docx] " + texte : colonne == 0 ? "[saut de page]" : string.Empty);
                }
            }
            terminer();
            File.WriteAllLines(Path.ChangeExtension(lot, ".txt"), rendu, Encoding.UTF8);
            return 0;
        }
    }
}
