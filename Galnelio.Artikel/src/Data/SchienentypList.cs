/*
 * A list of rail type database objects, named SCHIENENTYP_LIST when it is the XML root. Clone
 * builds a new list through the copy constructor.
 */
using Galnelio.Common.Base;
using Galnelio.Artikel.Profil;
using Galnelio.Common.Data.DB;

namespace Galnelio.Artikel.Data
{
	[System.Xml.Serialization.XmlRoot("SCHIENENTYP_LIST")]
	public class SchienentypList : List<DatenbankObjekt<Schienentyp>>
	{
		public SchienentypList()
			: base()
		{
		}

		public SchienentypList(SchienentypList p_SchienentypList)
			: base(p_SchienentypList)
		{ }

		public override object Clone()
		{
			return new SchienentypList(this);
		}
	}
}
