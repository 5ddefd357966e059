using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using System.Diagnostics;
using Microsoft.Win32;

namespace BeldaTia
{
    #region Classe statique loggeur

    /// <summary>
    /// Classe statique permettant de tracer l'activité d'une application. 
    /// Si le fichier de trace FichierLog est défini, les traces y sont écrites,
    /// sinon elles sont envoyées au serveur UDP dont l'adresse est lue dans la registry.
    /// </summary>   
    public class Loggeur
    {
        #region Attributs privés
        /// <summary>
        /// All state is static and shared by every caller. The UDP client is created on the first
        /// UDP send and reused afterwards; the server address is read once and cached.
        /// </summary>
        private static UdpClient clientUdp = null;
        private static IPAddress adresseServeur = null;
        /// <summary>
        /// Setting a path sends every trace to that file; null sends traces over UDP.
        /// </summary>
        private static String fichierLog = null; // null pour de log dans fichier
        private static int indentation = 0;
        private static int tailleTampon;

        private static string dernierErreur = null; // message de la dernière erreur rencontrée);
        #endregion

        #region Attributs publics

        public static string FichierLog
        {
            set { fichierLog = value; }
            get { return fichierLog; }
        }

        /// <summary>
        /// Outside dev mode with no log file, every Notifier call returns at once and sends
        /// nothing, UDP included.
        /// </summary>
        private static bool EstTraceActive()
        {
            return Utilitaire.EstModeDev || fichierLog != null;// si le Log fichier actif alors il faut laisser tracer tout le temps
        }

        public static int Indentation
        {

            get
            {
                return indentation;
            }
            set
            {
                // Negative values clamp to 0, so an extra decrement can never give new string(' ',
                // negative), which would throw.
                if (value < 0)
                {
                    indentation = 0;
                }
                else
                {
                    indentation = value;
                }
            }
        }

        #endregion

        #region Méthodes privées
        private static IPAddress RecupererAdresseServeur()
        {
            if (adresseServeur == null)
            {
                // GetValue takes a full path starting with the hive name. It returns the default
                // when only the value is missing, but null when the key is missing; Parse(null)
                // then throws and the loopback address is used.
                string registry = Registry.LocalMachine.Name + @"\SOFTWARE\QualiEPBD\SpLocalVariable";
                string key = @"AdresseIpServeur";
                object valeur = @"127.0.0.1";
                string adresse = (string)Registry.GetValue(registry, key, valeur);

                try
                {
                    adresseServeur = IPAddress.Parse(adresse); //L'IP du serveur local
                }
                catch (Exception)
                {
                    adresseServeur = IPAddress.Loopback;// Mieux vaut l'IP locale que rien du tout
                }
            }
            return adresseServeur;
        }
        #endregion

        #region Méthodes publiques


        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog tout le message passé en paramètre. 
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipMessage">
        /// le message à enregistrer dans le fichier de trace défini par FichierLog 
        /// </param>        
        public static void NotifierAvecNomMethode(string ipMessage, [CallerMemberName] string ipNomMethode = null)
        {
            // Builds "<indent><-Method::message" with two spaces per indentation level. At level
            // 2, method "Calcul" and message "ok" give "    <-Calcul::ok". Text already starting
            // with "<-" is sent unchanged, without indent or method name. ipNomMethode must not be
            // null while tracing is on.
            if (EstTraceActive())
            {
                if (ipMessage == null)
                {
                    ipMessage = "pas de valeur (null)";
                }
                // A trailing "Notifier" is removed, so "Loggeur::Notifier" is shown as
                // "Loggeur::".
                if (ipNomMethode.EndsWith("Notifier"))
                {
                    ipNomMethode = ipNomMethode.Substring(0, ipNomMethode.Length - "Notifier".Length);
                }

                if (!ipMessage.StartsWith("<-"))
                {
                    ipMessage = new string(' ', Indentation * 2) +
                        "<-" + ipNomMethode + "::" +
                        ipMessage;
                }
                NotifierChaine(ipMessage);
            }
        }//--fin de Notifier

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog tout le message passé en paramètre. 
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipMessage">le message à enregistrer dans le fichier de trace défini par FichierLog</param>        
        public static void NotifierChaine(string ipMessage)
        {
            // File mode opens, appends and closes the file on every call. Write errors are
            // ignored, so tracing to a file never throws.
            if (EstTraceActive())
            {
                if (fichierLog != null)
                {
                    // Ecriture des log dans un fichier texte
                    try
                    {
                        using (StreamWriter sw = new StreamWriter(fichierLog, true, Utilitaire.EncodageLatin))
                        {
                            sw.WriteLine(ipMessage);
                        }
                    }
                    catch
                    {
                    }
                    return;
                }
                // Ecriture dans le UDP
                if (clientUdp == null)
                {
                    // récupérer les informations de configuration situé dans la registry

                    clientUdp = new UdpClient();
                    // Port 514 is the standard syslog UDP port. Connect on UDP only fixes the
                    // default destination; no packet is exchanged.
                    clientUdp.Connect(RecupererAdresseServeur(), 514);
                    // Longer messages are cut into chunks of this many characters. With a buffer
                    // of 8192, a 20,000-character message goes out as 8192, 8192 and 3616.
                    tailleTampon = clientUdp.Client.SendBufferSize;
                }
                // This only applies to UDP; the file branch above writes the message as given.
                if (ipMessage == null || ipMessage.Length == 0)
                {
                    ipMessage = "Message à déclarer non null";
                }

                if (ipMessage.Length <= tailleTampon)
                {
                    // Nothing is sent when the socket is not connected, and send errors here are
                    // ignored.
                    if (clientUdp.Client.Connected)
                    {
                        // Specify the message to send and calculated it's length.
                        byte[] message = Utilitaire.EncodageLatin.GetBytes(ipMessage);
                        try
                        {
                            // Send message.
                            clientUdp.Send(message, message.Length);
                        }
                        catch (Exception)
                        {
                        }
                    }
                    return;
                }

                //Coupure du message
                int indice = 0;
                while (indice < ipMessage.Length)
                {
                    int taille = ipMessage.Length - indice;
                    if (taille > tailleTampon)
                    {
                        taille = tailleTampon;
                    }
                    byte[] message = Utilitaire.EncodageLatin.GetBytes(ipMessage.Substring(indice, taille));
                    if (clientUdp.Client.Connected)
                    {
                        // In the chunked path, an exception from Send is not caught and reaches
                        // the caller.
                        clientUdp.Send(message, message.Length); //Send message.
                    }
                    indice = indice + taille;

                }
            }

        }//-- fin de NotifierChaine

