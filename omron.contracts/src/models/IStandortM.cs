/*
 * Same shape as IStandort, with Id, RohdatenId, KategorieId and string-keyed names, but without
 * XML serialization.
 */
using System;
using System.Collections.Generic;

namespace omron.contracts.models
{
    public interface IStandortM
    {
        String                    Id          { get; set; }
        String                    RohdatenId  { get; set; }
        String                    KategorieId { get; set; }
        IDictionary<String,String> Names       { get; set; }
    }
}
