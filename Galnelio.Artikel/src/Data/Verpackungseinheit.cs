/*
 * Describes a packaging unit by a price and a quantity with a unit, serialized as
 * VERPACKUNGSEINHEIT with PREIS and ANZAHL child elements. Both filling constructors store the
 * results of Preis.Copy and WertMitEinheit.Copy rather than the references they are handed, and
 * they skip any null part. Equality requires both Preis and Wert to match under those types' own
 * != operators. The hash code combines the two member hashes with XOR, and a null member
 * contributes 0.
 */
using Galnelio.Common.Data;
using Galnelio.Typ;
using System;
using System.Xml.Serialization;



namespace Galnelio.Artikel.Data
{
	/// <summary>
	///  Verpackungseinheit, die einen Artikel enthält
	/// </summary>
	[XmlRoot( ElementName="VERPACKUNGSEINHEIT" )]
	[Serializable]
	public class Verpackungseinheit : IEquatable<Verpackungseinheit>, ICloneable
	{
		#region CREATOR 
		/// <inheritdoc cref="Common.Data.Allg.Artikel.Verpackungseinheit"/>
		public Verpackungseinheit()
		{
		}

		/// <inheritdoc cref="Common.Data.Allg.Artikel.Verpackungseinheit"/>
		public Verpackungseinheit(
				Preis p_Preis,
				double p_Anzahl,
				Unit p_Einheit )
		{
			if( p_Preis != null )
			{
				Preis = p_Preis.Copy();
			}

			// Wert is created here even when no price is given, so an instance built by this
			// constructor always has a non-null Wert.
			Wert = new WertMitEinheit( p_Anzahl, p_Einheit );
		}


		/// <inheritdoc cref="Common.Data.Allg.Artikel.Verpackungseinheit"/>
		public Verpackungseinheit( Verpackungseinheit p_VerpackungsEinheit )
		{
			if( p_VerpackungsEinheit != null )
			{
				if( p_VerpackungsEinheit.Preis != null )
				{
					Preis = p_VerpackungsEinheit.Preis.Copy();
				}
				if( p_VerpackungsEinheit.Wert != null )
				{
					// A null Preis or Wert in the source stays null in the copy instead of being
					// created empty.
					Wert = p_VerpackungsEinheit.Wert.Copy();
				}
			}
		}
		#endregion

		#region Methods 

		/// <summary>
		///  Preis
		/// </summary>
		[XmlElement( ElementName="PREIS" )]
		public Preis Preis { get; set; }

		/// <summary>
		///  Anzahl
		/// </summary>
		[XmlElement( ElementName="ANZAHL" )]
		public WertMitEinheit Wert { get; set; }
		#endregion

		#region Clone / Copy / Equals 

		/// <summary>
		///  Vergleichsmethode
		/// </summary>
		public static bool Equals( Verpackungseinheit p_ObjA, Verpackungseinheit p_ObjB )
		{
			if( ( (object)p_ObjA == null ) && ( (object)p_ObjB == null ) )
			{
				return true;
			}
			else if( (object)p_ObjA == null )
			{
				return false;
			}
			else if( (object)p_ObjB == null )
			{
				return false;
			}

			// This uses the != operator of Preis, so whether two prices count as equal is decided
			// by that type.
			if( p_ObjA.Preis != p_ObjB.Preis )
			{
				return false;
			}

			if( p_ObjA.Wert != p_ObjB.Wert )
			{
				return false;
			}

			return true;
		}


		/// <summary>
		///  Kopiert diese Instanz
		/// </summary>
		public Verpackungseinheit Copy()
		{
			return new Verpackungseinheit( this );
		}


		#region Operators 

		/// <inheritdoc/>
		public static bool operator ==( Verpackungseinheit p_ObjA, Verpackungseinheit p_ObjB )
		{
			return Equals( p_ObjA, p_ObjB );
		}


		/// <inheritdoc/>
		public static bool operator !=( Verpackungseinheit p_ObjA, Verpackungseinheit p_ObjB )
		{
			return !Equals( p_ObjA, p_ObjB );
		}
		#endregion

		#region Generic 

		/// <inheritdoc/>
		public override bool Equals( object obj )
		{
			return Equals( this, obj as Verpackungseinheit );
		}


		/// <inheritdoc/>
		public override int GetHashCode()
		{
			// A null member contributes 0, so an instance with both members null hashes to 0. For
			// example, member hashes of 6 and 3 give 6 ^ 3 = 5.
			int hashPreis = ( (object)Preis == null ) ? 0 : Preis.GetHashCode();
			int hashWert = ( (object)Wert == null ) ? 0 : Wert.GetHashCode();
			return hashPreis ^ hashWert;
		}


		/// <inheritdoc/>
		public object Clone()
		{
			return Copy();
		}


		/// <inheritdoc/>
		public bool Equals( Verpackungseinheit other )
		{
			return Equals( this, other );
		}
		#endregion
		#endregion
	}
}