        public static void NotifierChaine(string ipMessage, params object[] ipListeParam)
        {
            // ipMessage is a composite format string, so literal braces must be doubled.
            NotifierChaine(string.Format(ipMessage, ipListeParam));
        }

        /// <summary>
        /// Returns "Type::Method" for the frame two levels up. Frame 0 is this method, 1 is the
        /// Notifier overload that called it, and 2 is that overload's caller. Gives an empty string
        /// when tracing is off, and error text instead of throwing.
        /// </summary>
        public static string RecupererNomMethode()
        {
            try
            {
                if (EstTraceActive())
                {
                    // Attention je garde langage 3.5, la quantité de changement rajoutée dans le but de compiler pour les deux moteurs 3.5 et 4.0 
                    // oblige à comparer tous les changements et mesurer l'impact avec/sans la version 4
                    // on ne peut garder les sources à jour, on perd un temps énorme comparer aux trois lignes de code qu'il faut pour l'impact 
                    // de la version 3.5                    

                    StackTrace ipStackTrace = new StackTrace();
                    System.Reflection.MethodBase mtMethodBase;
                    switch (ipStackTrace.FrameCount)
                    {
                        case (0):
                            mtMethodBase = null;
                            break;

                        case (1):
                            mtMethodBase = new StackTrace().GetFrame(0).GetMethod();
                            break;

                        case (2):
                            mtMethodBase = new StackTrace().GetFrame(1).GetMethod();
                            break;

                        default:
                            mtMethodBase = new StackTrace().GetFrame(2).GetMethod();
                            break;
                    }

                    string nomMethode;
                    if (mtMethodBase != null)
                    {
                        nomMethode = mtMethodBase.ReflectedType.Name + "::" + mtMethodBase.Name;
                    }
                    else
                    {
                        nomMethode = "null";
                    }

                    return nomMethode;
                }
                return string.Empty;
            }
            catch (Exception e)
            {
                return "Erreur CLoggeur::RecupererNomMethode,raison : " + e.Message;
            }

        }


        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog tout le message passé en paramètre. 
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipMessage">le message à enregistrer dans le fichier de trace défini par FichierLog</param>        
        public static void Notifier(string ipMessage)
        {
            if (EstTraceActive())
            {
                string nomMethod = RecupererNomMethode();
                NotifierAvecNomMethode(ipMessage, nomMethod);
            }
        }//--fin de Notifier

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog le paramètre ipObjet1
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipObjet1">l'objet à enregistrer dans le fichier de trace défini par FichierLog </param>		        
        public static void Notifier(object ipObjet1)
        {
            if (EstTraceActive())
            {
                string nomMethod = RecupererNomMethode();
                if (ipObjet1 == null)
                {
                    NotifierAvecNomMethode("pas de valeur (null)", nomMethod);
                    return;
                }
                string contenu = ipObjet1.ToString();
                string message = String.Format("<{0}>{1}", ipObjet1.GetType().Name, contenu);
                NotifierAvecNomMethode(message, nomMethod);
            }
        }//--fin de Notifier

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog le paramètre ipMessage
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipMessage">le message à enregistrer dans le fichier de trace défini par FichierLog </param>		               
        public static void Notifier(int ipMessage)
        {
            if (EstTraceActive())
            {
                string nomMethod = RecupererNomMethode();
                NotifierAvecNomMethode(ipMessage.ToString(), nomMethod);
            }
        }//--fin de Notifier

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog le paramètre ipMessage
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipMessage">le message à enregistrer dans le fichier de trace défini par FichierLog </param>		               
        public static void Notifier(string ipMessage, params object[] ipListeValeur)
        {
            if (EstTraceActive())
            {
                string nomMethod = RecupererNomMethode();
                // A call with only a string binds to Notifier(string) and is not formatted. The
                // arguments here make the text a format string.
                string message = string.Format(ipMessage, ipListeValeur);
                NotifierAvecNomMethode(message, nomMethod);
            }
        }//--fin de Notifier


