using System;
using System.Collections.Generic;
using System.Linq;


namespace BeldaTia
{
    /// <summary>
    /// Cette classe permet de stocker l'ensemble des message de log durant une execution
    /// </summary>
    public class MessageLog : Message
    {
        #region Enum

        /// <summary>
        /// Différents types de message
        /// </summary>
        public enum EnumType
        {
            /// <summary>
            /// Type d'erreur au sein du code
            /// </summary>
            Interne = -1,
            /// <summary>
            /// Message lors de l'execution
            /// </summary>
            Normal = 0,
            /// <summary>
            /// Message d'avertissement lors du déroulement de l'opération
            /// </summary>
            Avertissement = 1,
            /// <summary>
            /// Arret de l'opération suite à une erreur majeure.
            /// </summary>
            Erreur = 2
        }

        #endregion


        #region Constructeur/Destructeur
        /// <summary>
        /// Horodatage stays 0 unless Config_HorodatageActif was set before construction. The value
        /// is DateTime.Now.Ticks, local time in 100-ns units.
        /// </summary>
        public MessageLog(EnumType ipTypeMessage, string ipMessage)
        {
            if (Config_HorodatageActif)
            {
                Horodatage = DateTime.Now.Ticks;
            }
            this.texteMessage = ipMessage;
            this.typeMessage = ipTypeMessage;
        }


        public MessageLog(EnumType ipTypeMessage, string ipMessage, string ipComplement)
            : this(ipTypeMessage, ipMessage)
        {
            this.Complement = ipComplement;
        }

        #endregion

        #region Getter/Setter

        /// <summary>
        /// Message d'information
        /// </summary>
        public string Message
        {
            get
            {
                return texteMessage;
            }
        }
        readonly string texteMessage;

        /// <summary>
        /// Type de message d'information
        /// </summary>
        public EnumType TypeMessage
        {
            get
            {
                return typeMessage;
            }
        }
        readonly EnumType typeMessage;



        /// <summary>
        /// Only the text feeds the hash, so a null text throws here.
        /// </summary>
        public override int GetHashCode()
        {
            return texteMessage.GetHashCode();
        }

        /// <summary>
        /// Retourne l'horodatage du message
        /// </summary>
        public long Horodatage { get { return horodatage; } private set { horodatage = value; } }
        long horodatage;

        /// <summary>
        /// Returns the live dictionary, not a copy; changes made through it change this log.
        /// </summary>
        public Dictionary<EnumType, List<MessageLog>> RecupererListeMessageLog()
        {
            return listeMessageLog;
        }


        /// <summary>
        /// Complement d'information 
        /// </summary>
        public string Complement
        {
            get
            {
                return complement;
            }
            private set
            {
                complement = value;
            }
        }
        #endregion

        #region Méthodes

        public void AjouterMessage(EnumType ipTypeMessage, string ipMessage, params object[] ipListeComplement)
        {
            // ipMessage is always treated as a composite format, even with no complements, so
            // literal braces must be doubled.
            MessageLog message = new MessageLog(ipTypeMessage, String.Format(ipMessage, ipListeComplement));
            AjouterMessage(message);
        }


        public MessageLog AjouterEtRecupererMessage(EnumType ipTypeMessage, string ipMessage, params object[] ipListeComplement)
        {
            MessageLog message = new MessageLog(ipTypeMessage, String.Format(ipMessage, ipListeComplement));
            AjouterMessage(message);
            return message;
        }


        /// <summary>
        /// Ajouter un message à la liste
        /// </summary>
        /// <param name="ipMessageLog"></param>
        public void AjouterMessage(MessageLog ipMessageLog)
        {
            EnumType type = ipMessageLog.TypeMessage;
            if (!listeMessageLog.ContainsKey(type))
            {
                listeMessageLog.Add(type, new List<MessageLog>());
            }
            // The same instance is never added twice to its type's list.
            if (!listeMessageLog[type].Contains(ipMessageLog))
            {
                listeMessageLog[type].Add(ipMessageLog);
            }
            string message;
            switch (type)
            {
                case EnumType.Avertissement:
                    message = "Avertissement";
                    break;

                case EnumType.Erreur:
                    message = "Erreur";
                    break;

                // Interne is traced with the label "Normal".
                case EnumType.Interne:
                    message = "Normal";
                    break;

                case EnumType.Normal:
                    message = "Normal";
                    break;

                default:
                    message = "Normal";
                    break;
            }
            // The message text is passed as a format argument, so braces in it are not parsed
            // here.
            Loggeur.Notifier("{0} ajouté à la liste des messages. Message : {1}", message, ipMessageLog.Message);
        }
        #endregion

        #region Attributs
        Dictionary<EnumType, List<MessageLog>> listeMessageLog = new Dictionary<EnumType, List<MessageLog>>();

        string complement;
        #endregion


        #region Attributs statiques
        /// <summary>
        /// Config_HorodatageActif : Booléen qui indique si les ajouts de message sont horodatés
        /// </summary>
        public static bool Config_HorodatageActif;
        #endregion
    }
}
