/*
 * Declares what the result screen can ask of its service: the screen's model, storing and reading
 * back a DataList of Verschaltung results, choosing a Data combination from such a list, computing
 * or reading an IErtrag, and drawing diagrams for a given IWechselrichter, IPVModul, MPP index and
 * string layout. Six members wrap their result in an IAntwortObjekt. HasErtrag tells whether an
 * IErtrag is present, and SetErtragNeuBerechnen passes a bool flag to the service.
 */
using System.Collections.Generic;
using Image = System.Drawing.Image;
using System.Windows;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.models;
using omron.contracts.viewmodels;
using Galnelio.Auslegung.Kombination;
using Galnelio.Interface.Elektrik;

namespace omron.contracts.services
{
  public interface IErgebnisOberflaecheService
  {
    IErgebnisOberflaecheM GetModel();

    IAntwortObjekt SetVerschaltungsErgebnis(DataList p_Ergebnis);

    IAntwortObjekt<DataList> GetVerschaltungsErgebnis();

    IAntwortObjekt<Image> GetDiagramm(DiagrammArt p_Art, IWechselrichter p_Wechselrichter, IPVModul p_Modul, int p_Mpp,
                                      int p_AnzStraenge, int p_AnzModuleProStrang, double p_Width, double p_Height);

    IAntwortObjekt<IErtrag> CalcErtrag();

    IAntwortObjekt<IErtrag> CalcErtrag(Data p_Kombination);

    IAntwortObjekt<IErtrag> GetErtag();

    bool HasErtrag();

    /// <summary>
    /// Returns nothing directly: the caller passes seven List&lt;Point&gt; variables and two Point
    /// variables by ref, and the results come back in them. Module and string counts are double
    /// here, although GetDiagramm takes them as int.
    /// </summary>
    void GetDiagrammPunkte(IPVModul p_Modul, IWechselrichter p_Wechselrichter, double p_AnzModuleProStrang,
                           double p_AnzStraenge, int p_Mpp, ref List<Point> p_PunkteMax, ref List<Point> p_Punkte25,
                           ref List<Point> p_PunkteMin, ref List<Point> p_Limit, ref List<Point> p_PuPunkteMax,
                           ref List<Point> p_PuPunkte25, ref List<Point> p_PuPunkteMin, ref Point p_Rated,
                           ref Point p_Recommended);

    Data GetOptimaleKombination();

    Data GetOptimaleKombination(DataList p_Ergebnis);

    void SetErtragNeuBerechnen(bool p_NeuBerechnen);
  }
}
