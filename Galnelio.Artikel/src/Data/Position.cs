/*
 * Wraps a single integer position for XML serialization, written as a POSITION element under a
 * POSITION root. Equality is by value: the static Equals compares Pos and treats two nulls as
 * equal, and the == and != operators, the object override and IEquatable all route through it.
 * Copy and Clone both build a new instance through the copy constructor.
 */
using System;
using System.Xml;
using System.Xml.Serialization;



namespace Galnelio.Artikel.Data
{
	[XmlRoot( ElementName="POSITION" )]
	[Serializable]
	public class Position : IEquatable<Position>, ICloneable
	{
		#region CREATOR 
		/// <inheritdoc cref="Common.Data.Allg.Artikel.Position"/>
		public Position()
		{
		}


		public Position( int p_Pos )
		{
			Pos = p_Pos;
		}


		/// <inheritdoc cref="Common.Data.Allg.Artikel.Position"/>
		public Position( Position p_Position )
		{
			// A null source leaves Pos at its default of 0, the same result as the parameterless
			// constructor.
			if( p_Position != null )
			{
				Pos = p_Position.Pos;
			}
		}
		#endregion

		#region Methods 

		/// <summary>
		///  Beschreibung der Position
		/// </summary>
		[XmlElement( ElementName="POSITION" )]
		public int Pos { get; set; }
		#endregion

		#region Clone / Copy / Equals 

		/// <summary>
		///  Vergleichsmethode
		/// </summary>
		public static bool Equals( Position p_ObjA, Position p_ObjB )
		{
			// The casts to object keep these null checks from calling the overloaded == operator,
			// which would recurse back into this method.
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

			if( p_ObjA.Pos != p_ObjB.Pos )
			{
				return false;
			}

			return true;
		}


		/// <summary>
		///  Kopiert diese Instanz
		/// </summary>
		public Position Copy()
		{
			return new Position( this );
		}


		#region Operators 

		/// <inheritdoc/>
		public static bool operator ==( Position p_ObjA, Position p_ObjB )
		{
			return Equals( p_ObjA, p_ObjB );
		}


		/// <inheritdoc/>
		public static bool operator !=( Position p_ObjA, Position p_ObjB )
		{
			return !Equals( p_ObjA, p_ObjB );
		}
		#endregion

		#region Generic 

		/// <inheritdoc/>
		public override bool Equals( object obj )
		{
			// An argument that is not a Position becomes null through the as cast, and because
			// this is never null, the comparison returns false.
			return Equals( this, obj as Position );
		}


		/// <inheritdoc/>
		public override int GetHashCode()
		{
			return base.GetHashCode();
		}


		/// <inheritdoc/>
		public bool Equals( Position other )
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
