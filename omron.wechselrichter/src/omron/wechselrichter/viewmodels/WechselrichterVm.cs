/*
 * Extends the data-sheet row with catalogue data. When a model is assigned, the matching catalogue
 * article is looked up by article number, and the image path and whether a data-sheet link exists
 * come from it. The data-sheet command is enabled only while that link exists, and it is
 * re-evaluated after each assignment. Each selection change made through Checked is published
 * together with the model.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;

namespace omron.wechselrichter.viewmodels
{
    /// <summary>
    /// Eine Zeile der Wechselrichterliste: die Daten des Datenblatts, dazu Bild und Link zum Datenblatt
    /// aus dem Katalog. Jede Änderung der Auswahl wird als WechselrichterAuswahlChangedEvent gemeldet.
    /// </summary>
    public class WechselrichterVm : WechselrichterDatenblattVm, IWechselrichterVm
    {
        private readonly IEventAggregator m_EventAggregator;
        private readonly IWechselrichterService m_WechselrichterService;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly DelegateCommand m_DatenblattCommand;
        private Galnelio.Artikel.Wechselrichter m_Artikel;

        public WechselrichterVm(IEventAggregator p_EventAggregator, IWechselrichterService p_WechselrichterService, IVerwaltungsService p_VerwaltungsService)
            : base(p_EventAggregator)
        {
            m_EventAggregator = p_EventAggregator;
            m_WechselrichterService = p_WechselrichterService;
            m_VerwaltungsService = p_VerwaltungsService;
            // CanExecute is HatDatenblatt, which depends on m_Artikel, so FuelleModel has to raise
            // CanExecuteChanged whenever it changes the article.
            m_DatenblattCommand = new DelegateCommand(ZeigeDatenblatt, HatDatenblatt);
        }

        protected override void OnCheckedChanged()
        {
            // Publishes the model itself, so subscribers read the new Checked value and the
            // article number from it.
            m_EventAggregator.GetEvent<WechselrichterAuswahlChangedEvent>().Publish(m_Model);
        }

        /// <summary>
        /// Übernimmt das Modell und sucht seinen Artikel im Katalog (für Bild und Datenblatt).
        /// </summary>
        public override void FuelleModel(IWechselrichterM p_Model)
        {
            // ArtikelnummerSolS must equal the model's article number exactly; with no match the
            // article is null, which hides both image and link. The lookup runs before the base
            // call so that its notification for all properties already sees the new article.
            m_Artikel = p_Model == null ? null : m_VerwaltungsService.GetWechselrichterDatenbank()
                .FirstOrDefault(p_Wr => p_Wr.Artikelnummer.ArtikelnummerSolS.Equals(p_Model.Artikelnummer));
            base.FuelleModel(p_Model);
            m_DatenblattCommand.RaiseCanExecuteChanged();
        }

        private bool HatDatenblatt()
        {
            return m_Artikel != null && m_Artikel.Container != null && m_Artikel.Container.ContainsKey("Datenblattlink");
        }

        private void ZeigeDatenblatt()
        {
            m_WechselrichterService.ZeigeDatenblatt(m_Model.Artikelnummer, CultureInfo.CurrentUICulture);
        }

        public ICommand DatenblattCommand
        {
            get { return m_DatenblattCommand; }
        }

        public bool HatDcFreischalter
        {
            get { return m_Model != null && m_Model.HatDcFreischalter; }
        }

        /// <summary>
        /// Pfad des Artikelbilds aus dem Katalog, leer ohne Bild.
        /// </summary>
        public string Bild
        {
            // A null at any level gives an empty path rather than null.
            get { return m_Artikel != null && m_Artikel.Image != null && m_Artikel.Image.Pfad != null ? m_Artikel.Image.Pfad : String.Empty; }
        }

        public Visibility DatenblattLinkVisibility
        {
            // Uses the same check as the command, so the link is hidden exactly when the command
            // is disabled.
            get { return HatDatenblatt() ? Visibility.Visible : Visibility.Collapsed; }
        }
    }
}
