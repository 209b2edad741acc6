/*
 * Hands out the IDiagrammM model through GetModel.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
    public interface IDiagrammService
    {
        IDiagrammM GetModel();
    }
}
