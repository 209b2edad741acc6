/*
 * Records which electrical potentials are permitted, positive, negative or alternating, as three
 * independent flags, each serialized as its own element. The filling constructor sets the flags
 * directly. The copy constructor takes them from another instance and leaves all three false when
 * that instance is null. Equality requires all three flags to match, and the hash code packs them
 * into the low three bits. Copy and Clone both go through the copy constructor.
 */
using System;
using System.Xml.Serialization;

using Galnelio.Common.Data;



namespace Galnelio.Artikel.WR.Data
{
	/// <summary>
	/// Spezifikation zulässiger Potenziale 
	/// (positiv, negativ, wechselnd)
	/// </summary>
	[Serializable]
	public class ZulaessigesPotenzial :IEquatable<ZulaessigesPotenzial>, ICloneable
	{
		#region CREATOR 
		/// <summary>
		/// All three flags start false, so a default instance permits no potential. XmlSerializer
		/// also needs this parameterless constructor.
		/// </summary>
		public ZulaessigesPotenzial( )
		{
		} 
			
		/// <summary>
		/// The arguments map in order to the positive, negative and alternating flags.
		/// </summary>
		public ZulaessigesPotenzial(
					bool p_PotentialPositivZulaessig			 
					,bool p_PotentialNegativZulaessig			 
					,bool p_PotentialWechselndZulaessig			 
		)
		{
			PotentialPositivZulaessig = p_PotentialPositivZulaessig;
			PotentialNegativZulaessig = p_PotentialNegativZulaessig;
			PotentialWechselndZulaessig = p_PotentialWechselndZulaessig;
		}


		/// <summary>
		/// The flags are plain bools, so copying them is enough to make the new instance
		/// independent of the source.
		/// </summary>
		public ZulaessigesPotenzial( ZulaessigesPotenzial p_ZulaessigesPotenzial )
		{
			if( p_ZulaessigesPotenzial != null )
			{
				PotentialPositivZulaessig = p_ZulaessigesPotenzial.PotentialPositivZulaessig;
				PotentialNegativZulaessig = p_ZulaessigesPotenzial.PotentialNegativZulaessig;
				PotentialWechselndZulaessig = p_ZulaessigesPotenzial.PotentialWechselndZulaessig;
			}
		}
		#endregion

		#region Methods 

		/// <summary>
		///  Positives Potenzial ist zulässig
		/// </summary>
		[XmlElement( ElementName="POTENTIAL_POSITIV_ZULAESSIG" )]
		public bool PotentialPositivZulaessig { get; set; } 

		/// <summary>
		///  Negatives Potenzial ist zulässig
		/// </summary>
		[XmlElement( ElementName="POTENTIAL_NEGATIV_ZULAESSIG" )]
		public bool PotentialNegativZulaessig { get; set; } 

		/// <summary>
		///  Wechselndes Potenzial ist zulässig
		/// </summary>
		[XmlElement( ElementName="POTENTIAL_WECHSELND_ZULAESSIG" )]
		public bool PotentialWechselndZulaessig { get; set; } 
		#endregion

		#region Clone / Copy / Equals 

		/// <summary>
		///  Vergleichsmethode
		/// </summary>
		public static bool Equals( ZulaessigesPotenzial p_ObjA, ZulaessigesPotenzial p_ObjB )
		{
			// The casts to object keep these checks from calling the overloaded == operator and
			// recursing into this method.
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
			
			if( p_ObjA.PotentialPositivZulaessig != p_ObjB.PotentialPositivZulaessig )
			{
				return false;
			}
			
			if( p_ObjA.PotentialNegativZulaessig != p_ObjB.PotentialNegativZulaessig )
			{
				return false;
			}
			
			if( p_ObjA.PotentialWechselndZulaessig != p_ObjB.PotentialWechselndZulaessig )
			{
				return false;
			}
			
			return true;
		}


		/// <summary>
		///  Kopiert diese Instanz
		/// </summary>
		public ZulaessigesPotenzial Copy()
		{
			return new ZulaessigesPotenzial( this ); 
		}

		#region Operators 

		/// <inheritdoc/>
		public static bool operator ==( ZulaessigesPotenzial p_ObjA, ZulaessigesPotenzial p_ObjB )
		{
			return Equals( p_ObjA, p_ObjB );
		}

		
		/// <inheritdoc/>
		public static bool operator !=( ZulaessigesPotenzial p_ObjA, ZulaessigesPotenzial p_ObjB )
		{
			return !Equals( p_ObjA, p_ObjB ); 
		}
		#endregion

		#region Generic 

		/// <inheritdoc/>
		public override bool Equals( object obj )
		{
			return Equals( this, obj as ZulaessigesPotenzial );
		}

		
		/// <inheritdoc/>
		public override int GetHashCode()
		{
			// Positive sets bit 1, negative sets bit 2 and alternating sets bit 4. For example,
			// positive and alternating without negative gives 1 | 4 = 5. All eight flag
			// combinations map one to one onto 0 through 7, so unequal instances never share a
			// hash.
			return ( PotentialPositivZulaessig ? 1 : 0 ) | ( PotentialNegativZulaessig ? 2 : 0 ) | ( PotentialWechselndZulaessig ? 4 : 0 );
		}

		
		/// <inheritdoc/>
		public bool Equals(ZulaessigesPotenzial other)
		{
			return Equals( this, other );
		}

		
		/// <inheritdoc/>
		public object Clone()
		{
			return Copy();
		}
		#endregion
		#endregion
	}
}
