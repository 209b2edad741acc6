/*
 * Holds three optional voltage values, UNenn, UMin and UMax, each a WertMitEinheit serialized
 * under its own element. The constructors copy each non-null value through WertMitEinheit.Copy and
 * leave any missing value null. Two instances are equal only when all three values match pairwise
 * under WertMitEinheit's != operator. The hash code is taken from UNenn alone.
 */
using System;
using System.Xml.Serialization;
using System.Xml;

using Galnelio.Common.Data;



namespace Galnelio.Artikel.WR.Data
{
	/// <summary>
	///  Ausgangsspannung WR
	/// </summary>
	[Serializable]
	public class Ausgangsspannung : IEquatable<Ausgangsspannung>, ICloneable
	{
		#region CTOR 
		/// <summary>
		/// Leaves all three values null. XmlSerializer requires a public parameterless constructor
		/// to create the instance before it fills the properties.
		/// </summary>
		public Ausgangsspannung( )
		{
		} 
			
		/// <summary>
		/// Any argument may be null, and the matching property then stays null rather than holding
		/// an empty value.
		/// </summary>
		public Ausgangsspannung(
					 WertMitEinheit p_UNenn			 
					,WertMitEinheit p_UMin			 
					,WertMitEinheit p_UMax			 
		)
		{
			if( p_UNenn != null )
			{
				UNenn = p_UNenn.Copy();
			}
			
			if( p_UMin != null )
			{
				UMin = p_UMin.Copy();
			}
			
			if( p_UMax != null )
			{
				UMax = p_UMax.Copy();
			}
		}
		
		
		/// <summary>
		/// A null source gives an instance with all three values null.
		/// </summary>
		public Ausgangsspannung( Ausgangsspannung p_Ausgangsspannung )
		{
			if( p_Ausgangsspannung != null )
			{
				if( p_Ausgangsspannung.UNenn != null )
				{
					UNenn = p_Ausgangsspannung.UNenn.Copy();
				}
				
				if( p_Ausgangsspannung.UMin != null )
				{
					UMin = p_Ausgangsspannung.UMin.Copy();
				}
				
				if( p_Ausgangsspannung.UMax != null )
				{
					UMax = p_Ausgangsspannung.UMax.Copy();
				}
			}
		}
		#endregion

		#region Methods 

		[XmlElement( ElementName="UNENN" )]
		public WertMitEinheit UNenn { get; set; } 

		[XmlElement( ElementName="UMIN" )]
		public WertMitEinheit UMin { get; set; } 

		[XmlElement( ElementName="UMAX" )]
		public WertMitEinheit UMax { get; set; } 
		#endregion

		#region Clone / Copy / Equals 

		/// <summary>
		///  Vergleichsmethode
		/// </summary>
		public static bool Equals( Ausgangsspannung p_ObjA, Ausgangsspannung p_ObjB )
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
			
			// The values are compared in the order UNenn, UMin, UMax, and the first mismatch
			// returns false.
			if( p_ObjA.UNenn != p_ObjB.UNenn )
			{
				return false;
			}
			
			if( p_ObjA.UMin != p_ObjB.UMin )
			{
				return false;
			}
			
			if( p_ObjA.UMax != p_ObjB.UMax )
			{
				return false;
			}
			
			return true;
		}


		/// <summary>
		///  Kopiert diese Instanz
		/// </summary>
		public Ausgangsspannung Copy()
		{
			return new Ausgangsspannung( this ); 
		}

		#region Operators 

		/// <inheritdoc/>
		public static bool operator ==( Ausgangsspannung p_ObjA, Ausgangsspannung p_ObjB )
		{
			return Equals( p_ObjA, p_ObjB );
		}

		
		/// <inheritdoc/>
		public static bool operator !=( Ausgangsspannung p_ObjA, Ausgangsspannung p_ObjB )
		{
			return !Equals( p_ObjA, p_ObjB ); 
		}
		#endregion

		#region Generic 

		/// <inheritdoc/>
		public override bool Equals( object obj )
		{
			return Equals( this, obj as Ausgangsspannung );
		}

		
		/// <inheritdoc/>
		public override int GetHashCode()
		{
			// Only UNenn feeds the hash. Equal instances always share UNenn and therefore their
			// hash, while instances that differ only in UMin or UMax collide.
			return ((object)UNenn == null) ? 0 : UNenn.GetHashCode();
		}

		
		/// <inheritdoc/>
		public bool Equals(Ausgangsspannung other)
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
