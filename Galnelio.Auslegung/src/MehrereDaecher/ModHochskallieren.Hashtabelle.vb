' Keeps a ranked Hashtable of wiring candidates (Verschaltung), one per key, where the key
' combines a rank position, the module count on each roof, the inverter family and any optimizer
' article number. Each new candidate either fills a free key, replaces the stored one, or is
' passed by recursion to the next rank position. The displaced stored candidate can take that next
' slot instead. Kostal variants that need special handling go to fillHashtable_Kostal. p_htab is
' ByRef and created on first use, so every call in the chain shares the one table. The cancel
' object is checked before writes and after each recursive call, so a user abort ends the whole
' chain.
Imports Galnelio.Auslegung.Enum.AuslegungsVariante
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.WR

Namespace MehrereDaecher
Partial Public Module ModHochskallieren

#Region "hochskallieren"
	''' <summary>
	'''  sortiert die Verschaltung, wenn bereits eine verschaltung vorhanden ist, wird eine Rekursionsfunktion aufgerufen.
	''' </summary>
	''' <param name="p_position">begnt mehrere Modulgrößen bei 0</param>
	''' <param name="p_MaxPosition">Anzahl der verschiedenen Modulgrößen</param>
	''' <param name="p_htab">Sortierte Hastable</param>
	''' <param name="p_DachInfo">Ein Verschaltungskandidat</param>
	''' <param name="p_ver">aktuelle Verschaltung</param>
	''' <param name="p_AuslegungCancel">Cancel Value</param>
	Private Sub fillHashtable(ByVal p_position As Integer, _
						  ByVal p_MaxPosition As Integer, _
						  ByRef p_htab As Hashtable,
						  ByVal p_DachInfo As List(Of DachInfo),
						  ByVal p_VerschiebungsFaktor As Double,
						  ByVal p_ver As Object,
						  p_AuslegungsVariantenDic As Dictionary(Of String, [Enum].AuslegungsVariante),
						  ByVal p_AuslegungCancel As Object)

		' verschaltung leer
		If p_ver Is Nothing Then
			' do nothing
		Else
			' p_AuslegungCancel is cast to AuslegungCancel on every check, so callers must pass
			' that type despite the Object parameter.
			If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
				' if cancel button is pressed then quit
				Return
			End If
			' Because p_htab is ByRef, a table created here is the one the caller sees after the
			' call returns.
			If p_htab Is Nothing Then
				p_htab = New Hashtable
			End If

			' The rank position comes first with three digits. For example, position 3 with roofs
			' A (12 modules) and B (8 modules) yields "003_A_12_B_8", followed directly by the
			' inverter family name with no separator. Recursing with p_position + 1 therefore
			' targets a separate key for the same layout.
			Dim Key As String = p_position.ToString("000") & "_"
			For lfdNr As Integer = 0 To p_DachInfo.Count - 1
				If lfdNr = p_DachInfo.Count - 1 Then
					Key = Key & p_DachInfo(lfdNr).DachID & "_" & CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlModuleProDach(p_DachInfo(lfdNr).DachID)
				Else
					Key = Key & p_DachInfo(lfdNr).DachID & "_" & CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlModuleProDach(p_DachInfo(lfdNr).DachID) & "_"
				End If
			Next
			' Candidates with different inverter families never compete for the same key.
			Key = Key & CType(p_ver, Verschaltung).Wechselrichter.ProductFamilyName
			' Without an optimizer, or one with no Optimierer, the key ends at the family name.
			If CType(p_ver, Verschaltung).DCOptimierer Is Nothing OrElse CType(p_ver, Verschaltung).DCOptimierer.Optimierer Is Nothing Then
			Else
				' An optimizer's article number splits keys further, so wirings with different
				' optimizers are ranked separately.
				Key = Key & CType(p_ver, Verschaltung).DCOptimierer.Optimierer.Artikelnummer
			End If

			' When the key is occupied, the rest of the method decides between keeping the stored
			' candidate, replacing it, or moving one of the two to the next position.
			If p_htab.ContainsKey(Key) Then
				' key exsistiert bereits
				' berechne leistungsverhaeltnis
				Dim LeistungsverhaltnisDifferenz As Double
				'  ###################################################################
				' Kostal spazialbehandlung
				If getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalStandard Or _
				   getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalBA Or _
				   getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalEPC Or _
				   (getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalEPCmitMischen And _
				    (getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer) = KostalStandard Or _
				     getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer) = KostalBA Or _
				     getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer) = KostalEPC)) Then
					' This path is taken when the new candidate is KostalStandard, KostalBA or
					' KostalEPC. It is also taken when it is KostalEPCmitMischen and the stored
					' one is KostalStandard, KostalBA or KostalEPC. The Key already built is
					' handed over so the helper works on the same slot.
					fillHashtable_Kostal(p_position, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel, Key)
					'  ###################################################################
				Else

					' Only fully wired candidates, with every module on every roof connected, are
					' settled by this short comparison. Partial ones fall through to the
					' ratio-based rules below.
					If SindAlleModuleVerschalten(p_DachInfo, p_ver) Then
						' A KostalStandard or KostalEPC candidate never reaches this point, so in
						' effect only KostalEPCmitMischen falls through here to the ratio
						' comparison.
						If getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalStandard OrElse _
						   getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalEPC OrElse _
						   getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalEPCmitMischen Then

						Else
							' With the same inverter, the stored candidate is kept unless the new
							' one has a strictly smaller spread of modules per string and no more
							' strings.
							If CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer = CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer Then
								If CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang >= CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang Then
									' wenn aktuelle Verschaltung sich negativ zur aktuellen unterscheidet, 
								ElseIf CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge > CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge Then
								Else
									' Replacement drops the old candidate from the table entirely;
									' it is not moved to another position.
									p_htab(Key) = p_ver
									Return
								End If

							Else
								' A different inverter on a complete wiring is pushed to the next
								' position with the upper bound also raised by one. This path is
								' therefore not stopped by the p_position < p_MaxPosition test
								' used elsewhere.
								fillHashtable(p_position + 1, p_MaxPosition + 1, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel)
							End If
							' Complete wirings that are not KostalEPCmitMischen always end here
							' and never use the ratio rules.
							Return
						End If
					End If
					' The difference is stored minus new, so a negative value means the new
					' candidate has the higher power ratio. For example, 100.00 stored and 100.03
					' new gives -0.03.
					LeistungsverhaltnisDifferenz = CType(p_htab(Key), Verschaltung).getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) - CType(p_ver, Verschaltung).getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

					' Given the Kostal branch above, only a pair where both candidates are
					' KostalEPCmitMischen can actually enter this block.
					If (getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalStandard AndAlso _
					   getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer) = KostalStandard) Or _
					   (getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalEPC AndAlso _
						getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer) = KostalEPC) Or _
					   (getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer) = KostalEPCmitMischen AndAlso _
						getAuselgungsVariante(p_AuslegungsVariantenDic, CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer) = KostalEPCmitMischen) Then

						' nur zur Hälfte aufgefüllt
						If p_position < p_MaxPosition Then
							' rekusion
							fillHashtable(p_position + 1, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel)
							' The recursive call may have seen a cancel, so it is checked again
							' before p_htab(Key) is read and possibly overwritten.
							If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
								Return
								' abbruch von Benutzer
							End If
						End If
						' The recursion above has already placed p_ver at the next position when
						' one exists. The rules below only decide whether it also takes this slot.
						If CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer <> CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer Then
							' wechselrichter sind ungleich:
							If LeistungsverhaltnisDifferenz >= -0.001 AndAlso LeistungsverhaltnisDifferenz <= 0.001 Then
								' verhaeltnis ist gleich
								' 1) Durchfühung zusammeführen
								If (CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge) Then
									' This MPPT test recurs in the following rules. The new
									' inverter wins if its first tracker has a positive
									' UmppMinSymetrisch_V, or if it has more trackers while the
									' stored inverter's first tracker has zero there. Reading
									' ListMPPTracker(0) requires each inverter to have at least
									' one tracker.
									If CType(p_ver, Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V > 0D OrElse (CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker > CType(p_htab(Key), Verschaltung).Wechselrichter.AnzahlMppTracker AndAlso CType(p_htab(Key), Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V = 0D) Then
										p_htab(Key) = p_ver
										Return
									End If
								End If

								' Rule 2: for an equal ratio and the same string count, a smaller
								' module spread per string wins, subject to the same MPPT test.
								If CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang AndAlso
								   CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge Then
									If CType(p_ver, Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V > 0D OrElse (CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker > CType(p_htab(Key), Verschaltung).Wechselrichter.AnzahlMppTracker AndAlso CType(p_htab(Key), Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V = 0D) Then
										p_htab(Key) = p_ver
										Return
									End If
								End If

								'nicht 2) weniger anzahl module ab gleiche vollstaendigkeitsgrad -
								If CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang  AndAlso
								   CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang <> 0  AndAlso
								   CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge Then
									' Here the spreads are equal but non-zero, so only the MPPT
									' test decides.
									If CType(p_ver, Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V > 0D OrElse (CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker > CType(p_htab(Key), Verschaltung).Wechselrichter.AnzahlMppTracker AndAlso CType(p_htab(Key), Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V = 0D) Then
										p_htab(Key) = p_ver
										Return
									End If
								End If

								'3) höherer Vollständigkeitsgrad, gleiche Anzahl züge, gleiche Anzahl module
								If CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang AndAlso
								   CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang = 0 AndAlso
								   CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso
								  (CType(p_ver, Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V > 0D OrElse (CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker > CType(p_htab(Key), Verschaltung).Wechselrichter.AnzahlMppTracker AndAlso CType(p_htab(Key), Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V = 0D)) Then
									' Rule 3 covers perfectly even strings (spread 0) with the
									' same string count; again only the MPPT test decides.
									p_htab(Key) = p_ver
									Return
								End If

							ElseIf LeistungsverhaltnisDifferenz >= -0.02 AndAlso LeistungsverhaltnisDifferenz <= 0.05 Then
								' leicht verschiedene Verhäaltllnisse

								If CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang <= CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang AndAlso
								   CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso
								   (CType(p_ver, Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V > 0D OrElse (CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker > CType(p_htab(Key), Verschaltung).Wechselrichter.AnzahlMppTracker AndAlso CType(p_htab(Key), Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V = 0D)) Then

									' This applies when the ratio is slightly different, from 0.02
									' worse to 0.05 better for the stored one. The new candidate
									' wins only with fewer strings, no larger spread and a passing
									' MPPT test.
									p_htab(Key) = p_ver
									Return
								End If

							Else
								' With the ratio outside both windows, a difference below -0.02
								' means the new ratio is clearly higher and it replaces the stored
								' candidate. Above 0.05 the stored one stays.
								If LeistungsverhaltnisDifferenz < -0.02 Then
									' aktuelle Verschaltung hat viel bessere Ausnutzung
									p_htab(Key) = p_ver
									Return
								Else
									' keine aktionb
								End If
							End If
						Else
							' gleiche Wechselrichter

							If CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang AndAlso
							   CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso
									CType(p_ver, Verschaltung).sindMPPTAufeinanderfolgendBeschalten AndAlso
									 CType(p_ver, Verschaltung).getAnzahlPereferieGeraete <= CType(p_htab(Key), Verschaltung).getAnzahlPereferieGeraete Then

								' With the same inverter, identical spread and string count, the
								' new candidate wins if its MPPT inputs are used consecutively and
								' it needs no more peripheral devices.
								p_htab(Key) = p_ver
								Return

							ElseIf CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang AndAlso
								CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge Then

								' This condition and the next two are checked in order, so a
								' candidate matching several of them is stored only once.
								p_htab(Key) = p_ver
								Return

							ElseIf CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang AndAlso
								CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge Then
								p_htab(Key) = p_ver
								Return

							ElseIf CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang = 0 AndAlso
								CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang <> 0 AndAlso
						CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge >= CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge Then

								' A perfectly even new wiring beats an uneven stored one as long
								' as it does not use fewer strings.
								p_htab(Key) = p_ver
								Return
							End If
						End If

					ElseIf LeistungsverhaltnisDifferenz >= -0.001 AndAlso LeistungsverhaltnisDifferenz <= 0.001 AndAlso
						CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer <> CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer AndAlso
						CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge <= CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso
						CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang Then

						' This and the following branches serve every case except the
						' KostalEPCmitMischen pair. When a higher position is still free, the
						' stored candidate keeps this key and p_ver moves on. Only at the last
						' position is p_ver written here.
						If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
							Return
						End If
						If p_position < p_MaxPosition Then
							fillHashtable(p_position + 1, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel)
							If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
								Return
							End If
						Else
							' At the last position there is nowhere to push p_ver, so it
							' overwrites the stored candidate.
							p_htab(Key) = p_ver
						End If

					ElseIf LeistungsverhaltnisDifferenz >= -0.05 AndAlso LeistungsverhaltnisDifferenz <= 0.05 AndAlso
						CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer <> CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer AndAlso
						CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso
						CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang > CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang Then

						' The ±0.05 window applies only with equal string counts and a smaller
						' spread for p_ver. It then behaves like the branch above.
						If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
							Return
						End If
						If p_position < p_MaxPosition Then
							fillHashtable(p_position + 1, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel)
							If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
								Return
							End If
						Else
							p_htab(Key) = p_ver
						End If

					ElseIf LeistungsverhaltnisDifferenz >= -0.001 AndAlso LeistungsverhaltnisDifferenz <= 0.001 AndAlso
						CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer = CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer AndAlso
						CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso
						CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang < CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang Then

						' For the same inverter the cancel flag is checked only after recursing,
						' not before.
						If p_position < p_MaxPosition Then
							fillHashtable(p_position + 1, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel)
							If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
								Return
							End If
						Else
							p_htab(Key) = p_ver
						End If

					ElseIf LeistungsverhaltnisDifferenz >= -0.001 AndAlso LeistungsverhaltnisDifferenz <= 0.001 AndAlso
						CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer = CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer AndAlso
						CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso
						CType(p_htab(Key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang > CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang Then

						' This is the same push-or-overwrite pattern for an equal ratio, same
						' inverter, same strings and a smaller spread.
						If p_position < p_MaxPosition Then
							fillHashtable(p_position + 1, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel)
							If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
								Return
							End If
						Else
							p_htab(Key) = p_ver
						End If

					ElseIf LeistungsverhaltnisDifferenz >= -0.001 AndAlso LeistungsverhaltnisDifferenz <= 0.001 AndAlso
						CType(p_ver, Verschaltung).Wechselrichter.Artikelnummer = CType(p_htab(Key), Verschaltung).Wechselrichter.Artikelnummer Then

						' When nothing else separates the two, the candidate needing fewer
						' accessories wins. A tie keeps the stored one.
						If CType(p_ver, Verschaltung).berechneAnzahlZubehoer < CType(p_htab(Key), Verschaltung).berechneAnzahlZubehoer Then
							p_htab(Key) = p_ver
						End If

					ElseIf LeistungsverhaltnisDifferenz < 0 Then
						If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
							Return
						End If
						If p_position < p_MaxPosition Then
							' A negative difference means p_ver has the higher ratio. The stored
							' candidate is handed down to the next position, so it is demoted
							' rather than lost.
							fillHashtable(p_position + 1, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, CType(p_htab(Key), Verschaltung), p_AuslegungsVariantenDic, p_AuslegungCancel)
							If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
								Return
							End If
						Else
							p_htab(Key) = p_ver
						End If
						' This runs after either path above, so p_ver ends up in this slot unless
						' a cancel returned early.
						p_htab(Key) = p_ver

					ElseIf Not Verschaltung.Equals(p_ver, CType(p_htab(Key), Verschaltung)) Then
						If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
							Return
						End If
						If p_position < p_MaxPosition Then
							' Any other distinct candidate is offered to the next position, and
							' this slot stays unchanged. At the last position it is dropped.
							fillHashtable(p_position + 1, p_MaxPosition, p_htab, p_DachInfo, p_VerschiebungsFaktor, p_ver, p_AuslegungsVariantenDic, p_AuslegungCancel)
							If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
								Return
							End If
						End If
					End If
				End If
				' Every path for an existing key ends here. Only the branch for a new key adds an
				' entry.
				Return
			Else
				If CType(p_AuslegungCancel, AuslegungCancel).Cancel() Then
					' if cancel button is pressed then quit
					Return
				End If
				' Add cannot hit a duplicate because ContainsKey was false for this Key.
				p_htab.Add(Key, p_ver)
			End If
		End If
	End Sub

	''' <summary>
	''' Reports whether each roof's full module count is used by the wiring's internal connections.
	''' An empty roof list yields True.
	''' </summary>
	Private Function SindAlleModuleVerschalten(p_DachInfo As List(Of DachInfo), p_verschaltung As Object) As Boolean
		For Each DachInfo As DachInfo In p_DachInfo
			' One roof with a different count, either more or fewer modules, is enough to treat
			' the wiring as incomplete.
			If CType(p_verschaltung, Verschaltung).getAnzahlModuleAufInternerVerschaltungen(DachInfo.DachID) <> DachInfo.AnzahlModule Then
				Return False
			End If
		Next
		' All roofs matched exactly.
		Return True
	End Function

#End Region

End Module
End Namespace
