/*
 * Holds ProfilArt items as a list; its Clone override returns a new ProfilartList built from this
 * one through the copy constructor.
 */
using Galnelio.Common.Base;
using Galnelio.Typ;

namespace Galnelio.Artikel.Profil.Data
{
    public class ProfilartList : List<ProfilArt>
    {
        public ProfilartList()
            : base()
        { }

        public ProfilartList(ProfilartList p_ProfilartList)
            : base(p_ProfilartList)
        { }

        public override object Clone()
        {
            return new ProfilartList(this);
        }
    }
}
