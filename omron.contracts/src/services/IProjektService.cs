/*
 * Declares how the project is filled: an IWechselrichterM list, the Land, the project name, the
 * Standort from the generator screen model, and one IGeneratorM for each of three generator slots,
 * each slot with its own setter. SetLand is the only setter with no argument.
 */
using System.Collections.Generic;
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IProjektService
  {
    void SetWechselrichter(IList<IWechselrichterM> p_WechselrichterListe);
    void SetLand();
    void SetProjektnamen(string p_Projekname);
    void SetStandort(IGeneratorOberflaecheM p_GeneratorOberflaecheM);
    void SetGeneratorenEins(IGeneratorM p_GeneratorM);
    void SetGeneratorenZwei(IGeneratorM p_GeneratorM);
    void SetGeneratorenDrei(IGeneratorM p_GeneratorM);
  }
}
