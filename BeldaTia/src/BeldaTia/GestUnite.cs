using System;

namespace BeldaTia
{
  /// <summary>
  /// Classe statique donc méthodes uniquement. 
  /// Rôle : centraliser les différentes unités manipulées dans les fichiers Basa, Ginco, Balo dans un seul endroit
  /// Nb : en l'état certaines de ses méthodes font du travail déjà fait au niveau des "EnumDescription" de "TconstantesGenerales.cs". 
  /// L'idée était de centraliser les unités pour ne pas avoir à les redéfinir sur chaque module et faciliter la maintenance.
  /// </summary>

  public class GestUnite
  {
    /// <summary>
    /// Converti un texte représentant en fait une valeur d'une énumération en valeur d'énumération.    
    /// </summary>
    /// <param name="ipUniteTexte1"></param>
    /// <returns></returns>
    public static CstUnite TexteVersUnite(string ipUniteTexte1)
    {
      // Matches enum names only and is case-sensitive: "Metre" works, while "metre" or "11" give
      // Inexistante. A null text throws ArgumentNullException.
      if (Enum.IsDefined(typeof(CstUnite), ipUniteTexte1))
      {
        return (CstUnite)Enum.Parse(typeof(CstUnite), ipUniteTexte1);
      }
      return CstUnite.Inexistante;
    }

