/*
 * Maps a file path to a MIME type from a fixed table keyed by lower-case extension, falling back
 * to application/octet-stream for anything not in the table.
 */
using System.Collections.Generic;
using System.IO;

namespace BeldaTia
{
    /// <summary>
    /// Type mime d'un fichier d'après son extension.
    /// </summary>
    internal static class TypeMime
    {
        private const string CstTypeMimeParDefaut = "application/octet-stream";

        private static readonly Dictionary<string, string> _ListeTypeMime = new Dictionary<string, string>
        {
            { ".txt", "text/plain" },
            { ".csv", "text/csv" },
            { ".htm", "text/html" },
            { ".html", "text/html" },
            { ".xml", "text/xml" },
            { ".pdf", "application/pdf" },
            { ".zip", "application/zip" },
            { ".doc", "application/msword" },
            { ".docx", "application/vnd.openxmlformats-officedocument.wordprocessingml.document" },
            { ".xls", "application/vnd.ms-excel" },
            { ".xlsx", "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet" },
            { ".rtf", "application/rtf" },
            { ".bmp", "image/bmp" },
            { ".gif", "image/gif" },
            { ".jpg", "image/jpeg" },
            { ".jpeg", "image/jpeg" },
            { ".png", "image/png" },
            { ".tif", "image/tiff" },
            { ".tiff", "image/tiff" }
        };

        public static string RecupererTypeMime(string ipCheminFichier)
        {
            string typeMime;
            // A null path becomes empty, and GetExtension of a name without a dot gives "", which
            // no key matches, so both fall to the default. Example: "c:\a\rapport.PDF" gives
            // ".PDF", lowered to ".pdf", hence "application/pdf"; keys must therefore be written
            // in lower case.
            string extension = Path.GetExtension(ipCheminFichier ?? string.Empty).ToLowerInvariant();
            if (_ListeTypeMime.TryGetValue(extension, out typeMime))
            {
                return typeMime;
            }
            return CstTypeMimeParDefaut;
        }
    }
}
