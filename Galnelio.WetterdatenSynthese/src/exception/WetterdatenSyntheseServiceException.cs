/*
 * Declares an abstract base exception for the service and one concrete subclass without members
 * that can be caught through the base.
 */
namespace Galnelio.WetterdatenSynthese.exception
{
    public abstract class WetterdatenSyntheseServiceException : global::System.Exception
    {
    }

    public class InjectionNotSetWetterdatenSyntheseServiceException : global::Galnelio.WetterdatenSynthese.exception.WetterdatenSyntheseServiceException
    {
    }
}
