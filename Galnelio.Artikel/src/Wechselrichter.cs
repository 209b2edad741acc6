/*
 * Represents an inverter article as a BasisArtikel extended by XML-serialized ratings,
 * connections, efficiency curves, losses, fusing and placement data. An instance is built empty,
 * from individual values, or from another inverter. The last of these backs Copy and
 * ICloneable.Clone, and each reference member is null-checked before its own Copy or Clone is
 * called. Equality is decided in one static Equals that asks BasisArtikel.Equals first and then
 * walks the inverter members in a fixed order, and the == and != operators, the object override
 * and IEquatable all route there. GetHashCode reuses the base hash, which is enough because equal
 * inverters must already have equal base data.
 */
using System;

using Galnelio.Artikel;
using Galnelio.Artikel.Data;
using Galnelio.Artikel.WR.Data;
using Galnelio.Common.Base;
using Galnelio.Common.Data;
using Galnelio.Common.Data.DB;
using Galnelio.Common.Data.Tabelle;
using Galnelio.Typ;
using Galnelio.Artikel.Profil;

namespace Galnelio.Artikel
{
	#region Wechselrichter
	/// <summary>
	/// Inverter article. Reference-type members are copied on construction, so an instance never
	/// shares them with the source it was built from.
	/// </summary>
	[Serializable]
	public partial class Wechselrichter : BasisArtikel, IEquatable<Wechselrichter>, ICloneable
	{
		#region Konstruktor/Destruktor

		/// <summary>
		/// Leaves every reference property null, both counts at zero and both flags false.
		/// XmlSerializer needs this public parameterless constructor to create an instance before
		/// it fills the properties from the element names given in the attributes below.
		/// </summary>
		public Wechselrichter()
			: base()
		{
		}

