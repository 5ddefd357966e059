using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Xml.Linq;
using System.IO;
using System.Security.Cryptography;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections;
using System.Resources;
using Microsoft.Win32;
using System.Text.RegularExpressions;
using System.Security.Principal;
using System.Security;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Diagnostics;

namespace BeldaTia
{
	/// <summary>
	/// classe outil regroupant des methodes qui me rendent la tache des plus aisée
	/// </summary>
	public static class Utilitaire
	{
		/// <summary>
		/// Indique à SHAddToRecentDocs que le chemin passé est une chaîne Unicode
		/// </summary>
		private const uint SHARD_PATHW = 0x00000003;

		/// <summary>
		/// Indique au Shell d'ajouter un fichier, pointé par son chemin absolu, à la liste des documents récents.
		/// </summary>
		/// <param name="Flags">Doit contenir SHARD_PATHW pour un chemin en chaîne Unicode.</param>
		/// <param name="Path">Chaîne zéro-terminal contenant le chemin absolu du document à ajouter à la liste des documents récents.</param>
		[DllImport("shell32.dll")]
		private static extern void SHAddToRecentDocs(uint Flags, [MarshalAs(UnmanagedType.LPWStr)] string Path);

		/// <summary>
		/// Indique au Shell d'ajouter un fichier, pointé par son chemin absolu, à la liste des documents récents.
		/// </summary>
		/// <param name="ipCheminFichierComplet1">Chaîne zéro-terminale contenant le chemin absolu du document à ajouter à la liste des documents récents.</param>
		public static void AjouterAListeDocumentsRecents(string ipCheminFichierComplet1)
		{
			// The path is sent as UTF-16 to match SHARD_PATHW.
			SHAddToRecentDocs(SHARD_PATHW, ipCheminFichierComplet1);
		}

		[StructLayout(LayoutKind.Sequential)]
		internal struct SYSTEM_INFO
		{
#pragma warning disable 169, 649
			public ushort wProcessorArchitecture;
			public ushort wReserved;
			public uint dwPageSize;
			public IntPtr lpMinimumApplicationAddress;
			public IntPtr lpMaximumApplicationAddress;
			public UIntPtr dwActiveProcessorMask;
			public uint dwNumberOfProcessors;
			public uint dwProcessorType;
			public uint dwAllocationGranularity;
			public ushort wProcessorLevel;
			public ushort wProcessorRevision;
#pragma warning restore 169, 649
		}

		private static SYSTEM_INFO _sysInfo;

		private static bool? _reponseModeDev = null;

		internal static string NDecimal = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

		private static Encoding _encodageLatin = null;

		private static Encoding _encodageLatin15 = null;

		private static bool _sysInfoIsLoaded = false;

		private static CultureInfo _cultureFrancaise = null;

		[DllImport("kernel32.dll")]
		internal static extern void GetNativeSystemInfo(ref SYSTEM_INFO lpSystemInfo);

		internal static SYSTEM_INFO GetSysInfo()
		{
			// The structure is filled once and then returned by value. GetNativeSystemInfo reports
			// the real architecture even for a 32-bit process on 64-bit Windows.
			if (_sysInfoIsLoaded == false)
			{
				_sysInfo = new SYSTEM_INFO();
				GetNativeSystemInfo(ref _sysInfo);
				_sysInfoIsLoaded = true;
			}

			return _sysInfo;
		}

		/// <summary>
		/// Détermine le type de processeur de la machine utilisée
		/// </summary>
		/// <returns>
		/// respectivement Proc32Bits ou Proc64Bits
		/// </returns>
		public static EnumBusProcesseur TypeProcesseur
		{
			get
			{
				Loggeur.Notifier("SysInfo.wProcessorArchitecture:{0}", GetSysInfo().wProcessorArchitecture);
				// Architecture 0 is treated as 32-bit and every other value as 64-bit, so any
				// non-zero architecture reports 64 bits.
				if (GetSysInfo().wProcessorArchitecture == 0)
				{
					return EnumBusProcesseur.Proc32Bits;
				}
				else
				{
					return EnumBusProcesseur.Proc64Bits;
				}
			}
		}

