using System;

namespace BeldaTia
{
    /// <summary>
    /// Représente une unité ayant un texte singulier, un texte pluriel, un texte nul, un texte pour 0 et un
    /// format numérique.
    /// </summary>
    /// <remarks>
    /// Les textes nul et pour 0 sont optionnels ou peuvent être vides.
    /// Le texte pluriel est initialisé avec le texte singulier.
    /// Si on fonctionne avec une logique d'ID, on peut utiliser la version générique qui considère l'ID.
    /// </remarks>
    public class Unite2
    {
        private string texteUniteSingulier;
        private string texteUnitePluriel;
        private string texteNull;
        private string texteSi0;
        private string format;

        /// <summary>
        /// Constructeur avec paramètres pour initialiser une nouvelle instance de la classe <see cref="Unite2"/> sans
        /// avoir à manipuler des propriétés.
        /// </summary>
        /// <param name="ipTexteSingulier">Texte singulier de l'unité de mesure.</param>
        /// <param name="ipFormatNumerique">Format numérique pour l'unité de mesure.</param>
        public Unite2(string ipTexteSingulier, string ipFormatNumerique)
        {
            // The null text starts empty, so a missing value yields an empty string rather than
            // null. TexteSi0 is not initialized and stays null until it is set.
            TexteNull = String.Empty;
            TexteUniteSingulier = ipTexteSingulier;
            // The plural text is copied from the singular only here. Setting TexteUniteSingulier
            // later leaves the plural unchanged, so both must be set if they should differ.
            TexteUnitePluriel = TexteUniteSingulier;
            this.definirFormat(ipFormatNumerique);
        }

        /// <summary>
        /// Obtient ou définit le texte utilisé pour une valeur unitaire.
        /// </summary>
        public string TexteUniteSingulier
        {
            get { return this.texteUniteSingulier; }
            set { this.texteUniteSingulier = value; }
        }

        /// <summary>
        /// Obtient ou définit le texte utilisé pour une valeur multiple.
        /// </summary>
        public string TexteUnitePluriel
        {
            get { return this.texteUnitePluriel; }
            set { this.texteUnitePluriel = value; }
        }

        /// <summary>
        /// Obtient ou définit le texte à utiliser pour les valeurs null.
        /// </summary>
        public string TexteNull
        {
            get { return this.texteNull; }
            set { this.texteNull = value; }
        }

        /// <summary>
        /// Obtient ou définit le texte à utiliser pour les valeurs à 0.
        /// </summary>
        public string TexteSi0
        {
            get { return this.texteSi0; }
            set { this.texteSi0 = value; }
        }

        /// <summary>
        /// Obtient le format numérique de l'unité.
        /// </summary>
        public string Format
        {
            // The format has no public setter. It is fixed once through definirFormat in the
            // constructor, so it stays the same for the life of the instance.
            get { return this.format; }
        }

        /// <summary>
        /// Définit le format numérique du champ.
        /// </summary>
        /// <param name="ipFormat">Représente le format de la présentation numérique.</param>
        private void definirFormat(string ipFormat)
        {
            this.format = ipFormat;
        }

        /// <summary>
        /// Formate la valeur d'une unité ayant éventuellement une unité de mesure.
        /// </summary>
        /// <param name="ipValeur">Valeur à formater.</param>
        /// <param name="ipInclureUnite">Détermine si le texte de l'unité sera inclus dans le texte formaté.</param>
        /// <returns>Texte formaté de la valeur de l'unité de mesure.</returns>
        public string FormateValeur(double? ipValeur, bool ipInclureUnite)
        {
            string vResultat;

            // Every path assigns vResultat exactly once before the single return.
            if (ipValeur != null)
            {
                if (ipInclureUnite)
                {
                    // The cast is reached only after the null check above, so it cannot throw for
                    // a missing value.
                    double vValeur = (double)ipValeur;
                    // The value reaches Utilitaire as text from the parameterless ToString, which
                    // uses the current culture. The format, both unit labels and the zero text are
                    // passed alongside so it can pick the label and handle zero.
                    vResultat = Utilitaire.FormateValeur(vValeur.ToString(), this.Format, this.TexteUniteSingulier,
                        this.TexteUnitePluriel,
                        this.TexteSi0);
                }
                else
                {
                    // Without the unit, only the number format is applied, in the current culture.
                    // TexteSi0 and the labels play no part here, so 0 is shown as a formatted
                    // number. A null or empty format gives the general numeric format.
                    vResultat = ((double)ipValeur).ToString(this.Format);
                }
            }
            else
            {
                // A missing value returns TexteNull whatever ipInclureUnite says, so the unit
                // label never appears next to it.
                vResultat = this.TexteNull;
            }

            return vResultat;
        }
    }

    /// <summary>
    /// Représente la version générique de l'unité ayant un type d'ID.
    /// </summary>
    /// <typeparam name="T">Type de l'ID de l'unité.</typeparam>
    public class Unite2<T> : Unite2
    {
        private T id;

        /// <summary>
        /// Constructeur avec paramètres pour initialiser une nouvelle instance de la classe <see cref="Unite2"/> sans
        /// avoir à manipuler des propriétés.
        /// </summary>
        /// <param name="ipId">ID de l'unité.</param>
        /// <param name="ipTexteSingulier">Texte singulier de l'unité de mesure.</param>
        /// <param name="ipFormatNumerique">Format numérique pour l'unité de mesure.</param>
        public Unite2(T ipId, string ipTexteSingulier, string ipFormatNumerique) : base(ipTexteSingulier,
            ipFormatNumerique)
        {
            this.definirId(ipId);
        }

        /// <summary>
        /// Représente l'identifiant de l'unité.
        /// </summary>
        public T Id
        {
            // The ID is read-only from outside. It is assigned only through definirId in the
            // constructor, after the base constructor has set the texts and format.
            get { return this.id; }
        }

        /// <summary>
        /// Définit la valeur de l'ID de l'unité.
        /// </summary>
        /// <param name="ipId">ID de l'unité.</param>
        private void definirId(T ipId)
        {
            this.id = ipId;
        }
    }

    /// <summary>
    /// Permet de gérer les exceptions particulières à la classe <see cref="Unite2"/>.
    /// </summary>
    public class Unite2Exception : System.Exception
    {
        /// <summary>
        /// Constructeur avec paramètre pour initialiser une nouvelle instance de la classe <see cref="Unite2Exception"/> 
        /// en fixant le message d'exception.
        /// </summary>
        /// <param name="ipMessage">Message complémentaire personnalisé pour indiquer ce qui est à l'origine de
        /// l'exception.</param>
        public Unite2Exception(string ipMessage) : base(ipMessage)
        {
        }
    }
}