		/// <summary>
		/// Each reference argument that is null leaves its property null. Every other argument is
		/// copied, so later changes by the caller do not reach this instance.
		/// </summary>
		public Wechselrichter(int p_EinspeisephasenAnzahl,
			int p_MppTAnzahl,
			bool p_LeistungsgrenzenBeachten,
			bool p_IntegrierterDCFreischalter,
			Anschluss p_AnschlussDCOptional,
			Anschluss p_AnschlussDC,
			Anschluss p_AnschlussAC,
			WertMitEinheit p_PBezugFuerLV,
			MppTList p_Mppt,
			WertMitEinheit p_PACNenn,
			WertMitEinheit p_PACMax,
			WertMitEinheit p_PMax,
			WertMitEinheit p_PMin,
			WirkungsgradkurveListe p_Wirkungsgradliste,
			WertMitEinheit p_Europaeischerwirkungsgrad,
			WertMitEinheit p_Maxwirkungsgrad,
			Verluste p_Verluste,
			WechselrichterTechnologie p_WechselrichterTechnologie,
			WechselrichterSerie p_WechselrichterSerie,
			AuslegungArt p_AuslegungArt,
			Sicherung p_SicherungAC,
			BlindleistungsKoeefizient p_BlindleistungsKoeefizient,
			EVUAntrag p_EVUAntrag,
			Aufstellort p_Aufstellort,
			ZusatzArtikelDictionary p_Artikelkombination,
			ZulaessigesPotenzial p_ZulaessigesPotenzial)
			: base()
		{
			// Value-type arguments are assigned directly. The base part comes from the
			// parameterless base constructor, so no base article data is taken from any argument
			// here. UAC, Abmessung and IDCMax have no parameter and stay null until set through
			// their properties.
			EinspeisephasenAnzahl = p_EinspeisephasenAnzahl;
			MppTAnzahl = p_MppTAnzahl;
			LeistungsgrenzenBeachten = p_LeistungsgrenzenBeachten;
			IntegrierterDCFreischalter = p_IntegrierterDCFreischalter;
			// Each reference argument follows the same pattern. The null check comes first because
			// Copy is called on the argument itself and would throw on null, and the copy keeps
			// later changes to the caller's object from reaching this instance.
			if (p_AnschlussDCOptional != null)
			{
				AnschlussDCOptional = p_AnschlussDCOptional.Copy();
			}
			if (p_AnschlussDC != null)
			{
				AnschlussDC = p_AnschlussDC.Copy();
			}
			if (p_AnschlussAC != null)
			{
				AnschlussAC = p_AnschlussAC.Copy();
			}
			if (p_PBezugFuerLV != null)
			{
				PBezugFuerLV = p_PBezugFuerLV.Copy();
			}
			if (p_Mppt != null)
			{
				// The lists are cloned through Clone and cast with "as". A Clone that returned
				// another type would leave the property null rather than throw.
				Mppt = p_Mppt.Clone() as MppTList;
			}
			if (p_PACNenn != null)
			{
				PACNenn = p_PACNenn.Copy();
			}
			if (p_PACMax != null)
			{
				PACMax = p_PACMax.Copy();
			}
			if (p_PMax != null)
			{
				PMax = p_PMax.Copy();
			}
			if (p_PMin != null)
			{
				PMin = p_PMin.Copy();
			}
			if (p_Wirkungsgradliste != null)
			{
				Wirkungsgradliste = p_Wirkungsgradliste.Clone() as WirkungsgradkurveListe;
			}
			if (p_Europaeischerwirkungsgrad != null)
			{
				Europaeischerwirkungsgrad = p_Europaeischerwirkungsgrad.Copy();
			}
			if (p_Maxwirkungsgrad != null)
			{
				Maxwirkungsgrad = p_Maxwirkungsgrad.Copy();
			}
			if (p_Verluste != null)
			{
				Verluste = p_Verluste.Copy();
			}
			if (p_WechselrichterTechnologie != null)
			{
				WechselrichterTechnologie = p_WechselrichterTechnologie.Copy();
			}
			if (p_WechselrichterSerie != null)
			{
				WechselrichterSerie = p_WechselrichterSerie.Copy();
			}
			if (p_AuslegungArt != null)
			{
				AuslegungArt = p_AuslegungArt.Copy();
			}
			if (p_SicherungAC != null)
			{
				SicherungAC = p_SicherungAC.Copy();
			}
			if (p_BlindleistungsKoeefizient != null)
			{
				BlindleistungsKoeffizient = p_BlindleistungsKoeefizient.Copy();
			}
			if (p_EVUAntrag != null)
			{
				EVUAntrag = p_EVUAntrag.Copy();
			}
			if (p_Aufstellort != null)
			{
				Aufstellort = p_Aufstellort.Copy();
			}
			if (p_Artikelkombination != null)
			{
				Artikelkombination = p_Artikelkombination.Clone() as ZusatzArtikelDictionary;
			}
			if (p_ZulaessigesPotenzial != null)
			{
				ZulaessigesPotenzial = p_ZulaessigesPotenzial.Copy();
			}
		}

