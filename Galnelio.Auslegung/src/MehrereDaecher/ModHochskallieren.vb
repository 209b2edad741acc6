Imports Galnelio.Berechnung.MySolarCalcTypes
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace MehrereDaecher
Partial Public Module ModHochskallieren

  ''' <summary>
  ''' Module fields are shared by every caller in the process, so two layouts scaled at the same
  ''' time would overwrite each other's lists.
  ''' </summary>
  Private reKombiList1 As Kombination.DataList
  Private reKombiList2 As Kombination.DataList
  Private reKombiList3 As Kombination.DataList
  Private reKombiList4 As Kombination.DataList
  Private reKombiList5 As Kombination.DataList
  Private reKombiList6 As Kombination.DataList
  Private reKombiList7 As Kombination.DataList
  Private reKombiList8 As Kombination.DataList
  Private reKombiList As Kombination.DataList
  ''' <summary>
  ''' Reference fields without an initializer stay Nothing until assigned, so dereferencing them
  ''' before setup throws a NullReferenceException.
  ''' </summary>
  Private m_ListeDachInfo As List(Of DachInfo)
  Private m_PhasenSchieflastACseitigignorieren As Boolean
  Private m_MaximaleSchwelleACSchieflast_kVA As Double

  ''' <summary>
  ''' Hashtable is untyped: keys and values come back as Object and need a cast when read.
  ''' </summary>
  Private m_htab As Hashtable
  Private m_MaxAnzahlWechselrichterDesZweitenTypes As Integer
  Private m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double
  Private m_wieVieleLeistungsverhaeltinsseSchlechter As Integer

  ''' <summary>
  ''' Maximale Anzahl der auszugebenden Ergebnisse. Definiert der Nutzer den Wert auf Null, so wird keine Eingrenzung vorgenommen.
  ''' </summary>
  ''' <remarks></remarks>
  Private m_MaxAnzahlErgebnisse As Integer
  ''' <summary>
  ''' Maximale Anzahl der auszugebenden Ergebnisse je Funktion. Definiert der Nutzer den Wert auf Null, so wird keine Eingrenzung vorgenommen.
  ''' </summary>
  ''' <remarks></remarks>
  Private m_MaxAnzahlErgebnisseProFunktion As Integer

  ''' <summary>
  ''' Wenn der Nutzer die maximale Anzahl der auszugebende Ergebnisse auf Null setzt wird dieses Flag gesetzt. 
  ''' </summary>
  ''' <remarks></remarks>
  Private m_BeachteMaxAnzahlBeiHochskallieren As Boolean

  ''' <summary>
  ''' Eine Liste von Verschaltungen mit allen Daechern"
  ''' </summary>
  ''' <remarks></remarks>
  Friend m_ListeVonVerschaltungenMitAllenDaechern As List(Of Verschaltung)


  ''' <summary>
  ''' Berechnungsfaktor für die Schwelle auf welche die neuen PV modullen verteilt werden sollen. 
  ''' </summary>
  ''' <remarks></remarks>
  Private m_VerschiebungsFaktor As Double

  ''' <summary>
  ''' Auslegungscancel mit welchem ein vorzeitgen der Schleife durch den Nutzer ermöglicht wird.
  ''' </summary>
  ''' <remarks></remarks>
  Private m_AuslegungCancel As UebergabeParameter.AuslegungCancel

  Private skv As SkalierungsVerwaltung
  ''' <summary>
  ''' Eine Schleife wird so lange mit weiteren Ansätzen gefüllt bis sich die kombination durch max. einen weiteren Ansatz erweitern kann.
  ''' Sollte die Anzahl der Ansätze die Maximal mögliche Anzahl an Ansätzen je Kombination überschreiten, so steigt die Schleife aus. 
  ''' </summary>
  ''' <remarks></remarks>
  Private m_MaxAnazahlSchleifendurchlaeufe As Integer

  ''' <summary>
  ''' Wenn die Anzahl der gleichen Verschaltung innherhalb einer kombination Größer ist als der prozentual angegebene Wert der Anzahl der Module,
  ''' so ist die kombination übersteuert und kann nicht weiter verfolgt werden. 
  ''' </summary>
  ''' <remarks></remarks>
  Private m_ProzentualeAbweichungEinzelnerVerschaltungen As Double
  Private m_Counter As Integer
  ''' <summary>
  ''' These initializers run only once, when the module is first used. A later run starts with the
  ''' values the previous run left behind unless they are reset explicitly.
  ''' </summary>
  Private m_OpCount As Integer = 6
  Private m_NotReady As Boolean = True

End Module
End Namespace
