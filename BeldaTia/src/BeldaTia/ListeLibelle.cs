/*
 * Maps keys to label strings: Libelle returns the stored label, null for a null key, or for a
 * missing key a fixed text after logging an error with the key converted to int.
 */
using System.Collections.Generic;
using System.Linq;

namespace BeldaTia
{
  
  public class ListeLibelle <T> : Dictionary<T,string>
  {
    #region méthodes
    public string Libelle(T ipValeur)
    {
      string retour;
      if (ipValeur != null)
      {
        if (ContainsKey(ipValeur))
          retour = this[ipValeur];
        else
        {
          int cle = Utilitaire.Convertir(ipValeur, -1);
          retour = string.Format("LibelleListeCleNonTrouvee", cle);
          string message = "LibelleListeCleNonTrouveeViaMoi";
          // With keys present, the logged type name is the runtime type of the first key, which
          // can be more specific than T.
          string nomType = Count > 0 ? this.First().Key.GetType().Name : typeof(T).Name;
          Loggeur.NotifierErr(message, cle, nomType);
        }
      }
      else
      {
        retour = null;
      }
      return retour;
    }
    #endregion
  }
}
