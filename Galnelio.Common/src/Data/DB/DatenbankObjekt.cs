using System;
using System.Xml.Serialization;
using Galnelio.Common.Interface;

namespace Galnelio.Common.Data.DB
{
	/// <summary>
	/// Verweis auf ein Datenbankobjekt. Zwei Verweise sind gleich, wenn die Primärschlüssel ihrer
	/// Objekte gleich sind (so terminiert der Vergleich auch bei Objekten, die einander enthalten).
	/// </summary>
	[Serializable]
	public class DatenbankObjekt<T> where T : IPrimaerschluesselObjekt
	{
		public DatenbankObjekt() { }

		public DatenbankObjekt(T p_Objekt)
		{
			Objekt = p_Objekt;
		}

		[XmlElement(ElementName = "OBJEKT")]
		public T Objekt { get; set; }

		public IPrimaerschluessel getPrimaerschluessel()
		{
			return Objekt == null ? null : Objekt.getPrimaerschluessel();
		}

		public override bool Equals(object obj)
		{
			DatenbankObjekt<T> anderes = obj as DatenbankObjekt<T>;
			return anderes != null && Object.Equals(getPrimaerschluessel(), anderes.getPrimaerschluessel());
		}

		public override int GetHashCode()
		{
			IPrimaerschluessel schluessel = getPrimaerschluessel();
			return schluessel == null ? 0 : schluessel.GetHashCode();
		}
	}
}