		/// <summary>
		/// Copy constructor behind Copy and ICloneable.Clone. A null argument yields an instance
		/// with default values instead of throwing.
		/// </summary>
		public Wechselrichter(Wechselrichter p_Wechselrichter)
			: base(p_Wechselrichter ?? new BasisArtikel())
		{
			// The base constructor has already received either the source or a fresh default
			// BasisArtikel, so this check only guards the inverter members. Copying from null
			// therefore gives the same state as the parameterless constructor plus whatever a
			// default BasisArtikel holds.
			if (p_Wechselrichter != null)
			{
				// Only the members set here are carried over. Properties not listed keep their
				// default values in the copy.
				EinspeisephasenAnzahl = p_Wechselrichter.EinspeisephasenAnzahl;
				MppTAnzahl = p_Wechselrichter.MppTAnzahl;
				LeistungsgrenzenBeachten = p_Wechselrichter.LeistungsgrenzenBeachten;
				IntegrierterDCFreischalter = p_Wechselrichter.IntegrierterDCFreischalter;
				if (p_Wechselrichter.AnschlussDCOptional != null)
				{
					AnschlussDCOptional = p_Wechselrichter.AnschlussDCOptional.Copy();
				}
				if (p_Wechselrichter.AnschlussDC != null)
				{
					AnschlussDC = p_Wechselrichter.AnschlussDC.Copy();
				}
				if (p_Wechselrichter.AnschlussAC != null)
				{
					AnschlussAC = p_Wechselrichter.AnschlussAC.Copy();
				}
				if (p_Wechselrichter.PBezugFuerLV != null)
				{
					PBezugFuerLV = p_Wechselrichter.PBezugFuerLV.Copy();
				}
				if (p_Wechselrichter.Mppt != null)
				{
					// The three collection members Mppt, Wirkungsgradliste and Artikelkombination
					// go through Clone rather than Copy. How deep that clone reaches into their
					// items is decided by those list types.
					Mppt = p_Wechselrichter.Mppt.Clone() as MppTList;
				}
				if (p_Wechselrichter.PACNenn != null)
				{
					PACNenn = p_Wechselrichter.PACNenn.Copy();
				}
				if (p_Wechselrichter.PACMax != null)
				{
					PACMax = p_Wechselrichter.PACMax.Copy();
				}
				if (p_Wechselrichter.PMax != null)
				{
					PMax = p_Wechselrichter.PMax.Copy();
				}
				if (p_Wechselrichter.PMin != null)
				{
					PMin = p_Wechselrichter.PMin.Copy();
				}
				if (p_Wechselrichter.Wirkungsgradliste != null)
				{
					Wirkungsgradliste = p_Wechselrichter.Wirkungsgradliste.Clone() as WirkungsgradkurveListe;
				}
				if (p_Wechselrichter.Europaeischerwirkungsgrad != null)
				{
					Europaeischerwirkungsgrad = p_Wechselrichter.Europaeischerwirkungsgrad.Copy();
				}
				if (p_Wechselrichter.Maxwirkungsgrad != null)
				{
					Maxwirkungsgrad = p_Wechselrichter.Maxwirkungsgrad.Copy();
				}
				if (p_Wechselrichter.Verluste != null)
				{
					Verluste = p_Wechselrichter.Verluste.Copy();
				}
				if (p_Wechselrichter.WechselrichterTechnologie != null)
				{
					WechselrichterTechnologie = p_Wechselrichter.WechselrichterTechnologie.Copy();
				}
				if (p_Wechselrichter.WechselrichterSerie != null)
				{
					WechselrichterSerie = p_Wechselrichter.WechselrichterSerie.Copy();
				}
				if (p_Wechselrichter.AuslegungArt != null)
				{
					AuslegungArt = p_Wechselrichter.AuslegungArt.Copy();
				}
				if (p_Wechselrichter.SicherungAC != null)
				{
					SicherungAC = p_Wechselrichter.SicherungAC.Copy();
				}
				if (p_Wechselrichter.BlindleistungsKoeffizient != null)
				{
					BlindleistungsKoeffizient = p_Wechselrichter.BlindleistungsKoeffizient.Copy();
				}
				if (p_Wechselrichter.EVUAntrag != null)
				{
					EVUAntrag = p_Wechselrichter.EVUAntrag.Copy();
				}
				if (p_Wechselrichter.Aufstellort != null)
				{
					Aufstellort = p_Wechselrichter.Aufstellort.Copy();
				}
				if (p_Wechselrichter.Artikelkombination != null)
				{
					Artikelkombination = p_Wechselrichter.Artikelkombination.Clone() as ZusatzArtikelDictionary;
				}
				if (p_Wechselrichter.ZulaessigesPotenzial != null)
				{
					ZulaessigesPotenzial = p_Wechselrichter.ZulaessigesPotenzial.Copy();
				}
				// These three members can be set only through their setters or by XML reading, not
				// through the long constructor. This copy constructor still carries them over, so
				// Copy keeps them.
				if (p_Wechselrichter.UAC != null) UAC = p_Wechselrichter.UAC.Copy();
				if (p_Wechselrichter.Abmessung != null) Abmessung = p_Wechselrichter.Abmessung.Copy();
				if (p_Wechselrichter.IDCMax != null) IDCMax = p_Wechselrichter.IDCMax.Copy();
			}
		}
		#endregion

