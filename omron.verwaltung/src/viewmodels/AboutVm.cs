/*
 * View model for the About dialog. It exposes a lazily read application version and four commands:
 * three open the terms of use, the contact website or the email resource, and one asks the menu
 * service to close the dialog. The commands are built once in the constructor through
 * initCommands. Each link command sets a shared flag that makes the next close request do nothing
 * but clear that flag.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.verwaltung.Properties;

namespace omron.verwaltung.viewmodels
{
   /// <summary>
   /// ViewModel zur Darstellung des About-Fensters
   /// </summary>
   public class AboutVm : NotificationObject, IAboutVm
   {
      #region Fields (5) 

      private readonly IVerwaltungsService m_VerwaltungsService;
      private readonly IMenueService       m_MenueService;
      private ICommand                     m_NutzungsbedingungenCommand;
      private ICommand                     m_ContactWebsiteCommand;
      private ICommand                     m_ContactEmailCommand;
      private ICommand                     m_CloseCommmand;
      private string                       m_Version;
      /// <summary>
      /// Set by each link command and cleared by ExecuteClose. While it is set, a close request is
      /// swallowed instead of closing the dialog.
      /// </summary>
      private bool                         m_LinkClicked;

      #endregion Fields 

      #region Properties (5) 

      /// <summary>
      /// gibt den Command zum Öffnen der Nutzungsbedingungen zurück oder legt ihn fest
      /// </summary>
      public ICommand NutzungsbedingungenCommand
      {
         get
         {
            return m_NutzungsbedingungenCommand;
         }
         private set
         {
            m_NutzungsbedingungenCommand = value;
            RaisePropertyChanged(() => NutzungsbedingungenCommand);
         }
      }

      /// <summary>
      /// gibt den Command zum Öffnen der Kontaktseite von Omron zurück oder legt ihn fest
      /// </summary>
      public ICommand ContactWebsiteCommand
      {
         get
         {
            return m_ContactWebsiteCommand;
         }
         private set
         {
            m_ContactWebsiteCommand = value;
            RaisePropertyChanged(() => ContactWebsiteCommand);
         }
      }

      /// <summary>
      /// gibt den Command zum Öffnen des Mailclients zurück oder legt ihn fest
      /// </summary>
      public ICommand ContactEmailCommand
      {
         get
         {
            return m_ContactEmailCommand;
         }
         private set
         {
            m_ContactEmailCommand = value;
            RaisePropertyChanged(() => ContactEmailCommand);
         }
      }

      /// <summary>
      /// gibt den Command zum Schließen des Fensters zurück oder legt ihn fest
      /// </summary>
      public ICommand CloseCommmand
      {
         get
         {
            return m_CloseCommmand;
         }
         private set
         {
            m_CloseCommmand = value;
            RaisePropertyChanged(() => CloseCommmand);
         }
      }

      /// <summary>
      /// gibt die aktuelle Version der Anwendung zurück
      /// </summary>
      public string Version
      {
         get
         {
            // The version is read from the entry assembly's full name on first access and cached,
            // so later reads return the stored string.
            if (string.IsNullOrEmpty(m_Version))
            {
               Assembly l_Entry = Assembly.GetEntryAssembly();
               // Parsing the full name into an AssemblyName gives the four-part Version, which
               // ToString renders with all parts.
               AssemblyName l_Name = new AssemblyName(l_Entry.FullName);
               m_Version = l_Name.Version.ToString();
            }
            return m_Version;
         }
      }

      #endregion Properties 

      #region Constructors (1) 

      public AboutVm(IVerwaltungsService p_VerwaltungsService, IMenueService p_MenueService)
      {
         m_VerwaltungsService = p_VerwaltungsService; // Injected by Unity
         m_MenueService = p_MenueService;
         initCommands(); // Weist den Commands die Execute- und CanExecute-Routinen zu
      }

      #endregion Constructors 

      #region Commands (4) 

      // Private Methods (4) 

      private bool CanExecuteNutzungsbedingungen()
      {
         return true;
      }

      private void ExecuteNutzungsbedingungen()
      {
         m_LinkClicked = true;
         Assembly l_Assembly = Assembly.GetEntryAssembly();
         string l_Location = Path.GetDirectoryName(l_Assembly.Location);
         // The resource path is a format string whose placeholder receives the language code
         // chosen in the switch below.
         string l_AgbPfad = Resources.NutzungsbedingungPfad;
         switch (Thread.CurrentThread.CurrentUICulture.IetfLanguageTag)
         {
            case "de-DE":
               l_AgbPfad = string.Format(l_AgbPfad, "de");
               break;
            case "en-GB":
               l_AgbPfad = string.Format(l_AgbPfad, "en");
               break;
            // Any UI culture other than de-DE or en-GB opens nothing, since no document language
            // is mapped for it.
            default:
               return;
         }
         // The formatted path is resolved against the entry assembly's folder and opened through
         // Process.Start, so the shell picks the program associated with the file.
         l_Location = Path.Combine(l_Location, l_AgbPfad);
         System.Diagnostics.Process.Start(l_Location);
      }

      private bool CanExecuteContactWebsite()
      {
         return true;
      }

      private void ExecuteContactWebsite()
      {
         m_LinkClicked = true;
         m_VerwaltungsService.OpenUrl(localization.Resources.About_ContactUrl);
      }

      private bool CanExecuteContactEmail()
      {
         return true;
      }

      private void ExecuteContactEmail()
      {
         m_LinkClicked = true;
         // The resource string goes straight to Process.Start, so the shell decides which program
         // handles it.
         System.Diagnostics.Process.Start(Resources.ContactEmail);
      }

      private void ExecuteClose()
      {
         // After a link command, the first close request only resets the flag and the dialog stays
         // open. The following request closes it.
         if (m_LinkClicked)
         {
            m_LinkClicked = false;
            return;
         }
         m_MenueService.CloseAboutDialog();
      }

      private void initCommands()
      {
         NutzungsbedingungenCommand = new DelegateCommand(ExecuteNutzungsbedingungen, CanExecuteNutzungsbedingungen);
         ContactWebsiteCommand = new DelegateCommand(ExecuteContactWebsite, CanExecuteContactWebsite);
         ContactEmailCommand = new DelegateCommand(ExecuteContactEmail, CanExecuteContactEmail);
         // Without a CanExecute delegate, the close command can always execute.
         CloseCommmand = new DelegateCommand(ExecuteClose);
      }

      #endregion Commands 
   }
}
