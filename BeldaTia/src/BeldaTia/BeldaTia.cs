using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.IO;
using Microsoft.Win32.SafeHandles;
using System.ComponentModel;
using System.Xml.Linq;
using System.Collections.Generic;


namespace BeldaTia
{
    #region NotificationInfo

    /// <summary>
    /// Informations sur la ligne dont on veut ajouter le texte à la ligne suivant ou précédente
    /// </summary>
    [Serializable()]
    internal sealed class NotificationInfo
    {
        private string _Msg;
        private int _Indentation;

        public NotificationInfo() { }
        #region Auto-generated Getter and Setter
        public string GetMsg()
        {
            return _Msg;
        }
        public void SetMsg(string b)
        {
            _Msg = b;
        }
        public int GetIndentation()
        {
            return _Indentation;
        }
        public void SetIndentation(int b)
        {
            _Indentation = b;
        }
        #endregion
    }
    #endregion


    public partial class RecycleBin
    {

        /// <summary>
        /// Contains the result from the Send To Recylcle Bin method.
        /// </summary>
        public class RecycleBinMoveResult
        {
            bool _succeeded = false;
            System.ComponentModel.Win32Exception _w32ex = null;
            /// <summary>
            /// Exactly one of the two states is set: Success is true with no exception for 0,
            /// otherwise Success stays false and W32Exception carries the code.
            /// </summary>
            internal RecycleBinMoveResult(int hr)
            {
                if (hr == 0)
                    _succeeded = true;
                if (hr != 0)
                    _w32ex = new System.ComponentModel.Win32Exception(hr);
                else
                    _w32ex = null;
            }
            public bool Success
            {
                get
                {
                    return _succeeded;
                }
            }
            public System.ComponentModel.Win32Exception W32Exception
            {
                get
                {
                    return _w32ex;
                }
            }
        }
        /// <summary>
        /// Locked, a wrapper for the SHFileOperation method.
        /// Other DELETE_XXXXXXX flags and FO_XXXXXX operations cannot be selected. 
        /// </summary>
        /// <param name="filePath">A valid file path, it can be a hidden file.</param>
        /// <returns></returns>
        public static RecycleBinMoveResult MoveFileToRB(string filePath)
        {
            // Only rooted paths are accepted, and the file must exist at the time of the check;
            // both failures throw rather than returning a result.
            if (!Path.IsPathRooted(filePath))
                throw new ArgumentException("filePath does not contain a fully qualified path.", "filePath");
            if (!File.Exists(filePath))
                throw new FileNotFoundException("File not found.", filePath);
            // file path must end with a double null char
            if (!filePath.EndsWith("\0"))
                filePath += '\0';

            SHFILEOPSTRUCT shfs = new SHFILEOPSTRUCT();
            shfs.wFunc = FileFuncFlags.FO_DELETE;
            // FOF_ALLOWUNDO is what sends the item to the recycle bin instead of deleting it for
            // good; the other flags suppress every confirmation, progress and error dialog, so
            // failures show up only in the returned code.
            shfs.fFlags = FILEOP_FLAGS.FOF_ALLOWUNDO | FILEOP_FLAGS.FOF_NOCONFIRMATION | FILEOP_FLAGS.FOF_SILENT | FILEOP_FLAGS.FOF_NOCONFIRMMKDIR | FILEOP_FLAGS.FOF_NOERRORUI;
            shfs.pFrom = filePath;
            int retVal = 0;
            try
            {
                retVal = SHFileOperation(ref shfs);
            }
            catch (EntryPointNotFoundException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            // A return value of zero is reported as success; any other value is wrapped in a
            // Win32Exception built from that code and returned, not thrown.
            return new RecycleBinMoveResult(retVal);
        }

        /// <summary>
        /// Locked, a wrapper for the SHFileOperation method. 
        /// Other DELETE_XXXXXXX flags and FO_XXXXXX operations cannot be selected. 
        /// The specified directory gets deleted without any warning and recursively.
        /// </summary>
        /// <param name="directory">A valid directory path, it can be a hidden one.</param>
        /// <returns></returns>
        public static RecycleBinMoveResult MoveDirectoryToRB(string directory)
        {
            if (!Path.IsPathRooted(directory))
                throw new ArgumentException("filePath does not contain a fully qualified path.", "directory");
            if (!Directory.Exists(directory))
                throw new System.IO.DirectoryNotFoundException("Directory not found.");
            // A trailing backslash is removed before the terminator is appended, so that pFrom
            // names the folder itself, e.g. "C:\Temp\" becomes "C:\Temp" plus a null.
            if (directory.EndsWith(@"\"))
                directory = directory.Remove(directory.Length - 1, 1);
            // file path must end with a double null char
            if (!directory.EndsWith("\0"))
                directory += '\0';

            SHFILEOPSTRUCT shfs = new SHFILEOPSTRUCT();
            shfs.wFunc = FileFuncFlags.FO_DELETE;
            shfs.fFlags = FILEOP_FLAGS.FOF_ALLOWUNDO | FILEOP_FLAGS.FOF_NOCONFIRMATION | FILEOP_FLAGS.FOF_SILENT | FILEOP_FLAGS.FOF_NOCONFIRMMKDIR | FILEOP_FLAGS.FOF_NOERRORUI;
            shfs.pFrom = directory;
            int retVal = 0;
            try
            {
                retVal = SHFileOperation(ref shfs);
            }
            catch (EntryPointNotFoundException)
            {
                throw;
            }
            return new RecycleBinMoveResult(retVal);
        }

        #region Pinvoke and Structs
        [DllImport("shell32.dll", CharSet = CharSet.Unicode)]
        static extern int SHFileOperation(ref SHFILEOPSTRUCT FileOp);


        [DllImport("shell32.dll")]
        static extern int SHEmptyRecycleBin(
            IntPtr hwnd,
            string pszRootPath,
            RecycleFlags dwFlags);

        [DllImport("shell32.dll")]
        static extern int SHQueryRecycleBin(string pszRootPath,
            ref SHQUERYRBINFO pSHQueryRBInfo);


        /// <summary>
        /// pFrom, pTo and the progress title are marshalled as UTF-16 strings for the Unicode
        /// entry point, so any path character survives the call.
        /// </summary>
        private struct SHFILEOPSTRUCT
        {
            public IntPtr hwnd;
            public FileFuncFlags wFunc;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string pFrom;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string pTo;
            public FILEOP_FLAGS fFlags;
            public bool fAnyOperationsAborted;
            public IntPtr hNameMappings;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string lpszProgressTitle;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        private struct SHQUERYRBINFO
        {
            public uint cbSize;
            public ulong numItems;
            public ulong size;
        }
        #endregion
    }


    public static class Repertoire
    {
        /// <summary>
        /// Retourne la liste des fichiers dans un répertoire.
        /// Est rapide puisque n'utilise pas de recherche par exemple pour trouver les extentions.
        /// Répertorier avec *.* renvoi en fait tous fichiers avec ou sans extension.
        /// </summary>
        /// <param name="ipChemin1">Le répertoire dont on veut lister les fichiers</param>
        /// <param name="ipListeExtension1">Les extentions recherchées en minuscule</param>
        /// <param name="ipLimite1">Un nombre limite pour répertorier les premiers fichiers : -1 pour tous.</param>
        /// <returns>La liste des fichiers</returns>
        public static List<string> ListerFichiers(string ipChemin1, List<string> ipListeExtension1, int ipLimite1)
        {
            List<string> tmpListeExtensions = new List<string>();
            // A null entry or "*.*" anywhere in the list drops all filtering, so every file is
            // returned; entries after it are not examined.
            foreach (string item in ipListeExtension1)
            {
                if (item == null || item == "*.*")
                {
                    tmpListeExtensions = null;
                    break;
                }
                string tmpExtension;
                // A leading "*" is stripped and the rest lower-cased, so "*.TXT" and ".txt" both
                // match on ".txt"; an entry without the leading dot would never match what
                // GetExtension returns.
                if (item.StartsWith("*"))
                    tmpExtension = item.Substring(1);
                else
                    tmpExtension = item;
                // Any remaining "*" after the first character makes the entry unusable as a plain
                // extension and throws.
                if (tmpExtension.Contains("*"))
                    throw new Exception("format d'extension non reconnu");
                tmpListeExtensions.Add(tmpExtension.ToLower());
            }

            List<string> tmpListeFichiers;
            // A positive limit only presizes the list; zero or a negative value such as -1 gives
            // an unbounded list.
            if (ipLimite1 > 0) tmpListeFichiers = new List<string>(ipLimite1);
            else tmpListeFichiers = new List<string>();
            FilesFinder tmpEF = new FilesFinder(ipChemin1.AvecSlash() + "*.*");
            string tmpExt;
            /* 
             * On ne peut pas utiliser l'extention du fichier retourné par le finder car l'extention ntfs a une taille maximale. 
             * Il faut utiliser la méthode System.IO.Path.GetExtension.
             * Voir ici : http://www.pcreview.co.uk/forums/file-getextension-bug-t834890.html
             */
            string nom;
            foreach (var item in tmpEF)
            {
                tmpExt = System.IO.Path.GetExtension(item.FileName).ToLower();
                // A file with no extension gives "" from GetExtension, so it is kept only when
                // filtering is off or the list contains "" or "*".
                if (tmpListeExtensions == null || tmpListeExtensions.Contains(tmpExt))
                {
                    // The path is joined with a backslash to the folder as given, so a folder
                    // passed with a trailing backslash produces a doubled separator here.
                    nom = ipChemin1 + @"\" + item.FileName;
                    // Entries returned by the search that are not files, such as folders, are
                    // dropped because File.Exists is false for them.
                    if (FichierOK(nom))
                    {
                        // The limit counts down only for kept files and stops at exactly zero, so
                        // a limit of 3 returns after the third match while -1 never reaches zero
                        // and lists everything.
                        ipLimite1--;
                        tmpListeFichiers.Add(nom);
                        if (ipLimite1 == 0)
                            return tmpListeFichiers;
                    }
                }
            }
            return tmpListeFichiers;
        }

        private static bool FichierOK(string ipFile)
        {
            return File.Exists(ipFile);
        }
    }


    /// <summary>
    /// Handle values 0 and -1 count as invalid, so ReleaseHandle runs only for a real search
    /// handle, and FindClose's result tells the runtime whether the release succeeded.
    /// </summary>
    public class SafeFindFileHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool FindClose(IntPtr hFindFile);


        /// <summary>Constructor.</summary>
        public SafeFindFileHandle(bool ownsHandle)
            : base(ownsHandle)
        {
        }
        protected override bool ReleaseHandle()
        {
            return FindClose(handle);
        }
    }



    /// <summary>
    /// The section's lines are the list items themselves; NumeroLigne and NomSection are kept
    /// alongside and are not checked against the contents.
    /// </summary>
    public class SectionIni : List<string>
    {
        private string fNomSection = "";
        private int fNumeroLigne = 0;

        public SectionIni(string NomSection)
        {
            fNomSection = NomSection;
        }

        public string NomSection
        {
            get { return fNomSection; }
            set { fNomSection = value; }
        }

        public int NumeroLigne
        {
            get { return fNumeroLigne; }
            set { fNumeroLigne = value; }
        }
    }

}
