/*
 * Describes a roof mounting article: the base article data plus the roof covering types and rail
 * types it suits and a table of static values, all mapped to XML names. Every constructor ends in
 * the four-argument one. Equality checks the base article first, then the exact type, then both
 * lists and the table.
 */
using System;
using Galnelio.Typ;
using Galnelio.Common.Base;
using Galnelio.Artikel.Data;
using Galnelio.Artikel.Profil;
using Galnelio.Artikel.DBF.Data;

namespace Galnelio.Artikel.DBF
{
	[Serializable]
	public class Dachbefestigung : BasisArtikel
	{
		#region "Eigenschaften"

		[System.Xml.Serialization.XmlArray(ElementName = "GEEIGNETE_DACHEINDECKUNGS_TYPEN")]
		public DacheindeckungList GeeigneteDacheindeckungstypen
		{
			get;
			set;
		}


		[System.Xml.Serialization.XmlArray(ElementName = "GEEIGNETE_SCHIENEN_TYPEN")]
		public SchienentypList GeeigneteSchienenTypen
		{
			get;
			set;
		}


		/// <summary>
		/// Written as one XML element, unlike the two lists, which use XmlArray wrapper elements.
		/// </summary>
		[System.Xml.Serialization.XmlElement(ElementName = "STATIK_WERTE_TABELLE")]
		public Common.Data.Tabelle.Tabelle StatikWerteTabelle
		{
			get;
			set;
		}

		#endregion

		#region "Konstruktor"

		/// <summary>
		/// Passes fresh instances, so none of the three properties starts out null.
		/// </summary>
		public Dachbefestigung()
			: this(new BasisArtikel(), new DacheindeckungList(), new SchienentypList(), new Common.Data.Tabelle.Tabelle())
		{ }


		public Dachbefestigung(BasisArtikel p_Basisartikel, DacheindeckungList p_GeeigneteDacheindeckungstypen, SchienentypList p_GeeigneteSchienenTypen, Common.Data.Tabelle.Tabelle p_StatikWerteTabelle)
			: base(p_Basisartikel)
		{
			GeeigneteDacheindeckungstypen = p_GeeigneteDacheindeckungstypen;
			GeeigneteSchienenTypen = p_GeeigneteSchienenTypen;
			StatikWerteTabelle = p_StatikWerteTabelle;
		}


		/// <summary>
		/// Hands the source's own list and table objects to the new article without cloning them.
		/// </summary>
		public Dachbefestigung(Dachbefestigung p_Dachbefestigung)
			: this(p_Dachbefestigung as BasisArtikel, p_Dachbefestigung.GeeigneteDacheindeckungstypen, p_Dachbefestigung.GeeigneteSchienenTypen, p_Dachbefestigung.StatikWerteTabelle)
		{ }

		#endregion

		#region "Methoden"

		/// <summary>
		/// Hides Object.Equals(object, object) for this type. The base article fields must match
		/// before anything specific to this class is compared.
		/// </summary>
		public static bool Equals(Object p1, Object p2)
		{
			if (!BasisArtikel.Equals(p1, p2)) { return false; }
			// Needs p1's exact runtime type, so an instance of a subclass never compares equal
			// here.
			if (p1 == null || !p1.GetType().Equals(typeof(Dachbefestigung))) { return false; }
			Dachbefestigung left = (Dachbefestigung)p1;
			Dachbefestigung right = (Dachbefestigung)p2;

			// Uses the static Equals of each list's base type, then Object.Equals for the table,
			// which is also true when both tables are null.
			if (!List<Dacheindeckung>.Equals(left.GeeigneteDacheindeckungstypen, right.GeeigneteDacheindeckungstypen)) { return false; }
			if (!List<Common.Data.DB.DatenbankObjekt<Schienentyp>>.Equals(left.GeeigneteSchienenTypen, right.GeeigneteSchienenTypen)) { return false; }
			if (!Object.Equals(left.StatikWerteTabelle, right.StatikWerteTabelle)) { return false; }

			return true;
		}


		/// <summary>
		/// Overrides the inherited Equals, so calls made through an object reference also compare
		/// the lists and the table.
		/// </summary>
		public override bool Equals(object p)
		{
			return Equals(this, p);
		}

		#endregion
	}
}
