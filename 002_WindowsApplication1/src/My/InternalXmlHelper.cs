/*
 * Static helpers behind XML literal expressions. They read or write the value or an attribute of
 * the first element of a sequence, build attributes that disappear when their value is null, and
 * cache XNamespace objects in caller-held fields. Namespace cleanup works in two stages:
 * CreateNamespaceAttribute tags a declaration with its XNamespace as an annotation, and
 * RemoveNamespaceAttributes deletes just the declarations whose annotation appears in the given
 * list.
 */
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Xml.Linq;

namespace WindowsApplication1.My
{
    [EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode]
    internal sealed class InternalXmlHelper
    {
        // This type is only used to help support the use of VB.
        // XML Literals in VB.

        [EditorBrowsable(EditorBrowsableState.Never)]
        private InternalXmlHelper()
        {
        }

        // Get/Set value on single element
        public static string get_Value(IEnumerable<XElement> source)
        {
            // Only the first element counts; an empty sequence gives null rather than an error.
            foreach (var i in source)
                return i.Value;
            return null;
        }

        public static void set_Value(IEnumerable<XElement> source, string value)
        {
            // Writes the first element and stops; an empty sequence is left untouched.
            foreach (var i in source)
            {
                i.Value = value;
                break;
            }
        }

        // Get/Set attribute value
        public static string get_AttributeValue(IEnumerable<XElement> source, XName name)
        {
            // Converting a missing attribute to string yields null, so a missing attribute and an
            // empty sequence both give null.
            foreach (var i in source)
                return (string)i.Attribute(name);
            return null;
        }

        public static void set_AttributeValue(IEnumerable<XElement> source, XName name, string value)
        {
            foreach (var i in source)
            {
                // A null value makes SetAttributeValue remove the attribute.
                i.SetAttributeValue(name, value);
                break;
            }
        }

        public static string get_AttributeValue(XElement source, XName name)
        {
            return (string)source.Attribute(name);
        }

        public static void set_AttributeValue(XElement source, XName name, string value)
        {
            source.SetAttributeValue(name, value);
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public static XAttribute CreateAttribute(XName name, object? value)
        {
            // CreateAttribute("id", 5) gives id="5", while CreateAttribute("id", null) gives null,
            // which XContainer.Add skips.
            return value == null ? null : new XAttribute(name, value);
        }

        /// <summary>
        ///     Annotates an namespace declaration attribute so that it is hidden
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static XAttribute CreateNamespaceAttribute(XName name, XNamespace ns)
        {
            var attr = new XAttribute(name, ns.NamespaceName);
            // This annotation is the marker the removal looks for; declarations made any other way
            // carry none and are kept.
            attr.AddAnnotation(ns);
            return attr;
        }

        /// <summary>
        ///     Removes namespace declarations that are part of a annotation filter
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static object? RemoveNamespaceAttributes(
            XNamespace[]? ns, object? obj)
        {
            if (ns != null && obj != null)
            {
                var elem = obj as XElement;
                if (elem != null)
                    return RemoveNamespaceAttributes(ns, elem);
                // Other sequences are cleaned lazily, item by item, only when the result is
                // enumerated.
                if (obj is IEnumerable enumerable)
                    // delay execution
                    return enumerable.Cast<object>().Select(new RemoveNamespaceAttributesClosure(ns).ProcessObject);
            }

            return obj;
        }

        /// <summary>
        ///     Removes namespace declarations that are part of a annotation filter
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static XElement? RemoveNamespaceAttributes(
            XNamespace[]? ns, XElement? e)
        {
            if (ns != null && e != null)
            {
                XAttribute next;
                // The successor is read before a.Remove(), because a detached attribute no longer
                // links to the rest.
                for (var a = e.FirstAttribute; a != null; a = next)
                {
                    next = a.NextAttribute;
                    if (a.IsNamespaceDeclaration)
                    {
                        // Only the element's own attributes are scanned; XNamespace atomization
                        // makes the equality below a match by name.
                        var nsa = a.Annotation<XNamespace>();
                        if (nsa != null)
                            for (var i = 0; i <= ns.Length - 1; i += 1)
                                if (nsa == ns[i])
                                {
                                    a.Remove();
                                    break;
                                }
                    }
                }
            }

            return e;
        }

        /// <summary>
        ///     Lock free initialization and caching of XNamespace objects
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static XNamespace GetNamespace(ref XNamespace xns, string ns)
        {
            // Racing threads both get the same atomized object from XNamespace.Get, so no lock is
            // needed.
            if (xns is null)
                xns = XNamespace.Get(ns);
            return xns;
        }

        [DebuggerNonUserCode, EditorBrowsable(EditorBrowsableState.Never)]
        private sealed class RemoveNamespaceAttributesClosure
        {
            private readonly XNamespace[] m_ns;

            [EditorBrowsable(EditorBrowsableState.Never)]
            internal RemoveNamespaceAttributesClosure(XNamespace[] ns)
            {
                m_ns = ns;
            }

            [EditorBrowsable(EditorBrowsableState.Never)]
            internal XElement? ProcessXElement(XElement? elem)
            {
                return RemoveNamespaceAttributes(m_ns, elem);
            }

            [EditorBrowsable(EditorBrowsableState.Never)]
            internal object? ProcessObject(object? obj)
            {
                // Non-elements, nested sequences included, are returned unchanged.
                var e = obj as XElement;
                if (e != null)
                    return RemoveNamespaceAttributes(m_ns, e);


                return obj;
            }
        }
    }
}
