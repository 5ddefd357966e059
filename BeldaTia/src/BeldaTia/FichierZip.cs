using System;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;

namespace BeldaTia
{
    /// <summary>
    /// Static helpers that build and unpack zip archives with SharpZipLib; archives are written
    /// flat, by file name only.
    /// </summary>
    public static class FichierZip
    {
        /// <summary>
        /// Compress the list of file to a zipfile 
        /// </summary>
        /// <param name="CheminCompletZip1">The path to create the file at.</param>
        /// <param name="ListeFichier1">List of file to archive</param>
        /// <param name="Commentaire1">commentaires </param>
        /// <param name="NiveauCompression1">Set the compression level 0 = Store only, 5 = Normal, 9 = Max</param>
        public static void Creer(string CheminCompletZip1, string[] ListeFichier1, string Commentaire1, int NiveauCompression1)
        {
            string sPassword = null;
            FileStream fsIn;
            ZipOutputStream zipStream = new ZipOutputStream(File.Create(CheminCompletZip1));
            if (sPassword != null && sPassword != String.Empty)
            {
                zipStream.Password = sPassword;
            }

            // The level runs from 0 (store only) to 9 (maximum), as the parameter doc says.
            zipStream.SetLevel(NiveauCompression1);
            zipStream.SetComment(Commentaire1);
            ZipEntry entry;
            foreach (string Fichier in ListeFichier1)
            {

                // Only the file name is kept, so folder structure is lost and two inputs with the
                // same name in different folders give two entries with the same name.
                entry = new ZipEntry(ZipEntry.CleanName(Path.GetFileName(Fichier)));
                // Sets the UTF-8 name flag so accented file names survive the round trip.
                entry.IsUnicodeText = true;
                // The entry is opened before the .zip test below, so a .zip input still appears in
                // the archive, as an empty entry.
                zipStream.PutNextEntry(entry);

                // On compresse pas un fichier avec l'extension ".zip" 
                if (!Fichier.EndsWith(".zip"))
                {
                    fsIn = File.OpenRead(Fichier);
                    long longueurFichier = fsIn.Length;
                    int nbOctets = 0;
                    // The buffer is the smaller of the file length and 64 KiB: a 10,000-byte file
                    // gets a 10,000-byte buffer, a 1 MB file is copied in 64 KiB blocks. A 0-byte
                    // file gets an empty buffer, Read returns 0 and the loop ends at once.
                    if (longueurFichier > 65536)
                    {
                        nbOctets = 65536;
                    }
                    else
                    {
                        nbOctets = Convert.ToInt32(longueurFichier);
                    }
                    byte[] buffer = new byte[nbOctets];
                    while (true)
                    {
                        nbOctets = fsIn.Read(buffer, 0, buffer.Length);
                        if (nbOctets <= 0)
                        {
                            break;
                        }
                        zipStream.Write(buffer, 0, nbOctets);
                    }
                    fsIn.Close();
                }
            }

            // Finish writes the central directory; the archive cannot be read without it.
            zipStream.Finish();
            zipStream.Close();
        }

        /// <summary>
        /// Extract a zip file
        /// </summary>
        /// <param name="zipPathAndFile">The zip file path and name</param>
        /// <param name="outputFolder">The folder where the extracted files will be placed</param>
        /// <param name="password">The password of the zip, null or string.empty if there 
        /// is no password</param>
        public static void Extraire(string zipPathAndFile, string outputFolder, string password)
        {
            // Each entry is written under outputFolder with its stored relative path kept; '?' in
            // the path becomes '_'.
            ZipInputStream s = new ZipInputStream(File.OpenRead(zipPathAndFile));
            if (password != null && password != String.Empty)
            {
                s.Password = password;
            }

            string folder = string.Empty;
            
            ZipEntry theEntry;
            while ((theEntry = s.GetNextEntry()) != null)
            {
                folder = outputFolder;
                String directoryName = folder;
                string fileName = Path.GetFileName(theEntry.Name);
                if (directoryName != string.Empty)
                {
                    Directory.CreateDirectory(directoryName);
                }
                // Folder entries have an empty file name and are skipped; their folders are
                // created when a file inside them is written.
                if (fileName != string.Empty)
                {
                    string FileToSave = directoryName + Path.DirectorySeparatorChar + theEntry.Name;
                    FileToSave = FileToSave.Replace('?', '_');
                    // Entries whose path resolves outside outputFolder, such as "..\x.txt", are
                    // skipped without any message.
                    if (!EstDansDossier(directoryName, FileToSave))
                    {
                        continue;
                    }
                    string NomDir = Path.GetDirectoryName(FileToSave);
                    if (!Directory.Exists(NomDir))
                    {
                        Directory.CreateDirectory(NomDir);
                    }

                    bool EcrireFichier = false;
                    // Ne pas traiter à nouveau le même fichier à décompresser
                    if (fileName.Equals("SpLog.txt", StringComparison.InvariantCultureIgnoreCase))
                    {
                        if (File.Exists(FileToSave))
                            EcrireFichier = true;
                    }
                    if (!EcrireFichier)
                    {                        
                        FileStream streamWriter = null;
                        try
                        {
                            streamWriter = File.Create(FileToSave);
                        }
                        catch (UnauthorizedAccessException exIO)
                        {
                            // Create is denied on a read-only file, so the attribute is cleared and
                            // the file deleted before one retry; any other denial propagates.
                            FileInfo fi = new FileInfo(FileToSave);
                            if (fi.Exists && fi.IsReadOnly)
                            {
                                // File when it's expanded will retain its original READONLY attribute...
                                // So if the file already exists we need to strip off the file READONLY so
                                // we don't receive access denied...
                                fi.IsReadOnly = false;
                                File.Delete(FileToSave);
                                streamWriter = File.Create(FileToSave);
                            }
                            else 
                            {
                                throw exIO;
                            }
                        }

                        int nbOctets = 0;
                        // The entry is read until its end in 64 KiB blocks: its announced length
                        // may be unknown or 0 when its sizes follow its data.
                        byte[] data = new byte[65536];

                        while (true)
                        {
                            nbOctets = s.Read(data, 0, data.Length);
                            if (nbOctets > 0)
                            {
                                streamWriter.Write(data, 0, nbOctets);
                            }
                            else
                            {
                                break;
                            }
                        }
                        streamWriter.Close();
                    } // Fin du if (!EcrireFichier)
                } // Fin du if (fileName != string.Empty)
            }
            s.Close();
        } // Fin de public static void Extraire

        /// <summary>
        /// True when chemin resolves to a path inside dossier. Both paths are made absolute first,
        /// so ".." segments are resolved before comparing.
        /// </summary>
        private static bool EstDansDossier(string dossier, string chemin)
        {
            string baseComplete = Path.GetFullPath(dossier + Path.DirectorySeparatorChar);
            // The trailing separator stops "C:\out2\a.txt" from matching the base "C:\out". The
            // match ignores case, as Windows paths do.
            if (!baseComplete.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                baseComplete += Path.DirectorySeparatorChar;
            }
            string cheminComplet = Path.GetFullPath(chemin);
            return cheminComplet.StartsWith(baseComplete, StringComparison.OrdinalIgnoreCase);
        }
    } // Fin de la classe FichierZip
}
