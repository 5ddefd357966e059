/*
 * Scans a fixed string with one cursor that starts at 0: forward and backward searches move the
 * cursor onto or past a match, and the extraction methods return the text between the old cursor
 * and the next match. Each call begins where the previous successful search left the cursor, so
 * the order of calls decides what is read. A failed search leaves the cursor where it was.
 */
using System;

namespace BeldaTia
{
    public class ExplorateurTexte
    {
        private readonly string texte;
        /// <summary>
        /// Only successful searches and ReinitialiserPosition change this cursor.
        /// </summary>
        private int position;
        private bool estInsensibleCasse;

        public enum EnumNouveauPositionnement
        {
            ApresChaineRecherche,
            /// <summary>
            /// With this choice the cursor stays on the match, so repeating the same forward search
            /// finds that same occurrence again.
            /// </summary>
            DebutChaineRecherche_HandleWithCare
        }

        public enum EnumNouveauPositionnementPrecedent
        {
            /// <summary>
            /// With this choice the next backward search starts at the match's last character, so
            /// the same occurrence can be found again.
            /// </summary>
            ApresChaineRecherche_HandleWithCare,
            DebutChaineRecherche
        }

        public enum EnumInclureChaineRecherche
        {
            Non,
            Oui
        }

        public ExplorateurTexte(string ipChaine)
            : this(ipChaine, false)
        {
        }

        public ExplorateurTexte(string ipChaine, bool ipEstInsensibleCasse)
        {
            texte = ipChaine;
            EstInsensibleCasse = ipEstInsensibleCasse;
        }

        public void ReinitialiserPosition()
        {
            position = 0;
        }

        public int Position
        {
            get
            {
                return position;
            }
        }

        public bool EstInsensibleCasse
        {
            get
            {
                return estInsensibleCasse;
            }

            set
            {
                estInsensibleCasse = value;
            }
        }

        public bool TrouverSuivant(string ipChaine, EnumNouveauPositionnement ipPositionnement)
        {
            bool trouve;
            int index;
            if (EstInsensibleCasse)
            {
                // The case-sensitive branch below uses the current culture's comparison rather
                // than the invariant one.
                index = texte.IndexOf(ipChaine, position, StringComparison.InvariantCultureIgnoreCase);
            }
            else
            {
                index = texte.IndexOf(ipChaine, position);
            }

            if (index >= 0)
            {
                switch (ipPositionnement)
                {
                    case EnumNouveauPositionnement.DebutChaineRecherche_HandleWithCare:
                        position = index;
                        break;

                    case EnumNouveauPositionnement.ApresChaineRecherche:
                    default:
                        // Example: with text "abc=def" and the cursor at 0, searching "=" finds
                        // index 3 and moves the cursor to 4.
                        position = index + ipChaine.Length;
                        break;
                }

                trouve = true;
            }
            else
            {
                trouve = false;
            }

            return trouve;
        }

        public bool TrouverPrecedent(string ipChaine, EnumNouveauPositionnementPrecedent ipPositionnement)
        {
            bool trouve;
            int index;
            // Without this check, position - 1 would be -1, which is outside the text.
            if (position == 0)
            {
                return false;
            }
            if (EstInsensibleCasse)
            {
                // Searches backward from the character before the cursor toward the start of the text.
                index = texte.LastIndexOf(ipChaine, position - 1, StringComparison.InvariantCultureIgnoreCase);
            }
            else
            {
                index = texte.LastIndexOf(ipChaine, position - 1);
            }

            if (index >= 0)
            {
                switch (ipPositionnement)
                {
                    case EnumNouveauPositionnementPrecedent.DebutChaineRecherche:
                        // Example: with text "a;b;c" and the cursor at 5, searching ";" backward
                        // finds index 3 and moves the cursor to 3.
                        position = index;
                        break;

                    case EnumNouveauPositionnementPrecedent.ApresChaineRecherche_HandleWithCare:
                    default:
                        position = index + ipChaine.Length;
                        break;
                }

                trouve = true;
            }
            else
            {
                trouve = false;
            }

            return trouve;
        }

        public bool TrouverPrecedent(string ipChaine)
        {
            return TrouverPrecedent(ipChaine, EnumNouveauPositionnementPrecedent.DebutChaineRecherche);
        }

        public bool TrouverSuivant(string ipChaine)
        {
            return TrouverSuivant(ipChaine, EnumNouveauPositionnement.ApresChaineRecherche);
        }

        public string RecupererJusquA(string ipChaine, EnumInclureChaineRecherche ipInclureChaineRecherche)
        {
            string r;
            // The start is saved first because TrouverSuivant moves the cursor past the match.
            int ancien = position;
            if (TrouverSuivant(ipChaine))
            {
                switch (ipInclureChaineRecherche)
                {
                    case EnumInclureChaineRecherche.Non:
                        // Example: with text "cle=valeur" and the cursor at 0, searching "=" moves
                        // the cursor to 4, giving length 4 - 1 - 0 = 3, which is "cle"; the Oui
                        // choice returns "cle=". Either way the cursor ends after the match.
                        r = texte.Substring(ancien, position - ipChaine.Length - ancien);
                        break;

                    case EnumInclureChaineRecherche.Oui:
                    default:
                        r = texte.Substring(ancien, position - ancien);
                        break;
                }
            }
            else
            {
                // On a miss the result is null and the cursor does not move.
                r = null;
            }

            return r;
        }

        public string RecupererJusquA(string ipChaine)
        {
            return RecupererJusquA(ipChaine, EnumInclureChaineRecherche.Non);
        }

        public string TexteAPartirPosition
        {
            get
            {
                // Reads the rest of the text without moving the cursor; the result is empty when
                // the cursor is at the end.
                return texte.Substring(position);
            }
        }
    }
}
