/*
 * Extension methods on XElement and XDocument that build a positional path for an element, run
 * XPath expressions, and read a child element or attribute by name. The string-returning XPath
 * methods keep only the first node of the result and return null for a null path, an empty
 * node-set, a first node that is neither an element nor an attribute, or a scalar result such as a
 * number or boolean. The typed variants call those string methods and then parse or convert the
 * text. The int and double variants give null on failure, and the generic ones pass a fallback to
 * Utilitaire.Convertir. No state is kept between calls.
 */
using System.Linq;
using System;
using System.Xml.Linq;
using System.Xml.XPath;
using System.Collections.Generic;

namespace BeldaTia
{
    public static class XExtension
    {
        #region Méthode d'extension XElement
        /// <summary>
        /// Builds a path from the root down. The root segment is "//name"; every other segment is
        /// "/name[n]", n being the element's 1-based rank among same-named siblings. Only local
        /// names are used, so namespaces are dropped.
        /// </summary>
        public static string XPathRecupererChemin(this XElement ipXElement)
        {
            if (ipXElement == null) throw new ArgumentNullException(
                "Tentative d'ulilisation de la méthode d'extension XPathRecupererChemin " +
                "avec une instance XElement null");

            // IndexPosition returns -1 only for an element with no parent, so the topmost element
            // gets "//name". For example, in <a><b/><b><c/></b></a> the element c yields
            // "//a/b[2]/c[1]".
            Func<XElement, string> segmentChemin = e =>
            {
                int lIndexPosition = e.IndexPosition();
                string nom = e.Name.LocalName;
                return lIndexPosition != -1 ?
                    string.Format("/{0}[{1}]", nom, lIndexPosition.ToString()) :
                    "//" + nom;
            };

            // Ancestors lists the nearest parent first, so Reverse is needed to put the root
            // segment first before the element's own segment is appended.
            return
                string.Concat(
                    ipXElement.Ancestors().Select(x => segmentChemin(x)).Reverse().ToArray())
                +
                segmentChemin(ipXElement);
        }

        /// <summary>
        /// Gives the element's 1-based rank among its parent's children that share its full XName,
        /// namespace included, in document order. It returns -1 when the element has no parent
        /// element, which includes the root of an XDocument.
        /// </summary>
        public static int IndexPosition(this XElement ipXElement)
        {
            if (ipXElement == null) throw new ArgumentNullException(
                "Tentative d'ulilisation de la méthode d'extension IndexPosition " +
                "avec une instance XElement null");

            if (ipXElement.Parent == null) return -1;

            int index = 1;
            foreach (XElement node in ipXElement.Parent.Elements(ipXElement.Name))
            {
                if (node == ipXElement) return index;
                index++;
            }

            // Reached only if the element is not found among its parent's same-named children.
            throw new InvalidOperationException("Elément non trouvé dans parent.");
        }

        /// <summary>
        /// The first matching value, or null, goes to Utilitaire.Convertir together with the
        /// caller's fallback.
        /// </summary>
        public static T XPathEvaluer<T>(this XElement ipXElement, string ipXPath, T ipValeurDefaut)
        {
            return Utilitaire.Convertir(XPathEvaluerString(ipXElement, ipXPath), ipValeurDefaut);
        }

        public static T XPathEvaluer<T>(this XElement ipXElement, string ipXPath)
        {
            return Utilitaire.Convertir<T>(XPathEvaluerString(ipXElement, ipXPath), default(T));
        }

        public static string XPathEvaluerString(this XElement ipXElement, string ipXPath)
        {
            if (ipXElement == null) throw new ArgumentNullException(
                "Tentative d'ulilisation de la méthode d'extension XPathEvaluerString " +
                "avec une instance XElement null");
            if (ipXPath == null)
                return null;

            // XPathEvaluate returns an object. Node-sets come back as sequences, while number,
            // boolean and string results do not cast to IEnumerable<object> and end in null.
            var resultat = ipXElement.XPathEvaluate(ipXPath) as IEnumerable<object>;

            if (resultat != null)
                foreach (object valeur in resultat)
                {
                    XElement xElem = valeur as XElement;
                    if (xElem != null)
                        return xElem.Value;

                    XAttribute attr = valeur as XAttribute;
                    if (attr != null)
                        return attr.Value;

                    // Only the first item is examined. If it is a text node or another non-element
                    // node, null is returned without looking at later items.
                    return null;
                }

            return null;
        }
        /// <summary>
        /// int.TryParse fails on null, so a missing node also yields null. For example, "12" gives
        /// 12, while "1.5" or "abc" give null.
        /// </summary>
        public static int? XPathEvaluerInt(this XElement ipXElement, string ipXPath)
        {
            string lValeurString = ipXElement.XPathEvaluerString(ipXPath);
            int lValeurInt;
            if (int.TryParse(lValeurString, out lValeurInt))
                return lValeurInt;
            return null;
        }

