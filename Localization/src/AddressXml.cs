using System.Xml.Serialization;
using System;

namespace Localization
{
    // Obviously, do not change these constructs.  They are used to generate the XML document.

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public enum ContactXMLVersion
    {

        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("1.1")]
        Item11,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public enum AddressCodeCodeDomain
    {

        /// <remarks/>
        Country,

        /// <remarks/>
        ZIP7,

        /// <remarks/>
        Prefecture,

        /// <remarks/>
        JIS5,

        /// <remarks/>
        KAJO,

        /// <remarks/>
        JGDC11,

        /// <remarks/>
        Latitude,

        /// <remarks/>
        Longitude,

        /// <remarks/>
        UserDefined,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public enum AddressLineAddressLineType
    {

        /// <remarks/>
        Country,

        /// <remarks/>
        Prefecture,

        /// <remarks/>
        City,

        /// <remarks/>
        Town,

        /// <remarks/>
        Number,

        /// <remarks/>
        Building,

        /// <remarks/>
        POB,

        /// <remarks/>
        Others,

        /// <remarks/>
        Unknown,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public enum AddressItemLocationType
    {

        /// <remarks/>
        Home,

        /// <remarks/>
        Office,

        /// <remarks/>
        Origin,

        /// <remarks/>
        Others,

        /// <remarks/>
        Unknown,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public enum AddressItemPreference
    {

        /// <remarks/>
        True,

        /// <remarks/>
        False,
    }
}
