/*
 * Copies attribute changes from one element onto another and renames every element of a subtree to
 * lower case, logging through Loggeur.Notifier. SynchroniserAttributs first compares both
 * attribute lists as ordered name="value" strings and returns false at once when they match.
 * Otherwise it adds or updates every source attribute on the destination, then removes destination
 * attributes absent from the source. Names in the ignore list, matched by local name, are skipped
 * in both passes. It returns true only if at least one attribute was written or removed.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Xml.Linq;

namespace BeldaTia
{
    public class XTools
    {
        /// <summary>
        /// Synchronise les attributs de ipXDest1 avec ceux de ipXSource1
        /// Les attributs dans ipXDest1 dont le nom n'est pas dans la source sont supprimés
        /// </summary>
        public static bool SynchroniserAttributs(XElement ipXSource1, XElement ipXDest1, List<string> ipListeChampAIgnorer)
        {
            // This check is order-sensitive and includes ignored attributes. The same attributes
            // in a different order still enter the pass below, which then finds nothing to change
            // and returns false.
            if (!ipXSource1.Attributes().Select(a => a.ToString()).SequenceEqual(ipXDest1.Attributes().Select(a => a.ToString())))
            {
                //Recherche du nom étendu
                string lNomEtendu;

                // A label for the log lines is built from the NomFichierSrc attribute. For
                // example, <f NomFichierSrc="x.txt"> under <d NomFichierSrc="rep"> gives
                // "d[rep]/x.txt", and an element without that attribute gives its name followed by
                // a space.
                XAttribute lXAttributNomFichierSrc1 = ipXSource1.Attribute("NomFichierSrc");
                if (lXAttributNomFichierSrc1 != null)
                {
                    lNomEtendu = lXAttributNomFichierSrc1.Value;

                    if (ipXSource1.Parent != null)
                    {
                        lXAttributNomFichierSrc1 = ipXSource1.Parent.Attribute("NomFichierSrc");
                        if (lXAttributNomFichierSrc1 != null)
                        {
                            lNomEtendu = ipXSource1.Parent.Name + "[" + lXAttributNomFichierSrc1.Value + "]/" + lNomEtendu;
                        }
                        else
                        {
                            lNomEtendu = ipXSource1.Name + "[" + lNomEtendu;
                        }
                    }
                    else
                    {
                        lNomEtendu = ipXSource1.Name + "[" + lNomEtendu;
                    }
                }
                else
                {
                    lNomEtendu = ipXSource1.Name + " ";
                }

                bool lModif = false;
                // Holds the destination's previous value for the log line. It is reset to null for
                // attributes being added.
                string lValDestString = null;

                foreach (XAttribute lAttrTrav in ipXSource1.Attributes())
                {
                    // A null ignore list means every attribute is synchronised.
                    if (ipListeChampAIgnorer == null || !ipListeChampAIgnorer.Contains(lAttrTrav.Name.LocalName))
                    {
                        bool lBoolModif = false;

                        XAttribute lXAttributeDest = ipXDest1.Attribute(lAttrTrav.Name);
                        if (lXAttributeDest != null)
                        {
                            // L'attribut existe déjà
                            if (lXAttributeDest.Value != lAttrTrav.Value)
                            {
                                // Modification de l'attribut à réaliser
                                lBoolModif = true;
                                lValDestString = lXAttributeDest.Value;
                            }
                        }
                        else
                        {
                            // L'attribut est à ajouter
                            lBoolModif = true;
                            lValDestString = null;
                        }

                        if (lBoolModif)
                        {
                            // Attribut à modifier ou à ajouter
                            if (lValDestString == null) lValDestString = "<attribut inexistant>";
                            Loggeur.Notifier("   {0} {1}->{2} --> {3}", lNomEtendu, lAttrTrav.Name, lAttrTrav.Value, lValDestString);
                            // SetAttributeValue creates the attribute when it is missing and
                            // replaces its value otherwise.
                            ipXDest1.SetAttributeValue(lAttrTrav.Name, lAttrTrav.Value);
                            lModif = true;
                        }
                    }
                }

                // Recherche des attributs de la destination à supprimer
                List<XAttribute> lListeAttrDictTrav = ipXDest1.Attributes().ToList();
                // The loop walks a list copied before any removal, so removing an attribute does
                // not change the sequence being iterated.
                for (int i = 0; i < lListeAttrDictTrav.Count; i++)
                {
                    XAttribute lAttrDictTrav = lListeAttrDictTrav[i];

                    // Recherche de l'attribut dans la source
                    if (ipListeChampAIgnorer == null || !ipListeChampAIgnorer.Contains(lAttrDictTrav.Name.LocalName))
                    {
                        // The lookup uses the full XName, so an attribute with the same local name
                        // but another namespace counts as missing and is removed.
                        XAttribute lXAttribute = ipXSource1.Attribute(lAttrDictTrav.Name);
                        if (lXAttribute == null)
                        {
                            // L'attribut a été supprimé
                            Loggeur.Notifier("   {0} {1}->{2} --> supprimé", lNomEtendu, lAttrDictTrav.Name, lAttrDictTrav.Value);
                            lAttrDictTrav.Remove();
                            lModif = true;
                        }
                    }
                }

                return lModif;
            }
            // Reached only when both attribute lists are identical, in both text and order.
            Loggeur.Notifier("Pas de changement pour " + ipXSource1.Name.ToString());
            return false;
        }

        /// <summary>
        /// Passe tous les noms d'éléments d'un XML en minuscule
        /// </summary>
        public static void ConvertirToutesBalisesEnMinuscule(XElement iopXElement, EnumElementConversionMinuscule ipTypeConversionMinuscule)
        {
            // The Chrono instance is created before the walk and passed as the argument of the
            // final log message.
            Chrono lChrono = new Chrono();

            List<XElement> lListeElementTrav = new List<XElement>();

            lListeElementTrav.Add(iopXElement);

            // The union yields the starting element followed by all its descendants in document
            // order. Renaming does not alter the tree structure being enumerated.
            foreach (var lXEltTrav in lListeElementTrav.Union(iopXElement.Descendants()))
            {
                // Only the lowered local name is kept, so namespaces are dropped; for example,
                // {urn:x}Balise becomes balise with no namespace. Attribute names are left
                // unchanged.
                lXEltTrav.Name = lXEltTrav.Name.LocalName.ToLowerInvariant();
            }

            Loggeur.Notifier("Passage des noms de balises en minuscule terminé en {0}", lChrono);
        }

        public enum EnumElementConversionMinuscule
        {
            NomBalise = 1
        }

        /// <summary>
        /// Null passes through unchanged, and the attribute makes the debugger step over this
        /// method.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        public static string ConvMin(string ipChaine)
        {
            if (ipChaine != null)
                return ipChaine.ToLowerInvariant();
            return null;
        }
    }
}