    /// <summary>
    /// Retourne l'unité de mesure mathématiquement correcte du "symbole"/"code-txt" d'une unité donnée.
    /// </summary>
    /// <param name="ipCstUnite"></param>
    /// <returns></returns>
    public static string ObtenirLibelle(CstUnite ipCstUnite)
    {
      // Known units map to a Libelle text. NonDefini shares inconnue1's empty string and Franc
      // shares the Euro label. Every other value, including raw integers cast to CstUnite, reaches
      // default.
      switch (ipCstUnite)
      {
        case CstUnite.Inexistante: goto default;
        case CstUnite.NonDefini: goto case CstUnite.inconnue1; // 0

        case CstUnite.Celsius: return Libelle.UTCELSIUS; //1
        case CstUnite.Kelvin: return Libelle.UTKELVIN;   //2

        case CstUnite.InconnuRt2012: goto default;
        case CstUnite.InconnuRt2012_2: goto default;
        case CstUnite.InconnuRt2012_3: goto default;

        case CstUnite.Kilometre: return Libelle.UTKILOMETRE;//10
        case CstUnite.Metre: return Libelle.UTMETRE;      //11
        case CstUnite.Centimetre: return Libelle.UTCENTIMETRE; //12
        case CstUnite.Millimetre: return Libelle.UTMILLIMETRE;//13

        case CstUnite.Kilometre_Carre: return Libelle.UTKILOMETRECARRE;//20
        case CstUnite.Metre_Carre: return Libelle.UTMETRECARRE;     //21
        case CstUnite.Centimetre_Carre: return Libelle.UTCENTIMETRECARRE;//22
        case CstUnite.Millimetre_Carre: return Libelle.UTMILLIMETRECARRE;//23

        case CstUnite.Pression: return Libelle.UNITEPRESSION; //50
        case CstUnite.mmCE: return Libelle.UNITEMMCE; //51

        case CstUnite.inconnue10: goto default;//60

        case CstUnite.Debit: return Libelle.UNITEDEBIT;    //100
        case CstUnite.Puissance: return Libelle.UTKWATT; //101
        case CstUnite.litres: return Libelle.UNITELITRE;    //102

        case CstUnite.inconnue3: goto default;//105
        case CstUnite.inconnue1: return string.Empty; //111

        case CstUnite.Degre: return Libelle.UNITEDEGRE;    //150
        case CstUnite.Radian: return Libelle.UNITERADIAN;  //151

        case CstUnite.Annee: return Libelle.UNITEANNEE;    //200
        case CstUnite.Mois: return Libelle.UNITEMOIS;      //201
        case CstUnite.Semaine: return Libelle.UNITESEMAINE;//202
        case CstUnite.Jour: return Libelle.UNITEJOUR;      //203
        case CstUnite.Heure: return Libelle.UNITEHEURE;    //204
        case CstUnite.Minute: return Libelle.UNITEMINUTE;  //205
        case CstUnite.Seconde: return Libelle.UNITESECONDE;//206

        case CstUnite.Franc: goto case CstUnite.Euro;              //300
        case CstUnite.Euro: return Libelle.UNITEEURO;              //301

        case CstUnite.inconnue9: goto default;//302
        case CstUnite.inconnue8: goto default;//303

        case CstUnite.inconnue2: return Libelle.UNITEHEUREPARAN;   //304 // H/an
        case CstUnite.inconnue4: return Libelle.UNITEINCONNUE4;    //305

        case CstUnite.inconnue84: goto default;//348

        case CstUnite.K: return Libelle.UNITEK;            //400

        case CstUnite.Lambda: return Libelle.UNITELAMBDA;   //410
        case CstUnite.Resistance: return Libelle.UNITERESISTANCE;   //420

        case CstUnite.Pourcentage: return Libelle.UNITEPOURCENTAGE;//1000

        case CstUnite.Masse_surfacique: return Libelle.UNITEMASSE;   //1500
        case CstUnite.Masse_volumique: return Libelle.UNITEMASSEVOLUMIQUE; //1600
        case CstUnite.kg: return Libelle.UNITEKG;           //1700
        case CstUnite.g: return Libelle.UNITEG;             //1710

        case CstUnite.InconnueAReprendreDansBalo: goto default;   //1810
        case CstUnite.InconnueAReprendreDansBalo2: goto default;  //1811

        case CstUnite.InconnueAReprendreDansFournisseur: goto default;  //1900

        case CstUnite.Inconnue5: goto default;   //2100
        case CstUnite.Inconnue6: goto default;   //2110
        case CstUnite.Inconnue9: goto default;   //2120


        case CstUnite.ChaleurSpecifique: return Libelle.UNITEKJS;//4832
        case CstUnite.Mu: return Libelle.UNITEMU;                //4833
        case CstUnite.Energie_Grise: return Libelle.UNITEMJ;     //4834

        case CstUnite.Metre_Cube: return Libelle.UNITEMETRECUBE;          //4254
        case CstUnite.RenouvAir: return Libelle.UNITERENOUV;          //4255
        case CstUnite.Metre_Par_Metre_Carre: return Libelle.UNITEMpM2;     //4256
        case CstUnite.Par_Metre_Carre: return Libelle.UNITEPAR_METRECARRE;//4258
        case CstUnite.m_par_s: return Libelle.UNITEMPS;         //4259
        case CstUnite.th_h: return Libelle.UNITETH;             //4260
        case CstUnite.kg_h: return Libelle.UNITEKGH;            //4261
        case CstUnite.kcal_h: return Libelle.UNITEKCALH;        //4262
        case CstUnite.daPa: return Libelle.UNITEDAPA;           //4263
        case CstUnite.mbar: return Libelle.UNITEMBAR;           //4264
        case CstUnite.g_cm_carre: return Libelle.UNITEGCMCARRE; //4265
        case CstUnite.bar: return Libelle.UNITEBAR;             //4266
        case CstUnite.WattParDegreCelsius: return Libelle.UNITEW_C;    //4268
        case CstUnite.WattParMetreCarre: return Libelle.UNITEW_M2;     //4280

        // Unrecognised units are logged rather than thrown, and the caller gets a marker text
        // instead of a unit label.
        default:
          string message = "CSTUNITENORECONNUE";
          Loggeur.Notifier(message, ipCstUnite.ToString());
          return "CSTUNITENORECONNUE2";
      }
    }


