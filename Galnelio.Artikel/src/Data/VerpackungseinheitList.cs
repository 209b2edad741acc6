/*
 * Holds Verpackungseinheit items as a list for XML serialization; its Clone override builds a new
 * instance of this same list type through the copy constructor.
 */
using System;
using System.Xml.Serialization;
using Galnelio.Common.Base;

namespace Galnelio.Artikel.Data
{
    [Serializable, XmlRoot("VERPACKUNGSEINHEITLIST")]
    public class VerpackungseinheitList : List<Verpackungseinheit>
    {

        public VerpackungseinheitList()
            : base()
        { }


        public VerpackungseinheitList(VerpackungseinheitList p_Verpackungseinheit)
            : base(p_Verpackungseinheit)
        { }

        public override object Clone()
        {
            return new VerpackungseinheitList(this);
        }
    }
}
