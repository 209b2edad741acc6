/*
 * Same shape as IKategorie, with Id, ParentId and string-keyed names, but without XML
 * serialization.
 */
using System;
using System.Collections.Generic;

namespace omron.contracts.models
{
    public interface IKategorieM
    {
        String                    Id       { get; set; }
        String                    ParentId { get; set; }
        IDictionary<String,String> Names   { get; set; }
    }
}