		/// <summary>
		/// Permet de savoir approximativement au sujet du système que l'application s'exécute sous un OS 64-bit
		/// </summary>
		public static bool EstWindows64
		{
			get
			{
				using (RegistryKey registryKey = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Control\Session Manager\Environment"))
				{
					// This value is present only for a 32-bit process on 64-bit Windows, so a
					// 64-bit process on 64-bit Windows also returns false. If the key is missing,
					// registryKey is null and reading it throws.
					return (registryKey.GetValue("PROCESSOR_ARCHITEW6432") != null);
				}
			}
		}

		/// <summary>
		/// Applique un même filtre à une Bitmap
		/// </summary>
		/// <param name="ipOriginal"></param>
		/// <param name="ipFiltreImage"></param>
		/// <returns></returns>
		public static Bitmap AppliquerFiltreImage(Bitmap ipOriginal, EnumFiltreImage ipFiltreImage)
		{
			//créer une Bitmap vierge de la même taille
			Bitmap sortie = new Bitmap(ipOriginal.Width, ipOriginal.Height);
			//on obtient un Graphics depuis l'image Bitmap
			Graphics monGraphique = Graphics.FromImage(sortie);
			//Créer la matrice pour les calculs de niveaux de gris.
			ColorMatrix monMatrice;
			switch (ipFiltreImage)
			{
				case EnumFiltreImage.GrisNtsc:
				default:
					// The default case shares the NTSC branch, so any unlisted filter value gives
					// grey. Each output channel is 0.3R + 0.59G + 0.11B, for example pure red
					// becomes 77 on all three channels.
					float[][] valeurs = new float[][]
									{
										new float[]{0.3f, 0.3f, 0.3f, 0, 0},
										new float[]{0.59f, 0.59f, 0.59f, 0, 0},
										new float[]{0.11f, 0.11f, 0.11f, 0, 0},
										new float[]{    0,     0,	  0, 1, 0},
										new float[]{    0,     0, 	  0, 0, 1}
									};
					monMatrice = new ColorMatrix(valeurs);

					break;
				case EnumFiltreImage.Alpha50:
					float[][] valeurAlpha = new float[][]
									{
										new float[]{1, 0, 0, 0, 0},
										new float[]{0, 1, 0, 0, 0},
										new float[]{0, 0, 1, 0, 0},
										new float[]{0, 0, 0, 0.6f, 0},
										new float[]{0, 0, 0, 0, 1}
									};
					monMatrice = new ColorMatrix(valeurAlpha);
					break;
			}

			//On créer une image attributes
			ImageAttributes monImageAttribut = new ImageAttributes();
			//on associé la matrice
			monImageAttribut.SetColorMatrix(monMatrice);
			//Dessiner l'image sur une autre image positionné en 0,0
			monGraphique.DrawImage(ipOriginal, new Rectangle(0, 0, ipOriginal.Width, ipOriginal.Height), 0, 0, ipOriginal.Width, ipOriginal.Height, GraphicsUnit.Pixel, monImageAttribut);

			// The Graphics is not released if DrawImage throws. The caller owns the returned bitmap.
			monImageAttribut.Dispose();
			monGraphique.Dispose();
			//On retourne le résultat
			return sortie;
		}

		/// <summary>
		///  Fait pivoter l'image du nombre de degré indiqué angle
		/// </summary>
		/// <param name="image">Image de départ à faire pivoter</param>
		/// <param name="angle">angle en degré de rotation</param>
		/// <returns>A new bitmap containing the rotated image.</returns>
		public static Bitmap EffectuerRotationImage(Image image, float angle)
		{
			if (image == null)
			{
				throw new ArgumentNullException("image");
			}

			const double pi2 = Math.PI / 2.0;
			// Récupère la largeur, la hauteur de l'image
			double oldWidth = image.Width;
			double oldHeight = image.Height;

			// Calcul l'angle en radian
			double theta = angle * Math.PI / 180.0;
			// theta is not used after this; only lockedTheta, brought into [0, 2π), drives the
			// quadrant tests.
			double lockedTheta = theta;

			// Rendre positif l'angle
			while (lockedTheta < 0.0)
			{
				lockedTheta += 2 * Math.PI;
			}
			while (lockedTheta >= 2 * Math.PI)
			{
				lockedTheta -= 2 * Math.PI;
			}

			double newWidth, newHeight;
			int nWidth, nHeight;
			double widthPartA, heightPartB, heightPartA, widthPartB;

			// Quadrants 0 and 2 (0 to 90° and 180 to 270°) project width by cos and height by sin.
			// Quadrants 1 and 3 swap the roles of width and height. This keeps every part of the
			// bounding box positive.
			if ((lockedTheta >= 0.0 && lockedTheta < pi2) ||
				(lockedTheta >= Math.PI && lockedTheta < (Math.PI + pi2)))
			{
				widthPartA = Math.Abs(Math.Cos(lockedTheta)) * oldWidth;
				heightPartB = Math.Abs(Math.Sin(lockedTheta)) * oldWidth;
				heightPartA = Math.Abs(Math.Cos(lockedTheta)) * oldHeight;
				widthPartB = Math.Abs(Math.Sin(lockedTheta)) * oldHeight;
			}
			else
			{
				widthPartA = Math.Abs(Math.Sin(lockedTheta)) * oldHeight;
				heightPartB = Math.Abs(Math.Cos(lockedTheta)) * oldHeight;
				heightPartA = Math.Abs(Math.Sin(lockedTheta)) * oldWidth;
				widthPartB = Math.Abs(Math.Cos(lockedTheta)) * oldWidth;
			}

			// Taille de l'image pivotée
			newWidth = widthPartA + widthPartB;
			newHeight = heightPartA + heightPartB;
			// Rounding up keeps the rotated corners inside the bitmap. For a 100×50 image turned
			// 30°, the width is 86.6+25 = 111.6 and becomes 112, and the height is 43.3+50 = 93.3
			// and becomes 94.
			nWidth = (int)Math.Ceiling(newWidth);
			nHeight = (int)Math.Ceiling(newHeight);

			Bitmap rotatedBmp = new Bitmap(nWidth, nHeight);

			using (Graphics g = Graphics.FromImage(rotatedBmp))
			{
				// Coin supérieur gauche, coin supérieur droit, coin inférieur gauche
				Point[] points;

				// DrawImage with three points maps the source's top-left, top-right and
				// bottom-left corners to these destinations. The fourth corner is inferred, which
				// gives the rotation with no transform matrix.
				if (lockedTheta >= 0.0 && lockedTheta < pi2)
				{
					// Example at 30° on 100×50: top-left goes to (25,0), top-right to (112,50) and
					// bottom-left to (0,43). Coordinates are truncated to int, so edges can be off
					// by up to a pixel.
					points = new Point[] {
						new Point((int)widthPartB, 0),
						new Point(nWidth, (int)heightPartB),
						new Point(0, (int)heightPartA)
						};
				}
				else if (lockedTheta >= pi2 && lockedTheta < Math.PI)
				{
					points = new Point[] {
						new Point(nWidth, (int)heightPartB),
						new Point((int)widthPartA, nHeight),
						new Point((int)widthPartB, 0) };
				}
				else if (lockedTheta >= Math.PI && lockedTheta < (Math.PI + pi2))
				{
					points = new Point[] {
						new Point((int)widthPartA, nHeight),
						new Point(0, (int)heightPartA),
						new Point(nWidth, (int)heightPartB)};
				}
				else
				{
					points = new Point[] {
						new Point(0, (int)heightPartA),
						new Point((int)widthPartB, 0),
						new Point((int)widthPartA, nHeight) };
				}
				g.DrawImage(image, points);
			}

			return rotatedBmp;
		}

		/// <summary>
		/// Remplacer une chaine par une autre dans un GFMS
		/// </summary>
		/// <param name="ipContenu">contenu du GFMS</param>
		/// <param name="ipRecherche">elements à rechercher</param>
		/// <param name="ipRemplacement">elements à remplacer</param>
		/// <returns></returns>
		public static string RemplacerChaine(string ipContenu, string ipRecherche, string ipRemplacement)
		{
			// The search here ignores case.
			return RemplacerChaine(ipContenu, ipRecherche, ipRemplacement, false);
		}

		/// <summary>
		/// remplace une chaine de catactères par une autre dans une chaine de caractères
		/// </summary>
		/// <param name="ipChaine">chaines de caractères à traiter</param>
		/// <param name="ipChaineRecherche">chaine de caractère à rechercher dans ipChaine</param>
		/// <param name="ipChaineRemplacement">chaine de caractère de remplacement dans ipChaine</param>
		/// <param name="ipSensibleCasse"></param>
		/// <returns>chaine de caractères ipChaine modifiée</returns>
		public static string RemplacerChaine(string ipChaine, string ipChaineRecherche, string ipChaineRemplacement, bool ipSensibleCasse)
		{
			int position = 0;
			while (true)
			{
				if (!ipSensibleCasse)
				{
					// When ipSensibleCasse is false the search ignores case (OrdinalIgnoreCase);
					// when true it uses the culture-sensitive, case-sensitive IndexOf.
					position = ipChaine.IndexOf(ipChaineRecherche, position, ipChaine.Length - position, StringComparison.OrdinalIgnoreCase);
				}
				else
				{
					position = ipChaine.IndexOf(ipChaineRecherche, position);
				}

				if (position == -1)
				{
					break;
				}
				ipChaine = ipChaine.Substring(0, position) + ipChaineRemplacement + ipChaine.Substring(position + ipChaineRecherche.Length);
				// Resuming after the inserted replacement stops the replacement from being matched
				// again. For "aXa" with "a" replaced by "aa", the result is "aaXaa" and the loop
				// ends. An empty search string matches at every position, so it must not be
				// passed.
				position += ipChaineRemplacement.Length;
			}

			return ipChaine;
		}

		/// <summary>
		/// formatte une valeur décimale numéerique de type timespan si on ne connait pas 
		/// sa valeur sous forme d'entier
		/// </summary>
		/// <remarks> le operateur différent de ~ pour une valeur non renseignée va etre 
		/// interpreté comme différent de toutes les autres valeurs </remarks>
		/// <param name="ipValeur">valeur numérique décimale</param>
		/// <param name="ipFormat">format de la valeur à retourner</param>
		/// <param name="ipUniteSingulier">chaine unite dans le cas singulier avec un séparateur _ pour un pluriel</param>
		/// <param name="ipUnitePluriel">chaine unite dans le cas pluriel</param>
		/// <param name="ipRetourSi0">l'equivalent de la retourner en cas de valeur  = 0  valeur vide si non précisé</param>
		/// <returns>valeur numérique associée à son unité grammaticale</returns>
		public static string FormateValeur(string ipValeur, string ipFormat, string ipUniteSingulier, string ipUnitePluriel, string ipRetourSi0)
		{
			return InterFormateValeur(ipValeur, ipFormat, ipUniteSingulier, ipUnitePluriel, ipRetourSi0);
		}

		/// <summary>
		/// formatte une valeur décimale numéerique de type timespan si on ne connait pas 
		/// sa valeur sous forme d'entier
		/// </summary>
		/// <remarks> le operateur différent de ~ pour une valeur non renseignée va etre 
		/// interpreté comme différent de toutes les autres valeurs </remarks>
		/// <param name="ipValeur">valeur numérique décimale</param>
		/// <param name="ipFormat">format de la valeur à retourner</param>
		/// <param name="ipUniteSingulier">chaine unite dans le cas singulier avec un séparateur _ pour un pluriel</param>
		/// <param name="ipUnitePluriel">chaine unite dans le cas pluriel</param>
		/// <returns>valeur numérique associée à son unité grammaticale</returns>
		public static string FormateValeur(string ipValeur, string ipFormat, string ipUniteSingulier, string ipUnitePluriel)
		{
			return InterFormateValeur(ipValeur, ipFormat, ipUniteSingulier, ipUnitePluriel, null);
		}

		/// <summary>
		/// formatte une valeur décimale numéerique de type timespan si on ne connait pas 
		/// sa valeur sous forme d'entier
		/// </summary>
		/// <remarks> le operateur différent de ~ pour une valeur non renseignée va etre 
		/// interpreté comme différent de toutes les autres valeurs </remarks>
		/// <param name="ipValeur">valeur numérique décimale</param>
		/// <param name="ipFormat">format de la valeur à retourner</param>
		/// <param name="ipUniteSingulier">chaine unite dans le cas singulier avec un séparateur _ pour un pluriel</param>
		/// <returns>valeur numérique associée à son unité grammaticale</returns>
		public static string FormateValeur(string ipValeur, string ipFormat, string ipUniteSingulier)
		{
			return InterFormateValeur(ipValeur, ipFormat, ipUniteSingulier, null, null);
		}

		/// <summary>
		/// valeur numérique formatté décimale associé à son unité exprimé sous forme
		/// texte
		/// </summary>
		/// <param name="ipValeur">valeur pouvant se convertir en double désigné sous forme double</param>
		/// <param name="ipFormat">format standard (.net) à appliqué à la valeur à exprimer</param>
		/// <param name="ipUniteSingulier">chaine exprimant l'unité au singulier</param>
		/// <param name="ipUnitePluriel"> chaine exprimant l'unité au pluriel</param>
		/// <param name="ipRetourSi0">la chaine à retourner si la valeur vaut 0</param>
		/// <returns>valeur formatté associé à son unité</returns>
		private static string InterFormateValeur(string ipValeur, string ipFormat, string ipUniteSingulier, string ipUnitePluriel, string ipRetourSi0)
		{
			string vResultat;
			string NDS = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

			// Both '.' and ',' become the culture decimal separator and spaces are removed, so "1
			// 234,5" and "1234.5" read the same. A thousands separator written as '.' or ',' is
			// therefore read as a decimal point.
			if (ipValeur != null && Double.TryParse(ipValeur.Replace(".", NDS).Replace(",", NDS).Replace(" ", string.Empty), out double vValeur))
			{
				if(ipFormat == null)
				{
					ipFormat = "0.0";
				}
				string vUnite;
				// Values between -1 and 1 inclusive take the singular unit, so 0.5 and -1 are
				// singular and 1.5 is plural. With no plural given, the singular is used, or an
				// empty string.
				if (Math.Abs(vValeur) <= 1)
				{
					vUnite = ipUniteSingulier;
				}
				else
				{
					vUnite = ipUnitePluriel;
					if (ipUnitePluriel != null)
					{
						vUnite = ipUnitePluriel;
					}
					else
					{
						vUnite = ipUniteSingulier ?? string.Empty;
					}
				}

				// The zero replacement only applies when ipRetourSi0 is given. Otherwise 0 is
				// formatted like any other value, for example "0.0 unit".
				if (vValeur == 0 && ipRetourSi0 != null)
				{
					vResultat = ipRetourSi0;
				}
				else
				{
					// Trim removes the trailing space left when the unit is null or empty.
					vResultat = string.Format("{0} {1}", vValeur.ToString(ipFormat), vUnite).Trim(' ');
				}
			}
			else
			{
				// A null or unreadable value gives an empty string, never an exception.
				vResultat = string.Empty;
			}

			return vResultat;
		}


		/// <summary>
		/// Récupère le nom du type unique qui l'identifie à l'aide de l'attribut <see cref="GuidAttribute"/>.
		/// </summary>
		/// <param name="ipType">Type de l'objet demandé.</param>
		public static string RecupererIdType(Type ipType)
		{
			if (ipType != null)
			{
				// The type's GUID is the one from GuidAttribute when present, otherwise a
				// generated one. Its dashes become '_'.
				return "LPID" + Utilitaire.FiltrerChaineAlphaNumerique(ipType.GUID.ToString(), '_');
			}
			else
			{
				return string.Empty;
			}
		}

		/// <summary>
		/// Récupère le nom du type unique qui l'identifie à l'aide de l'attribut <see cref="GuidAttribute"/>.
		/// </summary>
		/// <param name="ipObject">Objet pour lequel obtenir l'identifiant de type.</param>
		public static string RecupererIdTypeObjet(object ipObject)
		{
			if (ipObject != null)
			{
				return RecupererIdType(ipObject.GetType());
			}
			else
			{
				return string.Empty;
			}
		}

		/// <summary>
		/// convertion des tables de type unidimensionanels valeurs séparées par un point virgule ou
		/// bidimensionnels valeurs avec comme séparateur une tabulation de ligne et un point
		/// virgule
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="ipTableau">tableau de valeur dont le 1er indice doit valoir 0</param>
		/// <param name="ipSeparateurLigne"></param>
		/// <param name="ipSeparateurValeur"></param>
		/// <returns>chaine de caractère correspondant au tableau multidimensionnel</returns>
		public static string ConvertirTableauEnChaine<T>(T[,] ipTableau, string ipSeparateurLigne = "|", string ipSeparateurValeur = ";")
		{
			string vSommeTousComposantsValeur = string.Empty;
			if (ipTableau != null)
			{
				int vIndiceMaxligne = ipTableau.GetUpperBound(0);
				int vIndiceMaxColonne = ipTableau.GetUpperBound(1);

				for (int vIndiceLigne = 0; vIndiceLigne <= vIndiceMaxligne; vIndiceLigne++)
				{
					for (int vIndiceColonne = 0; vIndiceColonne <= vIndiceMaxColonne; vIndiceColonne++)
					{
						// A null element throws here.
						vSommeTousComposantsValeur += ipTableau[vIndiceLigne, vIndiceColonne].ToString();
						if (vIndiceColonne != vIndiceMaxColonne)
						{
							vSommeTousComposantsValeur += ipSeparateurValeur;
						}
					}

					if (vIndiceLigne != vIndiceMaxligne)
					{
						vSommeTousComposantsValeur += ipSeparateurLigne;
					}
				}
			}

			return vSommeTousComposantsValeur;
		}

		/// <summary>
		/// convertion des tables de type multidimensionanels valeurs séparées par un point virgule
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="ipTableau">tableau de valeurs</param>
		/// <param name="ipSeparateurValeur"></param>
		/// <returns>chaine de caractère correspondant au tableau multidimensionnel</returns>
		public static string ConvertirTableauEnChaine<T>(T[] ipTableau, string ipSeparateurValeur = ";")
		{
			string vSommeTousComposantsValeur = string.Empty;
			if (ipTableau != null)
			{
				vSommeTousComposantsValeur = VersChaine(ipTableau, ipSeparateurValeur + "{0}", "{0}", false);
			}

			return vSommeTousComposantsValeur;
		}

		/// <summary>
		/// Convertit une chaine de caractère de tableau en tableau unidimensionnel
		/// valeurs séparée par un point virgule
		/// </summary>
		/// <param name="ipTexte">chaine de caractère à convertir]</param>
		/// <param name="ipSeparateurElement"></param>
		/// <returns></returns>
		public static double[] ConvertirChaineEnTableau1Dimension(string ipTexte, char ipSeparateurElement = ';')
		{
			double[] vTableau1Dimension = null;
			string[] vTableauStrTemp = null;

			// Each piece that cannot be converted, including an empty one, becomes 0.0.
			vTableauStrTemp = ipTexte.Split(ipSeparateurElement);
			vTableau1Dimension = new double[vTableauStrTemp.Length];
			for (int vIndex = 0; vIndex <= vTableauStrTemp.Length - 1; vIndex++)
			{
				vTableau1Dimension[vIndex] = Convertir(vTableauStrTemp[vIndex], 0.0);
			}

			return vTableau1Dimension;
		}

		/// <summary>
		/// Convertit une chaine de caractère de tableau en tableau multidimensionnel (2 dims)
		/// valeurs séparées par un point virgule et lignes séparées par un |
		/// </summary>
		/// <param name="ipTexte"></param>
		/// <param name="ipSeparateurLigne"></param>
		/// <param name="ipSeparateurElement"></param>
		/// <returns>chaine de caractère correspondant au tableau multidimensionnel</returns>
		public static double[,] ConvertirChaineEnTableau2Dimensions(string ipTexte, char ipSeparateurLigne = '|', char ipSeparateurElement = ';')
		{
			double[,] vTableau2Dimensions = null;
			string[] vTableauStrDim1 = null;

			vTableauStrDim1 = ipTexte.Split(ipSeparateurLigne);
			if (vTableauStrDim1.Length > 0)
			{
				// The column count comes from the first row. A later row with more values throws
				// IndexOutOfRangeException, and shorter rows leave zeros. Split never returns an
				// empty array, so the else branch below is not reached.
				vTableau2Dimensions = new double[vTableauStrDim1.Length, vTableauStrDim1[0].Split(ipSeparateurElement).Length];
				for (int vIndex1 = 0; vIndex1 <= vTableauStrDim1.Length - 1; vIndex1++)
				{
					string[] vTableauStrDim2 = null;
					vTableauStrDim2 = vTableauStrDim1[vIndex1].Split(ipSeparateurElement);
					for (int vIndex2 = 0; vIndex2 <= vTableauStrDim2.Length - 1; vIndex2++)
					{
						vTableau2Dimensions[vIndex1, vIndex2] = Convertir(vTableauStrDim2[vIndex2], 0.0);
					}
				}
			}
			else
			{
				vTableau2Dimensions = new double[1, 1];
			}

			return vTableau2Dimensions;
		}

		/// <summary>
		/// Recupere type mime d'un fichier
		/// </summary>
		/// <param name="ipCheminFichier">
		/// le chemin du fichier sous forme d'un chaine de caractere
		/// </param>
		/// <returns>les valeurs standards sont application/octet-stream</returns>
		public static string RecupererTypeMime(string ipCheminFichier)
		{
			return TypeMime.RecupererTypeMime(ipCheminFichier);
		}

		#region Regroupé Converstion des types carractéristique

		/// <summary>
		/// retourne la valeur d'un objet sous forme de chaine de caractère si l'objet n'est pas null
		/// sinon retourne string.Empty
		/// </summary>
		/// <param name="ipObjet">une variable de type System.Object</param>
		/// <returns>chaine de caractères de la valeur de ipObjet</returns>
		public static string VersChaine(object ipObjet)
		{
			string vResultat = string.Empty;
			if (ipObjet != null)
			{
				switch (ipObjet.GetType().ToString())
				{
					case "System.Single[]":
						{
							var vTableauSingle = (float[])ipObjet;
							int vLongueurTableau;
							vLongueurTableau = vTableauSingle.GetLength(0);

							vResultat = string.Empty;
							for (int vTableauSingleIndice = 0; vTableauSingleIndice < vLongueurTableau; vTableauSingleIndice++)
							{
								// Each float is followed by ";", including the last. The 2D case
								// also ends every row with "|".
								vResultat = vResultat + vTableauSingle[vTableauSingleIndice].ToString() + ";";
							}

							break;
						}

					case "System.Single[,]":
						{
							var vTableauSingle2 = (float[,])ipObjet;
							vResultat = string.Empty;
							for (int vIndiceLigne = 0; vIndiceLigne < vTableauSingle2.GetLength(0); vIndiceLigne++)
							{
								for (int vIndiceColonne = 0; vIndiceColonne < vTableauSingle2.GetLength(1); vIndiceColonne++)
								{
									vResultat = vResultat + vTableauSingle2[vIndiceLigne, vIndiceColonne] + ";";
								}

								vResultat += "|";
							}

							break;
						}

					case "System.Char[]":
						{
							// les caractères nuls sont remplacés par des espaces
							vResultat = new string((char[])ipObjet);
							vResultat = vResultat.Replace('\0', ' ');
							break;
						}

					default:
						vResultat = Convert.ToString(ipObjet);
						break;
				}
			}

			// Trailing spaces and NUL characters are removed from every result, including the
			// default Convert.ToString path.
			return vResultat.TrimEnd(new char[] { ' ', '\0' });
		}

		/// <summary>
		/// indique de recuperer l'extension d'un fichier
		/// </summary>
		/// <param name="ipNomFichier1"></param>
		/// <returns></returns>
		public static string RecupererExtensionFichier(string ipNomFichier1)
		{
			return System.IO.Path.GetExtension(ipNomFichier1);
		}

		/// <summary>
		/// ajout automatique d'un "\" à la chaine en paramètre si besoin
		/// </summary>
		/// <param name="ipValeur">chaine de caractère</param>
		/// <returns>la chaine ipValeur à laquelle est ajouté un "\"</returns>
		public static string AvecSlash(this string ipValeur)
		{
			if (ipValeur != null)
			{
				ipValeur = ipValeur.Trim(' ');
				if (ipValeur.Length == 0)
				{
					return ipValeur;
				}

				// Only a backslash counts; a path ending in "/" still gets one added.
				if (!ipValeur.EndsWith(@"\"))
				{
					return ipValeur + @"\";
				}
			}

			return ipValeur;
		}

		/// <summary>
		/// retourne une chaine de caractère où le caractère "\" est automatiquement enlevée à la chaine
		/// en paramètre si besoin
		/// </summary>
		/// <param name="ipValeur">chaine de caractère</param>
		/// <returns>la chaine ipValeur sans "\" à la fin</returns>
		public static string SansSlash(string ipValeur)
		{
			// A null value throws here. Only one trailing backslash is removed.
			if (ipValeur.EndsWith(@"\"))
			{
				return ipValeur.Substring(0, ipValeur.Length - 1);
			}

			return ipValeur;
		}

		#region conversion valeur decimale de pourcentage

		/// <summary>
		/// indique la valeur dev=cimal sous forme d'une chaine de caractère
		/// en utilisant le point comme séparateur de partie décimale
		/// </summary>
		/// <param name="ipValeur1">valeur sous forme decimal</param>
		/// <returns>valeur sous forme de chaine de caractère avec le point comme valeur de séparateur </returns>
		public static string ValeurDecimalAvecPoint(double ipValeur1)
		{
			// ToString uses the current culture, and only ',' is changed into '.'.
			return ipValeur1.ToString().Replace(',', '.');
		}

		/// <summary>
		/// retourne la valeur d'un twips en point
		/// </summary>
		/// <param name="ipValeur1">valeur en Twips</param>
		/// <returns>valeur en Point</returns>
		public static double TwipsVersPoint(int ipValeur1)
		{
			// One point is 20 twips, so 30 twips gives 1.5 points.
			return ipValeur1 / 20d;
		}

		/// <summary>
		/// rétourne une chaine de caractère désignant la valeur d'un Twips en point
		/// </summary>
		/// <param name="Valeur1">valeur d'un Twips</param>
		/// <returns>valeur d'un point sous forme de chaine de caractère
		///  avec le point comme unité décimale</returns>
		public static string ChaineTwipsVersPoint(int Valeur1)
		{
			return ValeurDecimalAvecPoint(TwipsVersPoint(Valeur1));
		}

		#endregion conversion valeur decimale de pourcentage

		#region Conversion Color et code Argb avec les classes Color

		/// <summary>
		/// Converti une couleur en la valeur correspondante telle qu'attendue par
		/// les fonctions de CSS et XML/XSLT
		/// </summary>
		/// <remarks>pour les composants Transparent non encore pris en charge</remarks>
		/// <param name="ipCouleur">Couleur système</param>
		/// <returns>Chaine de caractère de la couleur en 3 composantes avec rgb(r,v,b)</returns>
		public static string CouleurVersChaine(Color ipCouleur)
		{
			return string.Format("rgb({0},{1},{2})", ipCouleur.R, ipCouleur.G, ipCouleur.B);
		}

		/// <summary>
		/// Converti une couleur de 4 composantes en la valeur correspondant telle qu'attendue par
		/// les fonctions de CSS et XML/XSLT
		/// </summary>
		/// <param name="ipCouleur">Couleur système</param>
		/// <returns>Chaine de caractère de la couleur en 4 composantes</returns>
		public static string CouleurArgbVersChaine(Color ipCouleur)
		{
			// The alpha is written first here, while CSS rgba() expects it last and between 0 and
			// 1, so this text is not a CSS rgba value as written.
			return string.Format("rgba({0},{1},{2},{3})", ipCouleur.A, ipCouleur.R, ipCouleur.G, ipCouleur.B);
		}

		/// <summary>
		/// Converti une chaîne en valeur de couleur prenant en charge
		/// les noms de couleurs compris par Microsoft (White, Red,…) ainsi que
		/// les composantes avec soit #aarrvvbb soit #rrvvbb soit r;v;b
		/// </summary>
		/// <param name="ipValeur1">Chaîne de couleur</param>
		/// <returns>Couleur système</returns>
		public static Color ChaineVersCouleur(string ipValeur1)
		{
			Color vCouleurResultat;
			// "#aarrvvbb" is read with the alpha first. Example: "#80FF0000" gives red at alpha
			// 128.
			if (ipValeur1.Length == 9 && ipValeur1.StartsWith("#"))
			{
				// Format ARGB standard (#aarrvvbb)
				int vComposanteAlpha = Convert.ToInt32(ipValeur1.Substring(1, 2), 16);
				int vComposanteRouge = Convert.ToInt32(ipValeur1.Substring(3, 2), 16);
				int vComposanteVert = Convert.ToInt32(ipValeur1.Substring(5, 2), 16);
				int vComposanteBleu = Convert.ToInt32(ipValeur1.Substring(7, 2), 16);

				vCouleurResultat = Color.FromArgb(vComposanteAlpha,vComposanteRouge, vComposanteVert, vComposanteBleu);
			}
			else
			if (ipValeur1.Length == 7 && ipValeur1.StartsWith("#"))
			{
				// Format RGB standard (#rrvvbb)
				int vComposanteRouge = Convert.ToInt32(ipValeur1.Substring(1, 2), 16);
				int vComposanteVert = Convert.ToInt32(ipValeur1.Substring(3, 2), 16);
				int vComposanteBleu = Convert.ToInt32(ipValeur1.Substring(5, 2), 16);

				vCouleurResultat = Color.FromArgb(vComposanteRouge, vComposanteVert, vComposanteBleu);
			}
			else
			{
				// Format par nom ou "r;v;b"
				string[] vComposantes = ipValeur1.Split(new char[] { ';' });
				if (vComposantes.Length == 3)
				{
					// "r;v;b" takes decimal components. Color.FromArgb throws for any one outside
					// 0 to 255.
					vCouleurResultat = Color.FromArgb(Convert.ToInt32(vComposantes[0]), Convert.ToInt32(vComposantes[1]), Convert.ToInt32(vComposantes[2]));
				}
				else
				{
					// A name that is not a known colour gives Fuchsia instead of an exception, so
					// a typo shows up clearly on screen.
					vCouleurResultat = Color.FromName(ipValeur1);
					if (!vCouleurResultat.IsKnownColor)
					{
						vCouleurResultat = Color.Fuchsia;   //couleur de repli pour un nom inconnu
					}
				}
			}
			return vCouleurResultat;
		}
		#endregion

		/// <summary>
		/// formatte une chaine de caractère pour qu'elle soit un nom de fichier valide
		/// </summary>
		/// <remarks>pour simpification les caractères ':', ''', '/', '\' sont compris et rempmacées par ipCaractereRemplacement</remarks>
		/// <param name="ipNomFichier1">nom de fichier sans l'extension</param>
		/// <param name="ipCaractereRemplacement">caractère de remplacement idealement un caractère "_"</param>
		/// <returns>nom de fichier corrigé pour que ce soit un nom de fichier valide</returns>
		public static string FiltrerNomFichier(string ipNomFichier1, char ipCaractereRemplacement)
		{
			if (ipNomFichier1 != null)
			{
				// Every invalid character is replaced, so the first search only avoids the loop
				// when the name is already valid.
				char[] vFichCharInvalide = Path.GetInvalidFileNameChars();
				int vPositionTrouve = ipNomFichier1.IndexOfAny(vFichCharInvalide);
				if (vPositionTrouve != -1)
				{
					for (int vIndex = 0; vIndex < vFichCharInvalide.Length; vIndex++)
					{
						ipNomFichier1 = ipNomFichier1.Replace(vFichCharInvalide[vIndex], ipCaractereRemplacement);
					}
				}
			}

			return ipNomFichier1;
		}

		/// <summary>
		/// enlève d'un fichier les attributs indiqués (systeme, caché, lecture seule, archive...)
		/// </summary>
		/// <param name="ipNomFichier">chaine de caractère désignant un fichier</param>
		/// <param name="ipFileAttributesAEnlever">
		///	les attributs devant etre enlevé pour permette la suppression si necessaire
		/// </param>
		public static void EnleverAttributFichier(string ipNomFichier, FileAttributes ipFileAttributesAEnlever)
		{
			FileAttributes vAttributsFichier = File.GetAttributes(ipNomFichier);
			// -1 - x is the bitwise complement of x. For ReadOnly (1) it gives -2, which is
			// ...11111110, so the AND clears only that bit and keeps every other attribute.
			int vAInverser = -1 - (int)ipFileAttributesAEnlever;
			// The attributes are written back only when at least one of the requested bits is set,
			// so a file without them is never touched.
			if ((vAttributsFichier & ipFileAttributesAEnlever) != 0)
			{
				vAttributsFichier = (FileAttributes)((int)vAttributsFichier & vAInverser);
				File.SetAttributes(ipNomFichier, vAttributsFichier);
			}
		}

		public static string FiltrerChaineAlphaNumerique(string ipChaine1, char ipCaractereRemplacement)
		{
			string vResultat = Regex.Replace(ipChaine1, "(é|è|ê|ë)", "e");
			vResultat = Regex.Replace(vResultat, "(ô|ö)", "o");
			vResultat = Regex.Replace(vResultat, "(ç|ç|ç)", "c");
			vResultat = Regex.Replace(vResultat, "(à|â|ä)", "a");
			vResultat = Regex.Replace(vResultat, "(ù|ü|û)", "u");
			vResultat = Regex.Replace(vResultat, "[^a-zA-Z0-9]", ipCaractereRemplacement.ToString());  //les lettres non standards ne sont pas bien supportés
			// The pattern is the replacement character, "/", then the character again. After the
			// previous step no "/" remains, so this step does not change the result.
			vResultat = Regex.Replace(vResultat, ipCaractereRemplacement.ToString() + "/" + ipCaractereRemplacement.ToString(), ipCaractereRemplacement.ToString());
			return vResultat;
		}

		public static bool CommenceParChiffre(string ipChaine1)
		{
			return Regex.IsMatch(ipChaine1, "^[0-9].*");
		}

		public static string FiltrerNomBalise(string ipValeur)
		{
			string vResultat = ipValeur;   // on ne peut pas assigner directement une caractère dans une chaine
			vResultat = vResultat.Replace('à', 'a');
			vResultat = vResultat.Replace('é', 'e');
			vResultat = vResultat.Replace('è', 'e');
			vResultat = vResultat.Replace('²', '2');
			vResultat = vResultat.Replace('ï', 'i');
			vResultat = vResultat.Replace(' ', '_');
			vResultat = vResultat.Replace('(', '_');

			vResultat = Utilitaire.FiltrerChaineAlphaNumerique(vResultat, '_');

			// A leading digit or "_" gets a "c" prefix.
			if (CommenceParChiffre(vResultat) || vResultat.StartsWith("_"))
			{
				vResultat = "c" + vResultat;
			}

			// Trailing "_" are removed after the prefix is added, so "(x)" becomes "c_x".
			while (vResultat.EndsWith("_"))
			{
				vResultat = vResultat.Substring(0, vResultat.Length - 1);
			}

			return vResultat;
		}

		#endregion

		/// <summary>
		/// met à jour un attribut d'un controle en écoutant les évènements associé au membre
		/// </summary>
		/// <param name="iopObjetApp">controle dont la valeur est à mettre à jour</param>
		/// <param name="ipNomPropriete">nom du membre associé à la propriété</param>
		/// <param name="ipValeur">nouvelle valeur à associé à la propriété</param>
		/// <param name="ipResourceManager1">
		///	resource utilisée pour l'obtention de valeur
		/// </param>
		/// <remarks>si le dernier argument est null(valeur par défaut), aucun recherche des ressources</remarks>
		public static void AssignerPropriete(object iopObjetApp, string ipNomPropriete, string ipValeur, ResourceManager ipResourceManager1)
		{
			PropertyInfo monPropertyInfo = iopObjetApp.GetType().GetProperty(ipNomPropriete);
			if (monPropertyInfo != null)
			{
				Type vTypePropriete = monPropertyInfo.PropertyType;
				// With true passed here, an empty or blank string sets the property to null.
				object vValeurSouhaitee = ParseValeurChaine(vTypePropriete, ipValeur, ipResourceManager1, true);
				object vValeurActuelle = monPropertyInfo.GetValue(iopObjetApp, null);
				// The setter is called only when the value actually changes, so needless change
				// events are not raised. Both sides are compared with Equals after parsing.
				if ((vValeurActuelle != null && !vValeurActuelle.Equals(vValeurSouhaitee)) || (vValeurActuelle == null && vValeurSouhaitee != null))
				{
					// la valeur a actualisé est différente sinon ne pas actualiser les affichages à grand coup de événements graphiques...
					monPropertyInfo.SetValue(iopObjetApp, vValeurSouhaitee, null);
				}
			}
			else
			{
				Loggeur.NotifierErr("l'attribut[" + ipNomPropriete + "] demandé n'exise pas");
			}
		}

		#region Conversion, saisie et typage

		public static object ParseValeurChaine(Type ipTypeDemande, string ipValeur, ResourceManager ipResourceManager1, bool ipRetourneNullSiChaineVide)
		{
			object vResultat = null;

			// Every enum type is collapsed to Enum here, whose case parses into vTypeEnum.
			Type vTypeEnum = ipTypeDemande;
			if (ipTypeDemande.IsSubclassOf(typeof(Enum)))
			{
				ipTypeDemande = typeof(Enum);
			}

			if (ipTypeDemande.Equals(typeof(Color?)))
			{
				ipTypeDemande = typeof(Color);
			}

			// The value is trimmed only for this test; the other branches get the untrimmed text.
			// A null ipValeur throws here before the bool branch's null check can run.
			if (ipRetourneNullSiChaineVide && ipValeur.Trim().Length == 0)
			{
				return null;
			}

			switch (ipTypeDemande.FullName)
			{
				// Type.FullName is never "int", "long", "float" or "bool", so those labels never
				// match. The System.* names carry the conversion. Int16 is boxed as an int.
				case "int":
				case "System.Int32":
				case "System.Int16":
					int vValeurInt = 0;
					// A failed parse leaves 0 rather than throwing, and the same holds for long
					// and float.
					int.TryParse(ipValeur, out vValeurInt);
					vResultat = vValeurInt;
					break;

				case "long":
				case "System.Int64":
					long vValeurLong = 0;
					long.TryParse(ipValeur, out vValeurLong);
					vResultat = vValeurLong;
					break;

				case "float":
				case "System.Single":
					float vValeurSingle = 0;
					// The float parse is tried with the culture as given, then with '.' swapped
					// for ',', then ',' for '.'. Whichever succeeds first wins, and 0 is kept if
					// all three fail.
					if (!float.TryParse(ipValeur, out vValeurSingle))
					{
						if (!float.TryParse(ipValeur.Replace('.', ','), out vValeurSingle))
						{
							float.TryParse(ipValeur.Replace(',', '.'), out vValeurSingle);
						}
					}

					vResultat = vValeurSingle;
					break;

				case "bool":
				case "System.Boolean":
					bool vValeurBool = ipValeur != null && (ipValeur == "1" || ipValeur.Equals("True", StringComparison.InvariantCultureIgnoreCase) || ipValeur.Equals("Vrai", StringComparison.InvariantCultureIgnoreCase) || ipValeur.Equals("Yes", StringComparison.InvariantCultureIgnoreCase));
					vResultat = vValeurBool;
					break;

				case "System.String":
					vResultat = ipValeur;
					break;

				case "System.Enum":
					vResultat = Enum.Parse(vTypeEnum, ipValeur, true);
					break;

				case "System.Drawing.Color":
					Color vColor = ChaineVersCouleur(ipValeur);
					vResultat = vColor;
					break;

				case "System.Drawing.Image":
					string vSource = ipValeur;
					Image vImage;
					if (vSource.StartsWith("Image:"))
					{
						vImage = (Image)ipResourceManager1.GetObject(vSource.Substring(6));
					}
					else
					{
						vImage = Image.FromFile(vSource);
					}

					vResultat = vImage;
					break;

				case "System.DateTime":
					vResultat = Convert.ToDateTime(ipValeur);
					break;

				case "System.Drawing.Rectangle":
					string[] vTableauTaille = ipValeur.Split(new char[] { ';' });
					Type[] vTableauTypeValeurs = new Type[] { typeof(int), typeof(int), typeof(int), typeof(int) };
					ConstructorInfo vMonRectanleConstructeur = ipTypeDemande.GetConstructor(vTableauTypeValeurs);
					// The text must hold at least four ';'-separated integers: x;y;width;height.
					var vTableauValeur = new object[] { Convert.ToInt32(vTableauTaille[0]), Convert.ToInt32(vTableauTaille[1]), Convert.ToInt32(vTableauTaille[2]), Convert.ToInt32(vTableauTaille[3]) };
					vResultat = vMonRectanleConstructeur.Invoke(vTableauValeur);
					break;

				case "System.Drawing.Font":
					Type vTypeRetenu = ipTypeDemande.Assembly.GetType("System.Drawing.SystemFonts");
					// The text is taken as the name of a static property on
					// System.Drawing.SystemFonts, for example "DefaultFont". An unknown name gives
					// a null property and then an exception.
					vResultat = vTypeRetenu.GetProperty(ipValeur).GetValue(null, null);
					break;

				default:
					Loggeur.Notifier("Type de définition d'attribut non pris en charge:" + ipTypeDemande.FullName);
					throw new Exception("Type de définition d'attribut non pris en charge:" + ipTypeDemande.FullName);
			}

			return vResultat;
		}

		#endregion Conversion, saisie et typage

		#region Copie de fichier avec substitution

		/// <summary>
		/// Copie un fichier avec réécriture complet du contenu
		/// en substituant les sections données par la collection
		/// passée en paramètre
		/// </summary>
		/// <param name="ipNomFichierSource1">Nom du fichier à copier</param>
		/// <param name="ipNomFichierDest1">Nom du fichier de sortie, remplacera
		/// le fichier s'il existe déjà</param>
		/// <param name="ipDictionnaire1">Les chaînes de substitution</param>
		public static void CopierFichierAvecSubstitution(string ipNomFichierSource1, string ipNomFichierDest1, Dictionary<string, string> ipDictionnaire1)
		{
			string txtEntree = File.ReadAllText(ipNomFichierSource1);
			foreach (string vChaineASubstituer in ipDictionnaire1.Keys)
			{
				txtEntree = txtEntree.Replace(vChaineASubstituer, ipDictionnaire1[vChaineASubstituer]);
			}
			// The output is always written in UTF-8 whatever the source encoding. Keys are applied
			// in dictionary order, so a later key can match text produced by an earlier
			// replacement.
			File.WriteAllText(ipNomFichierDest1, txtEntree, Encoding.UTF8);
		}

		#endregion Copie de fichier avec substitution

		public static string RecupererInfoXElement(XElement ipXElement1)
		{
			if (ipXElement1 == null)
			{
				return string.Empty;
			}
			string vRetour = ipXElement1.ToString();
			if (vRetour.Length >= 800)
			{
				// Past 800 characters only the start tag, its attributes and a child count are
				// kept, so log output stays short.
				vRetour = "<" + ipXElement1.Name;   // élément trop long, on ne garde que la balise et ses attributs

				foreach (XAttribute vAtt1 in ipXElement1.Attributes())
				{
					vRetour += string.Format(" {0}=\"{1}\"", vAtt1.Name, vAtt1.Value);
				}

				int vNbElem = ipXElement1.Elements().Count();

				if (vNbElem == 0)
				{
					vRetour += " />";
				}
				else
				{
					vRetour += string.Format("> {0} éléments dans </{1}>", vNbElem, ipXElement1.Name);
				}
			}

			// The leading "/" marks an element that has a parent.
			if (ipXElement1.Parent != null)
			{
				vRetour = "/" + vRetour;  // pour designé l'appartenance à un XElement
			}

			return vRetour;
		}

		/// <summary>
		/// retourne la valeur d'un attribut si l'attribut existe sinon la valeur par défaut en paramètre
		/// </summary>
		/// <param name="ipXElement1">objet xElement</param>
		/// <param name="ipNomAttribut">nom de l'attribut à rechercher</param>
		/// <param name="ipValeurDefaut">valeur par défaut</param>
		/// <returns>valeur de l'attribut ou valeu par défaut</returns>
		public static string LireAttribut(XElement ipXElement1, string ipNomAttribut, string ipValeurDefaut)
		{
			XAttribute vAttributRecherche = ipXElement1.Attribute(ipNomAttribut);
			if (vAttributRecherche != null)
			{
				return vAttributRecherche.Value;
			}
			else
			{
				return ipValeurDefaut;
			}
		}

		/// <summary>
		/// retourne la valeur d'un attribut si l'attribut existe sinon la valeur par défaut en paramètre
		/// </summary>
		/// <typeparam name="T">
		/// contraint à des types gérés si passé en generic
		/// </typeparam>
		/// <param name="ipXElement1">objet xElement</param>
		/// <param name="ipNomAttribut">nom de l'attribut à rechercher</param>
		/// <param name="ipValeurDefaut">valeur par défaut</param>
		/// <returns>valeur de l'attribut ou valeu par défaut</returns>
		public static T LireAttribut<T>(XElement ipXElement1, string ipNomAttribut, T ipValeurDefaut)
		{
			XAttribute vAttributRecherche = ipXElement1.Attribute(ipNomAttribut);
			if (vAttributRecherche != null)
			{
				string vValeurAttribut = vAttributRecherche.Value;
				return Convertir<T>(vValeurAttribut, ipValeurDefaut);
			}
			else
			{
				return ipValeurDefaut;
			}
		}

		/// <summary>
		/// retourner une sous chaine interne entre 2 chaine de caractère
		/// si elle existe sinon retournera null
		/// </summary>
		/// <param name="ipChainePrincipale1">chaine de caractères principale</param>
		/// <param name="ipChaine1">
		/// chaine de caractères utilisée comme frontière avec la position de premier occurence à gauche
		/// </param>
		/// <param name="ipChaine2">
		/// chaine de caractères utilisée comme frontière avec la position de premier occurence à droite
		/// </param>
		/// <returns></returns>
		public static string ChaineEntre(string ipChainePrincipale1, string ipChaine1, string ipChaine2)
		{
			//lire entre les chaines parametres
			int vPos1, vPos2;
			string vLuEntre = null;
			vPos1 = ipChainePrincipale1.IndexOf(ipChaine1);
			if (vPos1 >= 0)
			{
				vPos2 = ipChainePrincipale1.LastIndexOf(ipChaine2);
				// null is returned when either boundary is missing or the closing one does not
				// come after the end of the opening one.
				if (vPos2 >= vPos1 + ipChaine1.Length)
				{
					// The text starts after the whole opening boundary. The end uses the last
					// occurrence of ipChaine2, so "a[b]c]" between "[" and "]" gives "b]c".
					vLuEntre = ipChainePrincipale1.Substring(vPos1 + ipChaine1.Length, vPos2 - vPos1 - ipChaine1.Length);
				}
			}

			return vLuEntre;
		}

		/// <summary>
		/// indique si la chaine de caractère ipString1 est null ou vide
		/// </summary>
		/// <param name="ipString1">chaine de caractères</param>
		/// <returns> true si la chaine est null ou vide</returns>
		public static bool EstNullOuVide(string ipString1)
		{
			if (ipString1 != null)
			{
				// Only spaces count as blank; a tab or line break makes the string non-empty.
				return ipString1.Trim(new char[] { ' ' }).Length == 0;
			}
			else
			{
				return true;
			}
		}

		/// <summary>
		/// Ajoute 2 images pour obtenir la addition des 2 images
		/// </summary>
		/// <param name="ipImage1">Image de la couche de base</param>
		/// <param name="ipImage2">Image de la couche de rajout</param>
		/// <returns>Résultat de l'ajout du deuxième Image sur le premier</returns>
		public static Image AdditionnerImage(Image ipImage1, Image ipImage2)
		{
			if (ipImage2 == null)
			{
				// With no overlay, the base image is returned itself and not a copy. With no base,
				// the result is null.
				return ipImage1;
			}
			else
			{
				if (ipImage1 == null)
				{
					return null;
				}
				else
				{
					Graphics g;
					Image newimage;
					newimage = (Image)ipImage1.Clone();
					g = Graphics.FromImage(newimage);
					// The overlay is stretched to the base image's size before it is drawn.
					g.DrawImage(ipImage2, 0, 0, ipImage1.Width, ipImage1.Height);
					g.Dispose();
					return newimage;
				}
			}
		}

		/// <summary>
		/// retourne une chaine designant le résultat du calcul md5 ou autre hash de la chaine passée en paramètre
		/// </summary>
		/// <param name="ipChaine1">chaine à analyser</param>
		/// <param name="ipAlgo1">algo md5 ou autre</param>
		/// <returns></returns>
		public static string GenererHachage(string ipChaine1, HashAlgorithm ipAlgo1)
		{
			byte[] vListeByte = Encoding.UTF8.GetBytes(ipChaine1);
			byte[] bHash = ipAlgo1.ComputeHash(vListeByte);
			var vResultat = new StringBuilder();
			for (int i = 0; i < bHash.Length; i++)
			{
				// pour des nombres de 0 à 255 sur 2 chiffres minimum en hexadécimal
				vResultat.Append(bHash[i].ToString("x2"));
			}
			return vResultat.ToString();
		}

		/// <summary>
		/// indique si un chemin de fichier est disposé sur un lecteur local
		/// de facon bidouillé alors que le répertoire peut etre accessible par des moyens protocolaire
		/// car les lecteurs réseaux n'arrivent pas directement dans la hiearchie des lecteurs
		/// </summary>
		/// <param name="ipCheminFichier1">fichier à valider</param>
		/// <returns>
		///	true : les fichiers du chemin sont situés sur des lecteurs locaux sans prendre en compte les fichiers de réseau local
		/// false: pas un lecteur local et plus une chemin local ou un chemin logique qui ne gere plus des fichiers avec leur chemin physique
		/// </returns>
		public static bool EstCheminLocal(string ipCheminFichier1)
		{
			bool vRetour;
			// GetFullPath resolves relative paths against the current directory, so the result
			// depends on it.
			string vRacine = Path.GetPathRoot(Path.GetFullPath(ipCheminFichier1));
			// A root starting with "\" is a UNC share and is treated as not local. Only Fixed
			// drives count as local, so removable and mapped network drives return false.
			if (!vRacine.StartsWith(@"\"))
			{
				DriveInfo vLecteur = new DriveInfo(vRacine);
				vRetour = (vLecteur.DriveType == DriveType.Fixed);   // un fixedDrive represente un disque dur physique dans la machine
			}
			else
			{
				vRetour = false;
			}

			return vRetour;
		}

		public enum EnumBusProcesseur : int
		{
			Proc32Bits,
			Proc64Bits
		}

		/// <summary>
		/// Hash d'un chemin à l'aide de l'algorithme MD5
		/// </summary>
		/// <param name="ipNomChemin1"></param>
		/// <returns></returns>
		public static string HacherCheminComplet(string ipNomChemin1)
		{
			// The path is lowercased first so that two paths that differ only in case give the
			// same hash.
			using (MD5 md5 = MD5.Create())
			{
				return Utilitaire.GenererHachage(ipNomChemin1.ToLower(), md5);
			}
		}

		public static string[] ExtraireArguments(string ipLigneCommande)
		{
			// Diviser la ligne de commande en fonction des espaces, mais ignorer les espaces entre guillemets
			char[] vChars = ipLigneCommande.Trim().ToCharArray();
			StringBuilder sb = new StringBuilder();
			bool bFlagDansChaineEntreGuillemet = false;
			bool bFlagChaineDejaCommencee = false; // évite de retourner une chaîne vide au cas où 2 guillemets seraient juxtaposés

			for (int i = 0; i < vChars.Length; i++)
			{
				char c = vChars[i];
				// 34 is '"' and 32 is a space. Arguments are gathered into one buffer separated by
				// '\n', then split at the end, so an argument that itself holds '\n' would be
				// split in two.
				if (c == 34)
				{
					//C'est un guillemet
					if (bFlagDansChaineEntreGuillemet)
					{
						//Si c'est la fin d'une chaîne de caractère, on retourne la chaîne actuelle
						if (bFlagChaineDejaCommencee)
						{
							// Ending a quoted section that followed a previous argument starts a
							// new entry. This separator is only added once content has already
							// begun.
							sb.Append('\n');
						}
					}
					bFlagDansChaineEntreGuillemet = !bFlagDansChaineEntreGuillemet; //inverse le Flag
													   //Si vraiment on était dans une chaîne, on autorise une nouvelle chaîne à démarrer
					if (bFlagDansChaineEntreGuillemet && sb.Length > 0)
					{
						bFlagChaineDejaCommencee = true;
					}
				}
				else
				{
					if (!bFlagDansChaineEntreGuillemet && c == 32)
					{
						// On a trouvé un nouvel élément, on autorise une nouvelle chaîne à démarrer
						bFlagChaineDejaCommencee = true;
					}
					else
					{
						//Si le Flag indique qu'il faut autoriser une nouvelle chaîne, on arrête la chaîne actuelle
						if (bFlagChaineDejaCommencee)
						{
							// The first character after a separator space closes the previous
							// argument. Runs of spaces therefore give no empty entries.
							sb.Append('\n');
						}
						sb.Append(c);
						bFlagChaineDejaCommencee = false;
					}
				}
			}

			// An empty command line gives an array with one empty string, not an empty array.
			return sb.ToString().Split('\n');
		}

		public static Image RedimensionnerImageParTailleMax(Image ipImage, int ipLargeurMax, int ipHauteurMax)
		{
			if (ipImage != null)
			{
				//le ratio initial pour garder le meme ratio hauteur/largeur
				double ratio = ((double)ipImage.Height / (double)ipImage.Width);
				int newWidth = ipLargeurMax;
				// The height is computed first from the maximum width. If it goes over the maximum
				// height, the width is recomputed from the height. Example: 800×600 into 200×100
				// gives 200×150, then height 100 and width 133.
				int newHeight = (int)(ipLargeurMax * ratio);
				if (newHeight > ipHauteurMax)
				{
					//la hauteur est toujours trop grande maintenant, redimensionne à partir de la hauteur
					newHeight = ipHauteurMax;
					newWidth = (int)(newHeight / ratio);
				}
				// A very wide or tall ratio can truncate a dimension to 0. null is returned then,
				// because Bitmap cannot be built with a zero size.
				if (newHeight > 0 && newWidth > 0)
				{
					Bitmap newImage = new Bitmap(newWidth, newHeight);
					using (var graphics = Graphics.FromImage(newImage))
					{
						graphics.SmoothingMode = SmoothingMode.HighQuality;
						graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
						graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
						graphics.DrawImage(ipImage, new Rectangle(0, 0, newWidth, newHeight));
					}
					return newImage;
				}
				else
				{
					return null;
				}

			}
			else
			{
				return null;
			}
		}

		public enum EnumMethodeDeterminationRedimensionnement : int
		{
			// respecter le ratio en paramètre
			DimensionMax,
			// respecter ratio en paramètre mais la largeur impose la dimension neutralisant celle en hauteur si présente
			LargeurFixeImposee,
			// respecter ratio en paramètre mais la hauteur impose la dimension neutralisant celle en largeur si présente
			HauteurFixeImposee,
			// ne pas essayer de respecter le ratio largeur paramètre et hauteur paramètre a les 2 valeurs doivent etre imposées
			LargeurEtHauteurFixeImposee

		}

		/// <summary>
		/// retourner la taille nécessaire d'un item ayant obligatoirement une dimensionImage
		/// pour respecter un dimension maxi en respectant les proportions
		/// </summary>
		/// <param name="ipMethodeRedimensionnement">comportement à appliquer</param>
		/// <param name="ipDimensionSource">fixe le format d'image hauteurxlargeur</param>
		/// <param name="ipLargeurMax">taille maximal forcé possible créant le comportement</param>
		/// <param name="ipHauteurMax">taille maximal forcé possible créant le comportement</param>
		/// <returns>taille retournée</returns>
		public static Size DeterminerTailleRedimensionnement(EnumMethodeDeterminationRedimensionnement ipMethodeRedimensionnement, Size ipDimensionSource, int? ipLargeurMax, int? ipHauteurMax)
		{
			Size vDimensionResultante;

			// si une des dimension de l'image dépasse la taille maxi, on redimensionne
			if (ipLargeurMax.HasValue && (!ipHauteurMax.HasValue || ipMethodeRedimensionnement == EnumMethodeDeterminationRedimensionnement.LargeurFixeImposee))
			{
				if ((ipDimensionSource.Width > ipLargeurMax.Value) || (ipMethodeRedimensionnement == EnumMethodeDeterminationRedimensionnement.LargeurFixeImposee))
				{
					vDimensionResultante = new Size(ipLargeurMax.Value, ipDimensionSource.Height * ipLargeurMax.Value / ipDimensionSource.Width);
				}
				else
				{
					vDimensionResultante = ipDimensionSource;
				}
			}
			else if (ipHauteurMax.HasValue && (!ipLargeurMax.HasValue || ipMethodeRedimensionnement == EnumMethodeDeterminationRedimensionnement.HauteurFixeImposee))
			{
				if ((ipDimensionSource.Height > ipHauteurMax.Value) || (ipMethodeRedimensionnement == EnumMethodeDeterminationRedimensionnement.HauteurFixeImposee))
				{
					vDimensionResultante = new Size(ipDimensionSource.Width * ipHauteurMax.Value / ipDimensionSource.Height, ipHauteurMax.Value);
				}
				else
				{
					vDimensionResultante = ipDimensionSource;
				}
			}
			else if (ipHauteurMax.HasValue && ipLargeurMax.HasValue)
			{
				if (ipMethodeRedimensionnement == EnumMethodeDeterminationRedimensionnement.LargeurEtHauteurFixeImposee)
				{   // les 2 valeurs fixées sont forcément respcctée
					vDimensionResultante = new Size(ipLargeurMax.Value, ipHauteurMax.Value);
				}
				else if (ipDimensionSource.Width > ipLargeurMax.Value)
				{
					vDimensionResultante = new Size(ipLargeurMax.Value, ipDimensionSource.Height * ipLargeurMax.Value / ipDimensionSource.Width);
				}
				else if (ipDimensionSource.Height > ipHauteurMax.Value)
				{
					vDimensionResultante = new Size(ipDimensionSource.Width * ipHauteurMax.Value / ipDimensionSource.Height, ipHauteurMax.Value);
				}
				else
				{
					vDimensionResultante = ipDimensionSource;
				}

				// si l'arrondi de division pousse à dépasser la valeur imposée on rétrécit d'un pixel de largeur
				while (vDimensionResultante.Width > ipLargeurMax && ipLargeurMax != null || vDimensionResultante.Height > ipHauteurMax && ipHauteurMax != null)
				{   // baisse la largeur et la hauteur correspondantes
					// Each pass removes one pixel of width and recomputes the height from the
					// source ratio with integer division, until both limits are met. The loop is
					// reached only when both maxima are set.
					vDimensionResultante = new Size(vDimensionResultante.Width - 1, ipDimensionSource.Height * (vDimensionResultante.Width - 1) / ipDimensionSource.Width);
					// When the width or height reaches 0 there is no size that keeps the ratio.
					// Size.Empty is returned and an error is logged rather than looping on.
					if (vDimensionResultante.Width <= 0 || vDimensionResultante.Height <= 0)  // la division est à 0 alors que la largeur non nulle n'est pas une solution pour respecter le ratio
					{
						// redimension non possible
						Loggeur.NotifierErr("redimentionnement impossible dans les proportions de départ");
						vDimensionResultante = Size.Empty;
						break;
					}
				}
			}
			else
			{
				vDimensionResultante = ipDimensionSource;
			}

			return vDimensionResultante;
		}

		#region méthodes de progamation avec interface

		/// <summary>
		/// retourne la valeur true si toutes les valeurs indiquées sont non nulles et non vides
		/// </summary>
		/// <param name="listeValeur">liste de valeurs</param>
		/// <returns>si toutes les valeurs sont renseignées</returns>
		public static bool VerifierPresenceTouteValeur(IEnumerable<object> listeValeur)
		{
			bool vToutesValeursPresentes = true;
			foreach (object vValeur in listeValeur)
			{
				// An element counts as present only when it is non-null and its ToString is not
				// empty. The first failure stops the loop.
				vToutesValeursPresentes = vToutesValeursPresentes && vValeur != null && vValeur.ToString().Length > 0;
				if (!vToutesValeursPresentes)
				{
					break;
				}
			}

			return vToutesValeursPresentes;
		}

		#endregion méthodes de progamation avec interface

		/// <summary>
		/// retourner le statut de version d'un fichier systeme
		/// </summary>
		/// <param name="ipCheminFichier">chemin du fichier</param>
		/// <param name="ipVersionTest">la version à tester</param>
		/// <returns></returns>
		public static EnumStatutVersionFichier TesterVersionFichier(string ipCheminFichier, string ipVersionTest)
		{
			EnumStatutVersionFichier vRetour;

			try
			{
				if (File.Exists(ipCheminFichier))
				{
					FileVersionInfo vInfoVersion = FileVersionInfo.GetVersionInfo(ipCheminFichier);
					if (vInfoVersion != null)
					{
						// new Version throws on FileVersion strings that are not purely numeric,
						// for example "1.0 (build)". A null FileVersion also throws, and the catch
						// reports Indeterminable.
						Version newversion = new Version(vInfoVersion.FileVersion);
						if (newversion >= new Version(ipVersionTest))
						{
							vRetour = EnumStatutVersionFichier.Ok;
						}
						else
						{
							vRetour = EnumStatutVersionFichier.PasAJour;
						}
					}
					else
					{
						vRetour = EnumStatutVersionFichier.Indeterminable;
					}
				}
				else
				{
					vRetour = EnumStatutVersionFichier.FichierInexistant;
				}
			}
			catch (Exception vEx)
			{
				Loggeur.NotifierErr(vEx);
				vRetour = EnumStatutVersionFichier.Indeterminable;
			}

			return vRetour;
		}

		public enum EnumStatutVersionFichier : int
		{
			Ok,
			FichierInexistant,
			Indeterminable,
			PasAJour
		}

		/// <summary>
		/// Méthode pour obtenir l'intitulé adéquate en fonction du numérique / nombre indiqué
		/// </summary>
		/// <param name="ipNombre">indique la valeur numérique à étudier</param>
		/// <param name="ipPhrase0">phrase potentiellement retournée pour 0</param>
		/// <param name="ipPhrase1">phrase potentiellement retournée pour 1</param>
		/// <param name="ipPhraseAutre">phrase potentiellement retournée pour les valeur numérique autre que 0 ou 1</param>
		/// <returns></returns>
		public static string RecupererSingulerPluriel(int ipNombre, string ipPhrase0, string ipPhrase1, string ipPhraseAutre)
		{
			string vRetour;
			// The sign is ignored, so -1 takes the singular phrase.
			switch(Math.Abs(ipNombre))
			{
				case 0:
					vRetour = ipPhrase0;
					break;

				case 1:
					vRetour = ipPhrase1;
					break;

				default:
					vRetour = ipPhraseAutre;
					break;
			}

			return vRetour;
		}

		#region Lire les lignes de fichier

		/// <summary>
		/// Retourne une IEnumerable sur tous les segments de la chaine d'après les caractères pivots fournis.
		/// </summary>
		/// <param name="ipChaine"></param>
		/// <param name="ipPivot"></param>
		/// <param name="ipPivot2"></param>
		internal static IEnumerable<string> GetStreamSegments(string ipChaine, char ipPivot, char ipPivot2)
		{
			StringBuilder vAccumulateurSegment = new StringBuilder();

			// Each pivot ends a segment even when two pivots follow each other, so "\r\n" gives an
			// empty segment between them. An empty input still yields one empty segment.
			for (int vIndex = 0; vIndex < ipChaine.Length; vIndex++)
			{
				if (ipChaine[vIndex] != ipPivot && ipChaine[vIndex] != ipPivot2)
				{
					vAccumulateurSegment.Append(ipChaine[vIndex]);
				}
				else
				{
					// Clear must follow the yield so the next segment starts empty. The caller
					// receives a separate string each time.
					yield return vAccumulateurSegment.ToString();
					vAccumulateurSegment.Clear();
				}
			}
			// le reliquat final est également retourné
			yield return vAccumulateurSegment.ToString();
		}

		/// <summary>
		/// Ouvrir un fichier en restant compatible avec les éditions d'autres logiciel sur le même fichier
		/// avec l'option FileStream.Open + FileMode.Open + FileAccess.Read + FileShare.ReadWrite
		/// (plus compatible en cas d'update externe lors de la lecture comme par le simple StreamReader)	
		/// </summary>
		/// <param name="ipCheminFichier"></param>
		/// <param name="ipEncoding"></param>
		/// <returns></returns>
		public static string[] LireTouteLigneFichier(string ipCheminFichier, Encoding ipEncoding, bool ipOuvertureFichierEnAccesLectureEcriture)
		{
			if (!ipOuvertureFichierEnAccesLectureEcriture)
			{
				// When the flag is false, File.ReadAllLines is used with its default sharing. The
				// stream branch below allows other processes to write while the file is read.
				return File.ReadAllLines(ipCheminFichier, ipEncoding);
			}
			else
			{
				string[] vReponse;
				using (FileStream fileStream = new FileStream(ipCheminFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				using (StreamReader vReader = new StreamReader(fileStream, ipEncoding))
				{
					List<string> vChainesLignes = new List<string>();
					// ReadLine drops the line endings. A final line ending does not add an empty
					// entry.
					while (!vReader.EndOfStream)
					{
						vChainesLignes.Add(vReader.ReadLine());
					}
					vReponse = vChainesLignes.ToArray();
				}
				return vReponse;
			}
		}
		#endregion

		/// <summary>
		/// formate des octets
		/// </summary>
		/// <param name="ipTailleOctet"></param>
		/// <returns></returns>
		public static string FormaterTailleOctet(long ipTailleOctet)
		{
			string[] vLibelleOctet = { "octets", "Ko", "Mo", "Go", "To" };
			double vTailleOctetEtendu = ipTailleOctet;
			int n = 0;
			// Division stops at "To", so larger sizes stay in To. Example: 1536 bytes gives "1.5
			// Ko", with the separators of the current culture.
			while ((vTailleOctetEtendu >= 1024) && (n < vLibelleOctet.Length - 1))
			{
				n++;
				vTailleOctetEtendu /= 1024;
			};
			return string.Format("{0:#,##0.0} {1}", vTailleOctetEtendu, vLibelleOctet[n]);
		}

		public static CultureInfo CultureFrancaise
		{
			get
			{
				// The lazy cache has no lock. Concurrent first calls may each create an instance,
				// which is harmless since any of them can be returned.
				if (_cultureFrancaise == null)
				{
					_cultureFrancaise = new CultureInfo("fr-FR");
				}

				return _cultureFrancaise;
			}
		}

		#region Acces Fluent
			
		[DebuggerStepThrough]
		public static T Convertir<T>(object ipValeur1, T ipValeurDefaut)
		{
			// A null value always returns the default without logging.
			if (ipValeur1 != null)
			{
				Type vTypeConvertir = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);

				// int is tested before double and float, so T of int or int? never reaches the
				// decimal branches. Nullable types are resolved to their underlying type first.
				if (typeof(int).IsAssignableFrom(vTypeConvertir))
				{
					if (int.TryParse(ipValeur1.ToString(), out int vResultatInt))
					{
						return (T)(object)vResultatInt;
					}
					else
					{
						return ipValeurDefaut;
					}
				}
				else if (typeof(double).IsAssignableFrom(vTypeConvertir))
				{
					// NDecimal is read once from the culture in force when the class is first
					// used. The float branch reads the current culture on every call instead, so
					// the two can differ after a culture change.
					if (double.TryParse(ipValeur1.ToString().Replace(".", NDecimal).Replace(",", NDecimal), out double vResultatDouble))
					{
						return (T)(object)vResultatDouble;
					}
					else
					{
						return ipValeurDefaut;
					}
				}
				else if (typeof(float).IsAssignableFrom(vTypeConvertir))
				{
					string vSeparateurDecimalCulture = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
					if (float.TryParse(ipValeur1.ToString().Replace(".", vSeparateurDecimalCulture).Replace(",", vSeparateurDecimalCulture), out float vResultatFloat))
					{
						return (T)(object)vResultatFloat;
					}
					else
					{
						return ipValeurDefaut;
					}
				}
				else if (vTypeConvertir.IsEnum)
				{
					string vValeurString = ipValeur1.ToString();
					// A numeric string becomes an enum through Enum.ToObject, which accepts values
					// with no defined member. Names are parsed ignoring case.
					if (int.TryParse(vValeurString, out int vValeurInt))
					{
						try
						{
							return (T)Enum.ToObject(vTypeConvertir, vValeurInt);
						}
						catch (Exception)
						{
							Loggeur.NotifierErr("la valeur numérique [{0}] ne peut pas se convertir en l' enum [{1}]", vValeurInt, vTypeConvertir.Name);
							return ipValeurDefaut;
						}

					}
					else if (vValeurString.Length != 0) // au moins un caractère
					{
						try
						{
							return (T)Enum.Parse(vTypeConvertir, vValeurString, true);
						}
						catch (Exception)
						{
							Loggeur.NotifierErr("la valeur de chaîne [{0}] ne peut pas se convertir en l' enum [{1}]", ipValeur1, vTypeConvertir.Name);
							return ipValeurDefaut;
						}
					}
					else
					{
						Loggeur.NotifierErr("la valeur [{0}]  ne peut pas se convertir en l' enum [{1}]", ipValeur1, vTypeConvertir.Name);
						return ipValeurDefaut;
					}
				}
				else
				{
					try
					{
						// Convert.ChangeType receives the underlying type. A failed conversion is
						// logged and returns the default.
						return (T)Convert.ChangeType(ipValeur1, vTypeConvertir);
					}
					catch (Exception ex)
					{
						Loggeur.NotifierErr(ex);
						return ipValeurDefaut;
					}
				}
			}
			else
			{
				return ipValeurDefaut;
			}
		}
		
		public static bool TryParseDouble(string ipValeur, out double opDouble)
		{
			if (ipValeur != null)
			{
				var vSeparateurDecimalCulture = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
				return double.TryParse(ipValeur.Replace(".", vSeparateurDecimalCulture).Replace(",", vSeparateurDecimalCulture).Replace(" ", string.Empty), out opDouble);
			}
			else
			{
				opDouble = 0;
				return false;
			}
		}

		#endregion
		#region Divers

		/// <summary>
		/// remplace le caractère situé à la position indiquée dans une chaine
		/// </summary>
		/// <param name="ipChaine">chaine de départ</param>
		/// <param name="ipPosition">position du caractère à remplacer</param>
		/// <param name="ipValeur">caractère de remplacement</param>
		/// <returns>chaine modifiée</returns>
		public static string MidEq(string ipChaine, int ipPosition, char ipValeur)
		{
			StringBuilder vResultat = new StringBuilder();
			if (ipPosition > 0)
			{
				vResultat.Append(ipChaine.Substring(0, ipPosition));
			}

			vResultat.Append(ipValeur);
			// Text after the position is kept only when the position is not the last index. When
			// the position is at or past the end, the character is appended, or Substring throws.
			if (ipPosition < ipChaine.Length - 1)
			{
				vResultat.Append(ipChaine.Substring(ipPosition + 1));
			}

			return vResultat.ToString();
		}

		/// <summary>
		/// crée une instance d'une classe d'après son nom en parcourant les assemblages chargés
		/// </summary>
		/// <param name="typeName">nom court ou complet du type</param>
		/// <param name="ChercherDansClasseSystemes">indique si les assemblages systèmes sont écartés de la recherche</param>
		/// <returns>l'instance créée ou null si le type n'est pas trouvé</returns>
		public static object InstancierClasse(string typeName, bool ChercherDansClasseSystemes)
		{
			foreach (Assembly vAssembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				new Chrono();
				string vNomAssembly = vAssembly.GetName().Name;
				// When the flag is true, assemblies whose name starts with one of these prefixes
				// are skipped. The first type whose short or full name matches is created with its
				// parameterless constructor.
				if (!ChercherDansClasseSystemes || (!vNomAssembly.StartsWith("PREFIXE_SYSTEME_1") && !vNomAssembly.StartsWith("PREFIXE_SYSTEME_2") && !vNomAssembly.StartsWith("PREFIXE_SYSTEME_3")))
				{
					// GetTypes throws ReflectionTypeLoadException when an assembly has types that
					// fail to load, and that stops the whole search.
					foreach (Type vType in vAssembly.GetTypes())
					{
						if (typeName == vType.Name || typeName == vType.FullName)
						{
							return Activator.CreateInstance(vType);
						}
					}
				}
			}

			return null;
		}

		public static Encoding EncodageLatin
		{
			get
			{
				if (_encodageLatin == null)
				{
					_encodageLatin = Encoding.GetEncoding(28591);
				}

				return _encodageLatin;
			}
		}

		public static Encoding EncodageLatin15
		{
			get
			{
				if (_encodageLatin15 == null)
				{
					_encodageLatin15 = Encoding.GetEncoding(28605);
				}

				return _encodageLatin15;
			}
		}

		/// <summary>
		/// convertit une chaine en tableau de caractères de taille fixe, complété par des espaces ou tronqué
		/// </summary>
		/// <param name="ipChaine">chaine à convertir</param>
		/// <param name="ipTailleOctet">taille du tableau</param>
		/// <returns>tableau de caractères</returns>
		public static char[] VersTableauChar(string ipChaine, int ipTailleOctet)
		{
			// PadRight then truncation always gives exactly ipTailleOctet characters. Example:
			// "abc" at 5 gives "abc  ", and "abcdef" at 3 gives "abc".
			string vChaine = ipChaine.PadRight(ipTailleOctet);
			if (vChaine.Length > ipTailleOctet)
			{
				vChaine = vChaine.Substring(0, ipTailleOctet);
			}

			return vChaine.ToCharArray();
		}

		/// <summary>
		/// concatene les éléments d'une collection avec un chaîne p
		/// </summary>
		/// <param name="ipIEnumerable"></param>
		/// <param name="ipFormatSeparateur"></param>
		/// <param name="ipFormatPremierElement">par défaut pris en compte pour en cas d'affectation de
		/// ce paramètre, sinon utilisé le format séparateur dans ce cas là il ny a que 2 paramètres</param>
		/// <param name="ipIgnoreNull"></param>
		/// <returns></returns>
		public static string VersChaine(IEnumerable ipIEnumerable, string ipFormatSeparateur, string ipFormatPremierElement, bool ipIgnoreNull)
		{
			string vResultat;
			string vFormat = ipFormatPremierElement ?? ipFormatSeparateur;
			if (ipIEnumerable != null)
			{
				vResultat = string.Empty;
				foreach (object item in ipIEnumerable)
				{
					if (item == null)
					{
						if (!ipIgnoreNull)
						{
							vResultat = vResultat + string.Format(vFormat, "null");
						}
					}
					else
					{
						vResultat = vResultat + string.Format(vFormat, item);
					}

					// The first-element format is used once; every later item uses the separator
					// format.
					vFormat = ipFormatSeparateur;
				}
			}
			else
			{
				// A null collection gives the text "null", not an empty string.
				vResultat = "null";
			}

			return vResultat;
		}	
		#endregion
		#region Mode développeur

		/// <summary>
		/// Indique si le mode développeur est activé
		/// </summary>
		public static bool EstModeDev
		{
			get
			{
				if (!_reponseModeDev.HasValue)
				{
					object vValeur1 = Registry.GetValue(Registry.LocalMachine.Name + @"\SOFTWARE\Elvemex", "modeSimulationCaisse3", null);
					object vValeur2 = Registry.GetValue(Registry.LocalMachine.Name + @"\SOFTWARE\wow6432node\Elvemex", "modeSimulationCaisse3", null);
					// The value is read under both the native and the 32-bit registry views and
					// cached for the life of the process, so a registry change is only seen after
					// a restart.
					_reponseModeDev = ((vValeur1 is string && ((string)vValeur1).Equals("caissier Caissier")) || (vValeur2 is string && ((string)vValeur2).Equals("caissier Caissier")));
				}
				return _reponseModeDev.Value;
			}
		}

		#endregion
		#region méthodes statiques divers

		public static bool EstAdmin
		{
			get
			{
				// Under UAC a non-elevated process usually does not count as Administrator even
				// when the user belongs to the group.
				WindowsPrincipal vPrincipal = new WindowsPrincipal(WindowsIdentity.GetCurrent());
				return vPrincipal.IsInRole(WindowsBuiltInRole.Administrator);
			}
		}

		#endregion

		public enum EnumFiltreImage : int
		{
			/// <summary>
			/// Baisse l'opacité de l'image à 60%
			/// </summary>
			Alpha50,
			/// <summary>
			/// Niveaux de gris NTSC
			/// </summary>
			GrisNtsc
		}
	}
}
