#region #### using ####
using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;
using Galnelio.Common.Base;
#endregion

namespace Galnelio.Artikel.Data
{
	#region #### Class LaenderfreigabeDictionary ####
	/// <summary>
	/// Die Ländereinstellungen
	/// </summary>
	[Serializable()]
	public class LaenderfreigabeDictionary : Dictionary<CultureInfo, Freigabe>
	{
		#region #### Construct ####

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="LaenderfreigabeDictionary"/>
		/// </summary>
		public LaenderfreigabeDictionary() { }

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="LaenderfreigabeDictionary"/>
		/// </summary>
		/// <param name="p_Laenderfreigabe">Das Dictionary</param>
		public LaenderfreigabeDictionary(LaenderfreigabeDictionary p_Laenderfreigabe) :
			base(p_Laenderfreigabe) { }
		#endregion
		#region #### überladene Funktionen ####
		/// <summary>
		/// Erstellt eine Kopie des Objektes
		/// </summary>
		/// <returns>Die kopierte Instanz</returns>
		public override object Clone()
		{
			// The copy is handed to the base copying constructor, so the new dictionary holds the
			// same culture-to-approval entries without sharing the dictionary object.
			return new LaenderfreigabeDictionary(this);
		}
		#endregion

		#region #### Funktionen ####
		/// <summary>
		/// Holt die Länderfreigabe anhand der Kultur
		/// </summary>
		/// <param name="p_Cult">die gewünschte Kultur</param>
		/// <returns>Die Länderfreigabe</returns>
		public Freigabe GetFreigabe(CultureInfo p_Cult)
		{
			// The lookup goes by the culture key in Liste; what happens for a culture without an
			// entry depends on Liste's indexer.
			return Liste[p_Cult];
		}
		#endregion
	}
	#endregion
}
