namespace Galnelio.Artikel
{
	#region #### Enums ####
	/// <summary>
	/// Die Einstellungen der Konvertierung
	/// </summary>
	[System.Flags]
	public enum Einstellungen
	{
		/// <summary>
		/// Ein Klartext
		/// </summary>
		Klartext = 0x001,
		/// <summary>
		/// Verschlüsselt
		/// </summary>
		Verschluesselt = 0x002,
		/// <summary>
		/// Komprimiert
		/// </summary>
		Komprimiert = 0x004,
	}
	#endregion
}