		#region Oeffentliche Eigenschaften
		/// <summary>
		/// XmlSerializer reads and writes this property under the element name in the attribute,
		/// not under the C# name. Renaming the property leaves stored XML compatible. Changing the
		/// element name means existing XML no longer fills the property, which then keeps its
		/// default.
		/// </summary>
		[System.Xml.Serialization.XmlElement(ElementName = "ANZAHL_EINSPEISEPHASEN")]
		public int EinspeisephasenAnzahl
		{
			get;
			set;
		}

		/// <summary>
		/// Stored on its own next to the Mppt list. Nothing in this class keeps this count in step
		/// with the number of entries in Mppt.
		/// </summary>
		[System.Xml.Serialization.XmlElement(ElementName = "ANZAHL_MPPT")]
		public int MppTAnzahl
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "LEISTUNGSGRENZEN_BEACHTEN")]
		public bool LeistungsgrenzenBeachten
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "INTEGRIERTER_DC_FREISCHALTER")]
		public bool IntegrierterDCFreischalter
		{
			get;
			set;
		}


		[System.Xml.Serialization.XmlElement(ElementName = "ANSCHLUSS_DC_OPTIONAL")]
		public Anschluss AnschlussDCOptional
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "ANSCHLUSS_DC")]
		public Anschluss AnschlussDC
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "ANSCHLUSS_AC")]
		public Anschluss AnschlussAC
		{
			get;
			set;
		}


		[System.Xml.Serialization.XmlElement(ElementName = "BEZUGSLEISTUNG_FUER_LV")]
		public WertMitEinheit PBezugFuerLV
		{
			get;
			set;
		}

		/// <summary>
		/// XmlArray writes one wrapper element named MPPT_LISTE with the list entries inside it.
		/// The element names of the entries are not set here, so they come from the serializer's
		/// defaults for the item type.
		/// </summary>
		[System.Xml.Serialization.XmlArray("MPPT_LISTE")]
		public MppTList Mppt
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "NENNLEISTUNG_AC")]
		public WertMitEinheit PACNenn
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "MAX_LEISTUNG_AC")]
		public WertMitEinheit PACMax
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "MAX_LEISTUNG_DC")]
		public WertMitEinheit PMax
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "MIN_LEISTUNG_DC")]
		public WertMitEinheit PMin
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlArray("ETA_KURVEN")]
		public WirkungsgradkurveListe Wirkungsgradliste
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "EUROPAEISCHER_WIRKUNGSGRAD")]
		public WertMitEinheit Europaeischerwirkungsgrad
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "MAX_WIRKUNGSGRAD")]
		public WertMitEinheit Maxwirkungsgrad
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "VERLUSTE")]
		public Verluste Verluste
		{
			get;
			set;
		}


		[System.Xml.Serialization.XmlElement(ElementName = "WECHSELRICHTER_TECHNOLOGIE")]
		public WechselrichterTechnologie WechselrichterTechnologie
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "WECHSELRICHTER_SERIE")]
		public WechselrichterSerie WechselrichterSerie
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "AUSLEGUNGSART")]
		public AuslegungArt AuslegungArt
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "SICHERUNG_AC")]
		public Sicherung SicherungAC
		{
			get;
			set;
		}

		/// <summary>
		/// The property name is spelled differently from its type and from the constructor
		/// parameter. Only the attribute's element name reaches the XML, so that spelling does not
		/// affect stored data.
		/// </summary>
		[System.Xml.Serialization.XmlElement(ElementName = "BLIND_LEISTUNGSKOEFFIZIENTEN")]
		public BlindleistungsKoeefizient BlindleistungsKoeffizient
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "EVU_ANTRAG")]
		public EVUAntrag EVUAntrag
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "AUFSTELL_ORT")]
		public Aufstellort Aufstellort
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "ARTIKEL_KOMBINATION")]
		public ZusatzArtikelDictionary Artikelkombination
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "ZULAESSIGES_POTENZIAL")]
		public ZulaessigesPotenzial ZulaessigesPotenzial
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "SPANNUNG_AC")]
		public Ausgangsspannung UAC
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "ABMESSUNG")]
		public Abmessung Abmessung
		{
			get;
			set;
		}

		[System.Xml.Serialization.XmlElement(ElementName = "MAX_STROM_DC")]
		public WertMitEinheit IDCMax
		{
			get;
			set;
		}
		#endregion

		#region Öffentliche Methoden
		/// <summary>
		/// Kopiert das Objekt und gibt eine Kopie zurück
		/// </summary>
		public Wechselrichter Copy()
		{
			// Deep in the sense of the constructor above: each member is copied through its own
			// Copy or Clone.
			return new Wechselrichter(this);
		}

		/// <summary>
		/// Prüft ob die beiden Werte übereinstimmen
		/// </summary>
		/// <param name="p_ObjA">Zu prüfendes Objekt A</param>
		/// <param name="p_ObjB">Zu prüfendes Objekt B</param>
		public new static bool Equals(object p_ObjA, object p_ObjB)
		{
			// The base article comparison runs first. Any difference there, including one side
			// being null, decides the result without looking at inverter data.
			if (BasisArtikel.Equals(p_ObjA, p_ObjB) == false)
			{
				return false;
			}
			// When A is not an inverter (null included), the base comparison alone has decided, so
			// equal base data counts as equal.
			if ((p_ObjA is Wechselrichter) == false)
			{
				return true;
			}
			// From here on, each member is compared with its type's own != operator. The first
			// difference ends the check.
			Wechselrichter left = p_ObjA as Wechselrichter;
			Wechselrichter right = p_ObjB as Wechselrichter;
			// Worked case: two inverters with equal base data, EinspeisephasenAnzahl 3 and 3, and
			// MppTAnzahl 2 and 1 return false at the MppTAnzahl check, and no later member is
			// read.
			if (left.EinspeisephasenAnzahl != right.EinspeisephasenAnzahl)
			{
				return false;
			}
			if (left.MppTAnzahl != right.MppTAnzahl)
			{
				return false;
			}
			if (left.LeistungsgrenzenBeachten != right.LeistungsgrenzenBeachten)
			{
				return false;
			}
			if (left.IntegrierterDCFreischalter != right.IntegrierterDCFreischalter)
			{
				return false;
			}
			// For class-typed members, != uses whatever operator the member's type defines. If a
			// type defines none, C# compares references, and a member copied through Copy then
			// counts as different from its source.
			if (left.AnschlussDCOptional != right.AnschlussDCOptional)
			{
				return false;
			}
			if (left.AnschlussDC != right.AnschlussDC)
			{
				return false;
			}
			if (left.AnschlussAC != right.AnschlussAC)
			{
				return false;
			}
			if (left.PBezugFuerLV != right.PBezugFuerLV)
			{
				return false;
			}
			// The collection members follow the same rule. Their item contents are compared only
			// if the list types define != in that way; otherwise only the references are compared.
			if (left.Mppt != right.Mppt)
			{
				return false;
			}
			if (left.PACNenn != right.PACNenn)
			{
				return false;
			}
			if (left.PACMax != right.PACMax)
			{
				return false;
			}
			if (left.PMax != right.PMax)
			{
				return false;
			}
			if (left.PMin != right.PMin)
			{
				return false;
			}
			if (left.Wirkungsgradliste != right.Wirkungsgradliste)
			{
				return false;
			}
			if (left.Europaeischerwirkungsgrad != right.Europaeischerwirkungsgrad)
			{
				return false;
			}
			if (left.Maxwirkungsgrad != right.Maxwirkungsgrad)
			{
				return false;
			}
			if (left.Verluste != right.Verluste)
			{
				return false;
			}
			if (left.WechselrichterTechnologie != right.WechselrichterTechnologie)
			{
				return false;
			}
			if (left.WechselrichterSerie != right.WechselrichterSerie)
			{
				return false;
			}
			if (left.AuslegungArt != right.AuslegungArt)
			{
				return false;
			}
			if (left.SicherungAC != right.SicherungAC)
			{
				return false;
			}
			if (left.BlindleistungsKoeffizient != right.BlindleistungsKoeffizient)
			{
				return false;
			}
			if (left.EVUAntrag != right.EVUAntrag)
			{
				return false;
			}
			if (left.Aufstellort != right.Aufstellort)
			{
				return false;
			}
			if (left.Artikelkombination != right.Artikelkombination)
			{
				return false;
			}
			if (left.ZulaessigesPotenzial != right.ZulaessigesPotenzial)
			{
				return false;
			}
			// UAC, Abmessung and IDCMax take part in equality as well. Two inverters built by the
			// long constructor from identical arguments both hold null in these three and so still
			// match here.
			if (left.UAC != right.UAC)
			{
				return false;
			}
			if (left.Abmessung != right.Abmessung)
			{
				return false;
			}
			if (left.IDCMax != right.IDCMax)
			{
				return false;
			}
			// Reached only when the base comparison and every inverter member checked above have
			// matched.
			return true;
		}

		/// <summary>
		/// Both operators go through the static Equals, so comparing null operands does not throw
		/// here.
		/// </summary>
		public static bool operator ==(Wechselrichter p_ObjA, Wechselrichter p_ObjB)
		{
			// Because == runs the full member comparison, code that needs a plain reference or
			// null check on Wechselrichter variables should use ReferenceEquals or cast to object.
			// Otherwise each such check walks all members.
			return Equals(p_ObjA, p_ObjB);
		}

		public static bool operator !=(Wechselrichter p_ObjA, Wechselrichter p_ObjB)
		{
			// Defined as the negation of the same call, so == and != can never both be true for
			// one pair of operands.
			return Equals(p_ObjA, p_ObjB) == false;
		}

		/// <summary>
		/// Prüft, ob das Übergebene Objekt mit der Instanz übereinstimmt
		/// </summary>
		/// <param name="obj">Das zu prüfende Objekt</param>
		public override bool Equals(object obj)
		{
			// Any object that is not an inverter becomes null and is then judged by the base
			// comparison.
			return Equals(this, obj as Wechselrichter);
		}

		/// <summary>
		/// Gibt den Hashcode der Instanz zurück
		/// </summary>
		public override int GetHashCode()
		{
			// Equality always requires equal base data, so the base hash stays consistent with
			// this Equals.
			return base.GetHashCode();
		}
		#endregion

		#region IEquatable
		/// <summary>
		/// Implements IEquatable&lt;Wechselrichter&gt; for typed callers such as generic
		/// collections. The argument, null included, goes to the static Equals, which decides in
		/// the same way as for object arguments.
		/// </summary>
		public new bool Equals(Wechselrichter other)
		{
			return Equals(this, other);
		}
		#endregion

		#region ICloneable
		/// <summary>
		/// Returns a typed copy through Copy.
		/// </summary>
		object ICloneable.Clone()
		{
			// This is an explicit interface implementation, so Clone is reachable only through an
			// ICloneable reference and returns object. Code holding a Wechselrichter calls Copy
			// and gets the typed result directly.
			return Copy();
		}
		#endregion
	}
	#endregion
}