        /// <summary>
        /// L'utilisateur remonte l'erreur à son support technique
        /// avec les quelques caractères du hashcode calculé.
        /// Retourne le message d'erreur associé au dernier appel à la méthode       
        /// </summary>
        public static string DernierMessageErreur
        {
            get
            {
                string re;
                if (dernierErreur != null)
                {
                    // The last error has its non-alphanumeric characters replaced by '_', is
                    // hashed with SHA1, and its first six characters become the code given to
                    // support. "000000" means no error has been recorded.
                    string md5hachage = Utilitaire.GenererHachage(Utilitaire.FiltrerChaineAlphaNumerique(dernierErreur, '_'), SHA1.Create());
                    re = md5hachage.Substring(0, 6);
                }
                else
                {
                    re = new string('0', 6);
                }

                // In dev mode the full text is appended, giving "#<6 chars>:<error>". The X format
                // has no effect on a string.
                if (Utilitaire.EstModeDev)//mode dev on transforme le ifre en hachage précédent 
                {
                    //Pour assister l'utilisateur on convertit ce fameux message à charge pour lui d'assister le support technique en fonction
                    // ou de remonter le bon message d'erreur
                    return String.Format("#{0:X}:{1}", re, dernierErreur);
                }
                else
                {
                    return re;
                }
            }
        }

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog le paramètre ipMessage. 
        /// Stocke le message d'erreur pour le modé dev a appelé via la propriété DernierMEssageErreur
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipMessage">le message à enregistrer dans le fichier de trace défini par FichierLog</param>		        
        public static void NotifierErr(object ipMessage, params object[] ipListeValeur)
        {
            // Exceptions go to the multi-line path. Any other object is used as a format string.
            // Either way the error is recorded for DernierMessageErreur even when tracing is off;
            // a null message records nothing.
            string nomMethode;
            if (EstTraceActive())
            {
                nomMethode = RecupererNomMethode();
            }
            else
            {
                nomMethode = null;
            }

            if (ipMessage != null)
            {
                if (ipMessage is Exception)
                {
                    NotifierErr((Exception)ipMessage, nomMethode);
                }
                else
                {
                    string message = String.Format(ipMessage.ToString(), ipListeValeur);
                    // The "<-" prefix makes NotifierAvecNomMethode skip indent and method name, so
                    // the traced line has no method name. The stored error keeps it as
                    // "Method::message".
                    NotifierAvecNomMethode("<-" + message, nomMethode);
                    dernierErreur = String.Format("{0}::{1}", nomMethode, message);
                }
            }
        }

        /// <summary>
        /// Retourne le texte de tous les message d'erreur et les pistes dans une exception
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        public static string RecupererTexteException(Exception ex)
        {
            string nomMethode = RecupererNomMethode();
            return RecupererTexteException(ex, nomMethode);
        }

        /// <summary>
        /// Retourne le texte de tous les message d'erreur et les pistes dans une exception
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        public static string RecupererTexteException(Exception ex, string ipNomMethode)
        {
            // Walks the whole InnerException chain. An outer and an inner exception give
            // "<-M::outer msg::outer stack::inner msg::inner stack_". ex must not be null; an
            // exception that was never thrown adds an empty stack trace.
            string texteMessages = "<-" + ipNomMethode;
            do
            {
                texteMessages = texteMessages + "::" + ex.Message;
                texteMessages = texteMessages + "::" + ex.StackTrace;
                ex = ex.InnerException;
            }
            while (ex != null);
            texteMessages += "_";
            return texteMessages;
        }