    /// <summary>
    /// Tente de déterminer l'unité en "analysant" l'intitulé
    /// Ex : si un lecteur lit le fichier Balo et tombe sur une valeur avec l'unité nmk/mK (ou autre représentation de cette unité dans Balo)
    /// la seule chose de commune à toutes les expressions de cette unité est le "k" de la fin et le µ ou le m au début 
    ///    -> non géré ici pour le moment, a faire dans le lecteur de Balo.
    /// </summary>
    /// <param name="ipIntitule"></param>
    /// <returns></returns>
    public static CstUnite DeterminerUniteAPartirIntitule(string ipIntitule)
    {
      // A null or unmatched text gives NonDefini, not Inexistante.
      if (ipIntitule != null)
      {
        // Lambda is tested first, so a text matching both a lambda prefix and the K prefix is
        // Lambda. The _2 and _3 prefixes use the default culture-sensitive, case-sensitive
        // comparison; the other two ignore case.
        if (ipIntitule.StartsWith(LibelleConstants.RR2012_lambda, StringComparison.InvariantCultureIgnoreCase)
        || ipIntitule.StartsWith(LibelleConstants.RR2012_lambda_2)
        || ipIntitule.StartsWith(LibelleConstants.RR2012_lambda_3)
        || ipIntitule.StartsWith(LibelleConstants.RR2012_lambda_4, StringComparison.InvariantCultureIgnoreCase))
        {
          return CstUnite.Lambda;
        }
        else if (ipIntitule.Equals(LibelleConstants.RR2012_metre, StringComparison.InvariantCultureIgnoreCase)
              || ipIntitule.Equals(LibelleConstants.RR2012_metre_2, StringComparison.InvariantCultureIgnoreCase)
              || ipIntitule.Equals(LibelleConstants.RR2012_metre_3, StringComparison.InvariantCultureIgnoreCase))
        {
          return CstUnite.Metre;
        }
        else if (ipIntitule.Equals(LibelleConstants.RR2012_metre_carre, StringComparison.InvariantCultureIgnoreCase))
        {
          return CstUnite.Metre_Carre;
        }
        else if (ipIntitule.StartsWith(LibelleConstants.RR2012_K))
        {
          // Splits at the first space into at most two parts. Substring(1) drops the first
          // character of the first word, so with a one-letter prefix "K2 zone" leaves "2".
          string[] elements = ipIntitule.Split(new char[] { ' ' }, 2);
          string premiersElements = (elements[0]).Substring(1);

          // a. petits intitulés ~= tous ceux qui commencent par K et ont longueur < 4 (indice ou espace/signe et 2 chiffres)          
          switch (premiersElements.Length)
          {
            case 0: // vaut exactement "K"
              return CstUnite.K;
            case 2:
            case 1: // vaut exactement "K", Ubat,...
              // Only a remainder of 0 to 2 characters with no upper-case letter counts. Digits are
              // unchanged by ToLowerInvariant, so "K12" and "Kab" give K, while "KAb" and "Kabc"
              // give NonDefini.
              if (premiersElements.ToLowerInvariant() == premiersElements)
              {
                return CstUnite.K;
              }
              break;
            default:
              break;
          }
        }
      }

      return CstUnite.NonDefini;
    }

    /// <summary>
    /// Values are unit codes found in data files (u="303" and similar), so existing numbers must
    /// not change. Region labels do not bound the values: 103, 348 and 4832-4834 sit under other
    /// regions.
    /// </summary>
    public enum CstUnite
    {
      #region 0 - 9
      NonDefini = 0,     // si l'utilisateur n'a pas précisé
      /// <summary>
      /// Inexistante is what TexteVersUnite returns for an unknown name. NonDefini (0) is the
      /// default value of an unset field.
      /// </summary>
      Inexistante = -1,  // si l'unité n'existe pas. Ex : "T2" de CE1.

      Celsius = 1,        //  1 Unité de température
      Kelvin = 2,         //  2 Unité de température

      InconnuRt2012 = 103, //?
      InconnuRt2012_2 = 4, //nmk/mK dont Uw, ...
      InconnuRt2012_3 = 1800, //?
      #endregion

      #region 10 - 19
      Kilometre = 10,
      Metre = 11,
      Centimetre = 12,
      Millimetre = 13,

      #endregion

      #region 20 - 49

      Kilometre_Carre = 20,
      Metre_Carre = 21,  // Contre-exemple : Apparemment Ubat utilise "4 : W/m²/k". ici c'est le "W/m²"  
      Centimetre_Carre = 22,
      Millimetre_Carre = 23,

      #endregion

      #region 50 - 99

      Pression = 50,               // pses on utilise bar ? unité GINCO ?
      mmCE = 51,                  // unité GINCO
      inconnue10 = 60,            // unité rencontré dans Balo 1100210003020

      #endregion
      #region 100 - 149

