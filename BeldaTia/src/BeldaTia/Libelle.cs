/*
 * Holds two tables of string constants for unit texts: Libelle gives the label shown for a unit,
 * and LibelleConstants lists spellings of unit titles as they appear in files. Neither class has
 * any logic; callers compare or print these strings directly. Several labels use non-ASCII
 * characters (°, ², ³, µ, €), so they survive only where text is written with an encoding that has
 * them.
 */
namespace BeldaTia
{
    /// <summary>
    /// Libellés des unités de mesure (voir GestUnite.ObtenirLibelle).
    /// </summary>
    internal static class Libelle
    {
        /// <summary>
        /// UTCELSIUS is "°C" while UNITEDEGRE is "°"; they are distinct labels and are not
        /// interchangeable.
        /// </summary>
        public const string UTCELSIUS = "°C";
        /// <summary>
        /// UTKELVIN and UNITEK hold the same text "K", so going back from a label to a constant
        /// cannot tell them apart.
        /// </summary>
        public const string UTKELVIN = "K";
        public const string UTKILOMETRE = "km";
        public const string UTMETRE = "m";
        public const string UTCENTIMETRE = "cm";
        public const string UTMILLIMETRE = "mm";
        /// <summary>
        /// The superscript ² and ³ are single characters, not "2" or "3", so a lookup with plain
        /// digits does not match them.
        /// </summary>
        public const string UTKILOMETRECARRE = "km²";
        public const string UTMETRECARRE = "m²";
        public const string UTCENTIMETRECARRE = "cm²";
        public const string UTMILLIMETRECARRE = "mm²";
        public const string UNITEPRESSION = "Pa";
        public const string UNITEMMCE = "mmCE";
        public const string UNITEDEBIT = "m³/h";
        public const string UTKWATT = "kW";
        public const string UNITELITRE = "l";
        public const string UNITEDEGRE = "°";
        public const string UNITERADIAN = "rad";
        public const string UNITEANNEE = "an";
        public const string UNITEMOIS = "mois";
        public const string UNITESEMAINE = "semaine";
        public const string UNITEJOUR = "j";
        public const string UNITEHEURE = "h";
        public const string UNITEMINUTE = "min";
        public const string UNITESECONDE = "s";
        /// <summary>
        /// ISO-8859-1 has no euro sign; ISO-8859-15 places it at byte 0xA4, so this label needs the
        /// latter or Unicode when written to a file.
        /// </summary>
        public const string UNITEEURO = "€";
        public const string UNITEHEUREPARAN = "h/an";
        public const string UNITEINCONNUE4 = "";
        public const string UNITEK = "K";
        public const string UNITELAMBDA = "W/(m.K)";
        public const string UNITERESISTANCE = "m².K/W";
        public const string UNITEPOURCENTAGE = "%";
        public const string UNITEMASSE = "kg/m²";
        public const string UNITEMASSEVOLUMIQUE = "kg/m³";
        public const string UNITEKG = "kg";
        public const string UNITEG = "g";
        public const string UNITEKJS = "kJ/(kg.K)";
        public const string UNITEMU = "µ";
        public const string UNITEMJ = "MJ/m²";
        public const string UNITEMETRECUBE = "m³";
        public const string UNITERENOUV = "vol/h";
        public const string UNITEMpM2 = "m/m²";
        public const string UNITEPAR_METRECARRE = "/m²";
        public const string UNITEMPS = "m/s";
        public const string UNITETH = "th/h";
        public const string UNITEKGH = "kg/h";
        public const string UNITEKCALH = "kcal/h";
        public const string UNITEDAPA = "daPa";
        public const string UNITEMBAR = "mbar";
        public const string UNITEGCMCARRE = "g/cm²";
        public const string UNITEBAR = "bar";
        public const string UNITEW_C = "W/°C";
        public const string UNITEW_M2 = "W/m²";
    }

    /// <summary>
    /// Intitulés d'unités rencontrés dans les fichiers (voir GestUnite.DeterminerUniteAPartirIntitule
    /// et les commentaires de CstUnite).
    /// </summary>
    internal static class LibelleConstants
    {
        /// <summary>
        /// The spellings differ in case ("nmk" against "nmK") and in what follows the slash;
        /// whether a title matches one of them depends on how the caller compares.
        /// </summary>
        public const string RR2012_lambda = "nmk/m";
        public const string RR2012_lambda_2 = "µmK/(m.K)";
        public const string RR2012_lambda_3 = "nmk /";
        public const string RR2012_lambda_4 = "nmK/m2K";
        public const string RR2012_K = "K";
        public const string RR2012_metre = "m";
        /// <summary>
        /// Both the accented and the unaccented spelling of the word are kept, since a file may
        /// carry either.
        /// </summary>
        public const string RR2012_metre_2 = "mètre";
        public const string RR2012_metre_3 = "metre";
        public const string RR2012_metre_carre = "m²";
    }
}
