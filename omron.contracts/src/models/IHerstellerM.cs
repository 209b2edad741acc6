/*
 * Same Id and Name as IHersteller, without XML serialization.
 */
using System;

namespace omron.contracts.models
{
    public interface IHerstellerM
    {
        String Id   { get; set; }
        String Name { get; set; }
    }
}