      Debit = 100,
      Puissance = 101,
      litres = 102,

      inconnue3 = 105,            // unité rencontré dans Balo 1100210044018
      inconnue1 = 111,         //1100220110015, CCF101  

      #endregion
      #region 150 - 199

      Degre = 150,
      Radian = 151,

      #endregion
      #region 200 - 299

      Annee = 200,
      Mois = 201,
      Semaine = 202,
      Jour = 203,
      Heure = 204,
      Minute = 205,
      Seconde = 206,

      #endregion
      #region 300 - 399
      Franc = 300,
      Euro = 301,

      inconnue9 = 302, //  5 cas avec µ^6\(h\) dans balo oct 2013  issus de : stp\1102140015_02_0011_03_0000.xml :   <v i="2-1-1"  u="303" >2.35E-07</v> 
      inconnue8 = 303, //  5 cas avec h/kWh dans balo oct 2013  issus de : 1102140015_2_CEE_0035_01_0000_decRT_0.7_cep-1.xml   <v i="4-1-1"  u="303" >69.061176</v

      inconnue2 = 304, // unités dont je ne trouve pas l'intitulé défini s part : stp\1102150030_01_xxxx_02_0000_decRT_0.4_cep-1.xml : <v i="4-1-1" u="304" >12.457634</v>
      inconnue4 = 305, // unités dont je ne trouve pas l'intitulé défini s part	twh\102150220_20xxxxxx_0002.xml : <v d="2012-05-31" i="1-1-1" u="305">23.374000000000002</v>


      #endregion
      #region 400 - 499

      inconnue84 = 348, //  1 cas avec µ^6\(h\) dans balo oct 2013   issus de : 1101140024_04_0000_01_cep-1.xml ,  <div i="4-1-1" u="348"><v d="1900-01-02">854.47386</v>

      K = 400, //<unité code="400">K</unité>  ou texte "µ^1(K)"                    
      #endregion
      #region 400 - 499

      Lambda = 410, //  "nmk/mK", "nmk/mK","nmk/m²K", "nmk/mK", "µmK/(m.K)", "nmk /( mK )",  "nmk / ( mK )" , µmK/(m.K),nmK/m2K     

      Resistance = 420,
      #endregion
      #region 1000-1099 : pourcentages
      Pourcentage = 1000,
      #endregion

      #region 1500 à 1600
      Masse_surfacique = 1500,
      Masse_volumique = 1600,
      #endregion
      #region 1700 à 1999
      kg = 1700,
      g = 1710,

      InconnueAReprendreDansBalo = 1810, //float en valeur et unité : Ie    W/(m².sr) 
      InconnueAReprendreDansBalo2 = 1811, // float en valeur et unité : "g/m²/s"  
    #endregion
      #region 1900-1999
      InconnueAReprendreDansFournisseur = 1900, // mBar par raindrop : Pa
    #endregion
      #region 2100-2199

      Inconnue5 = 2100, //  "lm/lm/sr" rencontré dans balo WInsol
      Inconnue6 = 2110, //  "lx" rencontré dans balo FlInsol
      /// <summary>
      /// Inconnue9 and inconnue9 differ only in case. Enum.Parse in TexteVersUnite is
      /// case-sensitive, so it tells them apart.
      /// </summary>
      Inconnue9 = 2120, //  W/(m².sr) : Id
    #endregion

    #region 4200-4299 : Unités attachées à FR4

      ChaleurSpecifique = 4832, //kJ/(kg.K)  
      Mu = 4833, //µ  
      Energie_Grise = 4834, //MJ/m²  

      Metre_Cube = 4254,   // m3
      RenouvAir = 4255,   // Vol/h
      Metre_Par_Metre_Carre = 4256,   // m/m²
      Par_Metre_Carre = 4258,   // /m²

      m_par_s = 4259,
      th_h = 4260,
      kg_h = 4261,
      kcal_h = 4262,
      daPa = 4263,
      mbar = 4264,
      g_cm_carre = 4265,
      bar = 4266,
      WattParDegreCelsius = 4268, 	//  Unite_W_DegresC
      WattParMetreCarre = 4280, //  Unite_W_m2

    #endregion

    }
  }
}