        /// <summary>
        /// Null is returned whenever Utilitaire.TryParseDouble reports failure, including when no
        /// value was found.
        /// </summary>
        public static double? XPathEvaluerDouble(this XElement ipXElement, string ipXPath)
        {
            string lValeurString = ipXElement.XPathEvaluerString(ipXPath);
            double lValeurDouble;
            if (Utilitaire.TryParseDouble(lValeurString, out lValeurDouble))
                return lValeurDouble;
            return null;
        }
        #endregion
        #region Méthode d'extension XDocument
        /// <summary>
        /// Same as the XElement version, but the XPath is evaluated from the document node.
        /// </summary>
        public static double? XPathEvaluerDouble(this XDocument ipXDocument, string ipXPath)
        {
            string lValeurString = ipXDocument.XPathEvaluerString(ipXPath);
            double lValeurDouble;
            if (Utilitaire.TryParseDouble(lValeurString, out lValeurDouble))
                return lValeurDouble;
            return null;
        }

        public static int? XPathEvaluerInt(this XDocument ipXDocument, string ipXPath)
        {
            string lValeurString = ipXDocument.XPathEvaluerString(ipXPath);
            int lValeurInt;
            if (int.TryParse(lValeurString, out lValeurInt))
                return lValeurInt;
            return null;
        }

        /// <summary>
        /// This mirrors the XElement overload, with the same first-item rule and the same null
        /// results.
        /// </summary>
        public static string XPathEvaluerString(this XDocument ipXDocument, string ipXPath)
        {
            if (ipXDocument == null) throw new ArgumentNullException(
                "Tentative d'ulilisation de la méthode d'extension XPathEvaluerString " +
                "avec une instance XDocument null");
            if (ipXPath == null)
                return null;

            var resultat = ipXDocument.XPathEvaluate(ipXPath) as IEnumerable<object>;

            if (resultat != null)
                foreach (object valeur in resultat)
                {
                    XElement xElem = valeur as XElement;
                    if (xElem != null)
                        return xElem.Value;

                    XAttribute attr = valeur as XAttribute;
                    if (attr != null)
                        return attr.Value;

                    return null;
                }

            return null;
        }
        #endregion
        #region Méthode d'extension XDocument et XElement
        /// <summary>
        /// Returns the first item only if it is an element. A first item that is an attribute or
        /// text gives null even if an element follows.
        /// </summary>
        public static XElement XPathEvaluerXElement(this XElement ipXElement, string ipXPath)
        {
            if (ipXElement == null) throw new ArgumentNullException(
                "Tentative d'ulilisation de la méthode d'extension XPathEvaluerXElement " +
                "avec une instance XElement null");
            if (ipXPath == null)
                return null;
            var resultat = ipXElement.XPathEvaluate(ipXPath) as IEnumerable<object>;

            if (resultat != null)
                foreach (object valeur in resultat)
                {
                    XElement xElem = valeur as XElement;
                    return xElem;
                }

            return null;
        }

        public static XElement XPathEvaluerXElement(this XDocument ipXDocument, string ipXPath)
        {
            if (ipXDocument == null) throw new ArgumentNullException(
                "Tentative d'ulilisation de la méthode d'extension XPathEvaluerXElement " +
                "avec une instance XDocument null");
            if (ipXPath == null)
                return null;
            var resultat = ipXDocument.XPathEvaluate(ipXPath) as IEnumerable<object>;

            if (resultat != null)
                foreach (object valeur in resultat)
                {
                    XElement xElem = valeur as XElement;
                    return xElem;
                }

            return null;
        }

        public static string LireValeur(
            this XElement ipXElement,
            string ipNomBaliseOuArrobasePourAttribut)
        {
            if (ipNomBaliseOuArrobasePourAttribut.StartsWith("@"))
            {
                XAttribute lXAttribute = ipXElement.Attribute(ipNomBaliseOuArrobasePourAttribut.Substring(1));
                return lXAttribute != null ? lXAttribute.Value : null;
            }

            XElement lXElement = ipXElement.Element(ipNomBaliseOuArrobasePourAttribut);
            return lXElement != null ? lXElement.Value : null;
        }

        /// <summary>
        /// Missing values are converted with default(T) as the fallback.
        /// </summary>
        public static T LireValeur<T>(
            this XElement ipXElement,
            string ipNomBaliseOuArrobasePourAttribut)
        {
            return Utilitaire.Convertir(LireValeur(ipXElement, ipNomBaliseOuArrobasePourAttribut), default(T));
        }

        public static T LireValeur<T>(
            this XElement ipXElement,
            string ipNomBaliseOuArrobasePourAttribut,
            T ipValeurDefaut)
        {
            return Utilitaire.Convertir(LireValeur(ipXElement, ipNomBaliseOuArrobasePourAttribut), ipValeurDefaut);
        }
        #endregion
    }
}
