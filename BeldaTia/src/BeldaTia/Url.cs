using System;

namespace BeldaTia
{
    /// <summary>
    /// Adresses des services distants, lues dans les réglages de la machine (variables d'environnement).
    /// </summary>
    public static class Url
    {
        /// <summary>
        /// Format de l'url d'envoi du reporting : {0} la partie clé de la requête, {1} l'inclusion des
        /// graphiques. Lu dans la variable d'environnement BELDATIA_URL_REPORTING.
        /// </summary>
        public static string EnvoyerReportingWCFRest
        {
            get { return Environment.GetEnvironmentVariable("BELDATIA_URL_REPORTING") ?? string.Empty; }
        }
    }
}
