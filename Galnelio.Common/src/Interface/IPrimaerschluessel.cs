namespace Galnelio.Common.Interface
{
	/// <summary>
	/// Primärschlüssel eines Datenbankobjekts; Gleichheit über Equals.
	/// </summary>
	public interface IPrimaerschluessel
	{
	}

	/// <summary>
	/// Ein Objekt, das über einen Primärschlüssel gefunden wird.
	/// </summary>
	public interface IPrimaerschluesselObjekt
	{
		IPrimaerschluessel getPrimaerschluessel();
	}
}