        private static void NotifierErr(Exception ex, string ipNomMethode)
        {
            string resumeException = RecupererTexteException(ex, ipNomMethode);
            NotifierTexteMultilignes(resumeException);
        }

        private static void NotifierTexteMultilignes(string ipMessage)
        {
            // Stored before splitting, so the support code hashes the full text. Each line, stack
            // frames included, is traced separately with no indent.
            dernierErreur = ipMessage;
            string[] listeMessage = ipMessage.Split('\n');
            foreach (String chaine in listeMessage)
            {
                NotifierChaine("<-" + chaine);
            }
        }

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog le paramètre ipEx
        /// Stocke le message d'erreur pour le modé dev a appelé via la propriété DernierMEssageErreur
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipEx">l'exception à enregistrer dans le fichier de trace défini par FichierLog</param>		        
        public static void Notifier(Exception ipEx)
        {
            // Unlike NotifierErr(object), this records the error only when tracing is on.
            if (EstTraceActive())
            {
                string nomMethode = RecupererNomMethode();
                NotifierErr(ipEx, nomMethode);
            }
        }

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog tout le message passé en paramètre. 
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>      
        public static void Notifier()
        {
            if (EstTraceActive())
            {
                string nomMethode = RecupererNomMethode();
                NotifierAvecNomMethode(string.Empty, nomMethode);
            }
        }//--fin de Notifier

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog les paramètre envoyé en paramètre. 
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipRect1">le rectangle à enregistrer dans le fichier de trace défini par FichierLog </param>		
        public static void Notifier(Rectangle ipRect1)
        {
            if (EstTraceActive())
            {
                string nomMethode = RecupererNomMethode();
                // ":n" formats each int with group separators and two decimals in the current
                // culture; 1234 gives "1,234.00" in an English culture.
                string message = String.Format("X={0:n}, Y={1:n}, L={2:n}, H={3:n}",
                    ipRect1.Left, ipRect1.Top, ipRect1.Width, ipRect1.Height);
                NotifierAvecNomMethode(message, nomMethode);
            }
        }//--fin de Notifier

        private static void NotifierEnum(IEnumerable ipEnumerable1, string ipNomMethode)
        {
            String contenu = string.Empty;
            // Each nested level adds one indent, and nested enumerables are walked recursively. A
            // string element is itself IEnumerable, so it is traced one character per line.
            Indentation++;

            if (ipEnumerable1 != null)
            {
                foreach (object var in ipEnumerable1)
                {
                    if (var is IEnumerable)
                    {
                        NotifierEnum((IEnumerable)var, ipNomMethode);
                    }
                    else
                    {
                        if (var != null)
                        {
                            contenu = var.ToString();
                        }
                        else
                        {
                            contenu = "pas de valeur (null)";
                        }
                        NotifierAvecNomMethode(contenu, ipNomMethode);
                    }
                }
            }
            else
            {
                contenu = "pas de valeur (null)";
                NotifierAvecNomMethode(contenu, ipNomMethode);
            }
            Indentation--;
        }

        public static void Notifier(IEnumerable ipIEnumerable1)
        {
            if (EstTraceActive())
            {
                string nomMethode = RecupererNomMethode();
                NotifierEnum(ipIEnumerable1, nomMethode);
            }
        }//--fin de Notifier()

        /// <summary>
        /// Trace dans le fichier de trace défini par FichierLog les paramètre envoyé en paramètre. 
        /// Attention si le fichier de Log n'est pas initialisé alors utilisation du serveur UDP.
        /// </summary>
        /// <param name="ipRect1">le rectangle à enregistrer dans le fichier de trace défini par FichierLog </param>		
        public static void Notifier(RectangleF ipRect1)
        {
            if (EstTraceActive())
            {
                string nomMethode = RecupererNomMethode();
                string message = String.Format("X={0:n}, Y={1:n}, L={2:n}, H={3:n}",
                    ipRect1.Left, ipRect1.Top, ipRect1.Width, ipRect1.Height);
                NotifierAvecNomMethode(message, nomMethode);
            }
        }//--fin de Notifier

        public static void Notifier(Chrono ipChrono1)
        {
            if (EstTraceActive())
            {
                string nomMethode = RecupererNomMethode();
                string message = string.Format("Durée en ms <{0}>, cause d'arrêt <not implemented>", ipChrono1.TempsMs);
                NotifierAvecNomMethode(message, nomMethode);
            }
        }

        public static void Notifier(Point ipPoint1)
        {
            if (EstTraceActive())
            {
                string nomMethode = RecupererNomMethode();
                string message = string.Format("X={0:n}, Y={1:n}", ipPoint1.X, ipPoint1.Y);
                NotifierAvecNomMethode(message, nomMethode);
            }
        }
        #endregion
    }//--fin de Class
    #endregion
}
