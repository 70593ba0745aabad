' Builds and fills a BovinPresente for an event from the Arsoe bovine data: identity and
' genealogy, current holder herd, calving dates, a category code and a milk performance block.
' ExtraireBovin runs the public loaders in a fixed order because each later step reads fields set
' by an earlier one. DetermineCategorie needs Sexe and RaceSujet from ChargeIdentite, and
' ChargePerformancesLaitieres reads the TypePerformanceLaitiere that categorisation chose. Every
' loader works on the passed object in place and returns without changes when the animal number is
' missing or invalid. Lookups try the main Arsoe types first and fall back to the Vosgienne
' variants when nothing is found.
Namespace Objets.ManifElevage
    Public NotInheritable Class BovinPresenteExtractor
        Private Sub New()
            'Impossible de créer cette classe
        End Sub

#Region "  Méthodes Publiques  "

        ''' <summary>
        ''' Returns Nothing instead of throwing when the event or the number is missing or invalid.
        ''' Otherwise every loader runs even if the animal is unknown, which leaves cleared fields.
        ''' EvaluateAlertes and NettoyerPerfLaitieres are called last so they see the fully loaded
        ''' animal.
        ''' </summary>
        Public Shared Function ExtraireBovin(evt As Evenement, numBov As Arsoe.IdentifiantBovin) As BovinPresente
            If evt Is Nothing Then Return Nothing
            If numBov Is Nothing OrElse Not numBov.IsValid Then Return Nothing

            Dim bov = New BovinPresente(evt) With {
                .NumeroBovin = numBov
            }
            ChargeIdentite(bov)
            ChargeDetenteur(bov)
            DetermineCategorie(bov)
            bov.EvaluateAlertes()
            bov.NettoyerPerfLaitieres()
            Return bov
        End Function

        ''' <summary>
        ''' Throws on a null animal, unlike ChargeDetenteur, which just returns. The record comes
        ''' from Arsoe.Bovin and, if that finds nothing, from Arsoe.BovinVosgienne. When both return
        ''' Nothing, the private overload clears identity and genealogy.
        ''' </summary>
        Public Shared Sub ChargeIdentite(ByRef bov As BovinPresente)
            If bov Is Nothing Then Throw New ArgumentNullException(NameOf(bov))
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub

            Dim arsBovin As Arsoe.BaseBovin = Arsoe.Bovin.Load(bov.NumeroBovin)
            If arsBovin Is Nothing Then arsBovin = Arsoe.BovinVosgienne.Load(bov.NumeroBovin)
            ChargeIdentite(bov, arsBovin)
        End Sub

        ''' <summary>
        ''' Only the last movement counts. If there is none, or its DateSortie differs from the
        ''' default Date, the holder herd number and every address field are reset, so no earlier
        ''' holder is kept.
        ''' </summary>
        Public Shared Sub ChargeDetenteur(ByRef bov As BovinPresente)
            If bov Is Nothing Then Exit Sub
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub

            Dim arsMvtCourant = bov.GetDernierMouvement()
            If arsMvtCourant Is Nothing OrElse arsMvtCourant.DateSortie <> Nothing Then
                bov.NumeroCheptelDetenteur = Nothing
                bov.NomCheptelDetenteur = String.Empty
                bov.Adr1CheptelDetenteur = String.Empty
                bov.Adr2CheptelDetenteur = String.Empty
                bov.CodePostalCheptelDetenteur = String.Empty
                bov.VilleCheptelDetenteur = String.Empty
                Exit Sub
            End If

            bov.NumeroCheptelDetenteur = arsMvtCourant.NumeroCheptel
            ' A movement without herd coordinates keeps the herd number but gets empty address
            ' strings.
            Dim adr = arsMvtCourant.CoordonneesCheptel
            If adr IsNot Nothing Then
                bov.NomCheptelDetenteur = adr.Destinataire1
                bov.Adr1CheptelDetenteur = adr.AdresseVoie
                bov.Adr2CheptelDetenteur = adr.DistributionSpeciale
                bov.CodePostalCheptelDetenteur = adr.CodePostal
                bov.VilleCheptelDetenteur = adr.Commune
            Else
                bov.NomCheptelDetenteur = String.Empty
                bov.Adr1CheptelDetenteur = String.Empty
                bov.Adr2CheptelDetenteur = String.Empty
                bov.CodePostalCheptelDetenteur = String.Empty
                bov.VilleCheptelDetenteur = String.Empty
            End If

        End Sub

        ''' <summary>
        ''' The order matters. Calving dates must be loaded by ChargeInfoComplementaires before the
        ''' private overload decides the category from them. Performances come last because they
        ''' follow the TypePerformanceLaitiere that step sets. The current lactation is read once
        ''' here and passed down.
        ''' </summary>
        Public Shared Sub DetermineCategorie(ByRef bov As BovinPresente)
            If bov Is Nothing Then Throw New ArgumentNullException(NameOf(bov))
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub

            Dim lactEnCours = bov.GetLactationEnCours()

            ChargeInfoComplementaires(bov)

            DetermineCategorie(bov, lactEnCours)

            ChargePerformancesLaitieres(bov)
        End Sub

        ''' <summary>
        ''' Derives NumeroLactationEnCours again, then copies one source into the PerfLait fields
        ''' according to TypePerformanceLaitiere. All four candidate sources are fetched up front
        ''' even though at most one is used.
        ''' </summary>
        Public Shared Sub ChargePerformancesLaitieres(ByRef bov As BovinPresente)
            If bov Is Nothing Then Throw New ArgumentNullException(NameOf(bov))
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub

            Dim lact = bov.GetMeilleureLactation()
            Dim controle = bov.GetMeilleurControle()
            Dim lactMere = bov.GetMeilleureLactationMere()
            Dim controleMere = bov.GetMeilleurControleMere()

            Dim lactEnCours = bov.GetLactationEnCours()
            ' With no current lactation, the number is 1 when a calving was flagged as modifying
            ' it, or when first and last calving share the same non-default date; otherwise it is
            ' 0.
            If lactEnCours Is Nothing Then
                If bov.LactEnCoursModifieeParDernierVelage Then
                    bov.NumeroLactationEnCours = 1
                Else
                    bov.NumeroLactationEnCours =
                        If(bov.DateDernierVelage = bov.DatePremierVelage And bov.DatePremierVelage <> Nothing, CShort(1), CShort(0))
                End If
            Else
                ' A calving later than the one that opened the current lactation means a new
                ' lactation has started, so its number is one more: lactation 2 becomes 3.
                If bov.LactEnCoursModifieeParDernierVelage Then
                    bov.NumeroLactationEnCours = CShort(lactEnCours.NumLactation + 1)
                Else
                    bov.NumeroLactationEnCours = lactEnCours.NumLactation
                End If
            End If

            ' Each code picks its source: MC the own best control, ML the own best lactation, MLM
            ' the mother's best lactation, MCM the mother's best control. The
            ' LoadPerformanceLaitiere overload is chosen by the source's type. A missing source
            ' clears the block rather than keeping old values.
            Select Case bov.TypePerformanceLaitiere
                Case "MC"
                    If controle IsNot Nothing Then
                        LoadPerformanceLaitiere(bov, controle)
                    Else
                        ClearPerformanceLaitiere(bov)
                    End If

                Case "ML"
                    If lact IsNot Nothing Then
                        LoadPerformanceLaitiere(bov, lact)
                    Else
                        ClearPerformanceLaitiere(bov)
                    End If

                Case "MLM"
                    If lactMere IsNot Nothing Then
                        LoadPerformanceLaitiere(bov, lactMere)
                    Else
                        ClearPerformanceLaitiere(bov)
                    End If

                Case "MCM"
                    If controleMere IsNot Nothing Then
                        LoadPerformanceLaitiere(bov, controleMere)
                    Else
                        ClearPerformanceLaitiere(bov)
                    End If

                ' Any other code, such as XX, resets the lactation number to 0 and clears the
                ' performances.
                Case Else
                    bov.NumeroLactationEnCours = 0
                    ClearPerformanceLaitiere(bov)
            End Select
        End Sub

        ''' <summary>
        ''' Returns silently on a null animal or invalid number. Zeroes every PerfLait field and
        ''' resets the control date to the default.
        ''' </summary>
        Public Shared Sub ClearPerformanceLaitiere(ByRef bov As BovinPresente)
            If bov Is Nothing Then Exit Sub
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub

            bov.PerfLaitNumeroLactation = 0
            bov.PerfLaitDureeLactation = 0
            bov.PerfLaitProduction305Jours = 0
            bov.PerfLaitTB305Jours = 0D
            bov.PerfLaitTA305Jours = 0D
            bov.PerfLaitDateControle = Nothing
            bov.PerfLaitProdMeilleurControle = 0D
        End Sub

        ''' <summary>
        ''' Loads the same Arsoe record as ChargeIdentite, with the same Vosgienne fallback, and
        ''' hands it to the private overload that fills the insemination and calving dates.
        ''' </summary>
        Public Shared Sub ChargeInfoComplementaires(ByRef bov As BovinPresente)
            If bov Is Nothing Then Throw New ArgumentNullException(NameOf(bov))
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub

            Dim arsBovin As Arsoe.BaseBovin = Arsoe.Bovin.Load(bov.NumeroBovin)
            If arsBovin Is Nothing Then arsBovin = Arsoe.BovinVosgienne.Load(bov.NumeroBovin)

            ChargeInfoComplementaires(bov, arsBovin)
        End Sub

#End Region 'Méthodes Publiques

#Region "  Méthodes Privées  "

        ''' <summary>
        ''' With no Arsoe record, both identity and genealogy are cleared. With a record but no
        ''' genealogy, only genealogy is cleared and the identity fields stay as copied.
        ''' </summary>
        Private Shared Sub ChargeIdentite(ByRef bov As BovinPresente, arsBovin As Arsoe.BaseBovin)
            If bov Is Nothing Then Exit Sub

            If arsBovin IsNot Nothing Then
                bov.DateNaissance = arsBovin.DateNaissance
                bov.Sexe = arsBovin.Sexe
                bov.NomBovin = arsBovin.Nom
                bov.NumeroTravail = arsBovin.NumTravail

                If arsBovin.Genealogie IsNot Nothing Then
                    Dim gen = arsBovin.Genealogie
                    bov.RaceSujet = gen.RaceSujet
                    bov.NumeroMere = gen.MereGenetique
                    bov.NomMere = gen.NomMereGenetique
                    bov.NumeroPere = gen.PereGenetique
                    bov.NomPere = gen.NomPereGenetique
                    bov.NomGrandPereMaternel = gen.NomGrandPereMaternel

                    ' Parent races come from different fields depending on the genealogy type. An
                    ' Arsoe.Genealogie gives the sire race in RacePere and the dam race in
                    ' CodeRaceInitial1. Any other genealogy puts the dam race in CodeRaceInitial1
                    ' and the sire race in CodeRaceInitial2.
                    Dim genArs = TryCast(gen, Arsoe.Genealogie)
                    If genArs IsNot Nothing Then
                        bov.RacePere = genArs.RacePere
                        bov.RaceMere = genArs.CodeRaceInitial1
                    Else
                        bov.RaceMere = gen.CodeRaceInitial1
                        bov.RacePere = gen.CodeRaceInitial2
                    End If

                    ' If a parent race is still missing but the parent number is known, the
                    ' parent's own genealogy is loaded (Arsoe.Genealogie, then
                    ' GenealogieVosgienne) and its RaceSujet is used. If neither lookup finds it,
                    ' the race stays Nothing.
                    If bov.RacePere Is Nothing AndAlso bov.NumeroPere IsNot Nothing AndAlso bov.NumeroBovin.IsValid Then
                        Dim genPere As Arsoe.BaseGenealogie =
                            Arsoe.Genealogie.Load(bov.NumeroPere)
                        If genPere Is Nothing Then genPere = Arsoe.GenealogieVosgienne.Load(bov.NumeroPere)
                        If genPere IsNot Nothing Then bov.RacePere = genPere.RaceSujet
                    End If

                    If bov.RaceMere Is Nothing AndAlso bov.NumeroMere IsNot Nothing AndAlso bov.NumeroBovin.IsValid Then
                        Dim genMere As Arsoe.BaseGenealogie =
                            Arsoe.Genealogie.Load(bov.NumeroMere)
                        If genMere Is Nothing Then genMere = Arsoe.GenealogieVosgienne.Load(bov.NumeroMere)
                        If genMere IsNot Nothing Then bov.RaceMere = genMere.RaceSujet
                    End If
                Else
                    ClearGenealogie(bov)
                End If
            Else
                ClearIdentite(bov)
                ClearGenealogie(bov)
            End If
        End Sub

        Private Shared Sub ClearIdentite(ByRef bov As BovinPresente)
            If bov Is Nothing Then Exit Sub

            bov.DateNaissance = Nothing
            bov.Sexe = Arsoe.Sexe.Inconnu
            bov.NomBovin = String.Empty
            bov.NumeroTravail = String.Empty
        End Sub

        Private Shared Sub ClearGenealogie(ByRef bov As BovinPresente)
            If bov Is Nothing Then Exit Sub

            bov.RaceSujet = Nothing
            bov.NumeroMere = Nothing
            bov.NomMere = String.Empty
            bov.NumeroPere = Nothing
            bov.NomPere = String.Empty
            bov.NomGrandPereMaternel = String.Empty
            bov.RaceMere = Nothing
            bov.RacePere = Nothing
        End Sub

        ''' <summary>
        ''' Sets CodeCategorie and, for dairy-type females, also TypePerformanceLaitiere and
        ''' NumeroLactationEnCours. The production type comes from the animal's race and stays
        ''' Inconnu when no race is known, which sends females to IN.
        ''' </summary>
        Private Shared Sub DetermineCategorie(ByRef bov As BovinPresente, lactEnCours As Arsoe.BaseLactation)
            If bov Is Nothing Then Exit Sub
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub

            Dim typeProd As Arsoe.TypeProduction = Arsoe.TypeProduction.Inconnu
            If bov.RaceSujet IsNot Nothing Then typeProd = bov.RaceSujet.TypeProductionEde67

            Select Case bov.Sexe
                Case Arsoe.Sexe.Femelle
                    Select Case typeProd
                        Case Arsoe.TypeProduction.Lait
                            ' A dairy female that has never calved gets GL and is judged on her
                            ' mother. The result is MLM when the mother has a best lactation, even
                            ' if a control also exists; MCM when only a control exists; and XX
                            ' when neither does.
                            If bov.DateDernierVelage = Nothing Then
                                bov.CodeCategorie = "GL"
                                Dim lactMere = bov.GetMeilleureLactationMere()
                                Dim controleMere = bov.GetMeilleurControleMere()
                                bov.TypePerformanceLaitiere =
                                    If((controleMere Is Nothing) And (lactMere Is Nothing), "XX",
                                       If(lactMere IsNot Nothing, "MLM", If(controleMere Is Nothing, "XX", "MCM")))
                                Exit Sub
                            End If

                            Dim categorie = "VL"
                            Dim numLact As Short = 0
                            Dim duree As Integer = 0
                            Dim estTarie As Boolean = False
                            Dim dateEvt = bov.Evenement.DateManifestation

                            ' Only observations of the current lactation dated strictly before the
                            ' event count. Any one of them with state T marks the cow as dried and
                            ' gives VT.
                            If lactEnCours IsNot Nothing Then
                                Dim observations As IEnumerable(Of Arsoe.ObservationLaitiere) =
                                    Arsoe.ObservationLaitiereCollection.Load(bov.NumeroBovin, lactEnCours.NumLactation)
                                If observations IsNot Nothing Then
                                    observations = observations.Where(Function(o) o.DateControle < dateEvt)
                                    For Each obs In observations
                                        If obs.CodeEtat = "T" Then
                                            estTarie = True
                                            categorie = "VT"
                                        End If
                                    Next
                                End If

                                ' If the last calving is later than the one that opened the
                                ' current lactation, a new lactation has begun. The number goes up
                                ' by one and the category returns to VL even if a T observation
                                ' was found. Example: lactation 2 opened before DateDernierVelage
                                ' gives numLact 3 and VL.
                                If lactEnCours.DateVelage < bov.DateDernierVelage Then
                                    numLact = CShort(lactEnCours.NumLactation + 1)
                                    categorie = "VL"
                                Else
                                    numLact = lactEnCours.NumLactation
                                End If
                                duree = lactEnCours.Duree
                            End If

                            bov.CodeCategorie = categorie
                            ' With a calving but no current lactation, the number is 1 when first
                            ' and last calving dates are equal and 0 otherwise. Performance then
                            ' falls back to the mother, as in the GL case.
                            If lactEnCours Is Nothing Then
                                bov.NumeroLactationEnCours = CShort(If(bov.DatePremierVelage = bov.DateDernierVelage, 1, 0))
                                Dim lactMere = bov.GetMeilleureLactationMere()
                                Dim controleMere = bov.GetMeilleurControleMere()
                                bov.TypePerformanceLaitiere =
                                    If((controleMere Is Nothing) And (lactMere Is Nothing), "XX",
                                       If(lactMere IsNot Nothing, "MLM", If(controleMere Is Nothing, "XX", "MCM")))
                                Exit Sub
                            End If

                            ' A first lactation under 305 days that is not dried is shown by its
                            ' best control (MC). numLact 1 with duree 120 gives MC, while duree
                            ' 320 or a T observation gives ML.
                            If numLact = 1 And duree < 305 And Not estTarie Then
                                bov.NumeroLactationEnCours = 1
                                bov.TypePerformanceLaitiere = "MC"
                                Exit Sub
                            End If

                            bov.NumeroLactationEnCours = numLact
                            bov.TypePerformanceLaitiere = "ML"

                        ' Beef-type females are GA before any calving and VA after, with no milk
                        ' performance attached.
                        Case Arsoe.TypeProduction.Viande
                            bov.CodeCategorie = If(bov.DateDernierVelage = Nothing, "GA", "VA")
                            bov.TypePerformanceLaitiere = "XX"

                        Case Arsoe.TypeProduction.Inconnu, Arsoe.TypeProduction.Mixte
                            bov.CodeCategorie = "IN"
                            bov.TypePerformanceLaitiere = "XX"

                        Case Else
                            bov.CodeCategorie = "IN"
                            bov.TypePerformanceLaitiere = "XX"
                    End Select

                ' For males and animals of other or unknown sex, only CodeCategorie is set.
                Case Arsoe.Sexe.Mâle
                    bov.CodeCategorie = "MA"

                Case Arsoe.Sexe.Inconnu
                    bov.CodeCategorie = "IN"

                Case Else
                    bov.CodeCategorie = "IN"
            End Select
        End Sub

        ''' <summary>
        ''' Fills the block from a single control: lactation number fixed at 1, no 305-day figures,
        ''' the control date, and the control's milk divided by ten, so a Lait of 287 gives 28.7.
        ''' The null check on obs comes after the animal checks, so an invalid animal returns before
        ''' it can throw.
        ''' </summary>
        Private Shared Sub LoadPerformanceLaitiere(ByRef bov As BovinPresente, obs As Arsoe.ObservationLaitiere)
            If bov Is Nothing Then Exit Sub
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub
            If obs Is Nothing Then
                Throw New ArgumentNullException(NameOf(obs),
                                                "L'observation laitière passée à la procédure <LoadPerformanceLaitiere(ByRef bov As BovinPresente, obs As Ede.Objets.Arsoe.ObservationLaitiere)> ne peut être nulle.")
            End If

            bov.PerfLaitNumeroLactation = 1
            bov.PerfLaitDureeLactation = 0
            bov.PerfLaitProduction305Jours = 0
            bov.PerfLaitTB305Jours = 0D
            bov.PerfLaitTA305Jours = 0D
            bov.PerfLaitDateControle = obs.DateControle
            bov.PerfLaitProdMeilleurControle = CDec(obs.Lait / 10)
        End Sub

        ''' <summary>
        ''' Fills the block from a lactation. Duration is capped at 305 days (340 gives 305, 250
        ''' stays 250), the 305-day milk is copied as is, and TB and TA are divided by ten (412
        ''' gives 41.2). The control fields are reset.
        ''' </summary>
        Private Shared Sub LoadPerformanceLaitiere(ByRef bov As BovinPresente, lact As Arsoe.BaseLactation)
            If bov Is Nothing Then Exit Sub
            If bov.NumeroBovin Is Nothing OrElse Not bov.NumeroBovin.IsValid Then Exit Sub
            If lact Is Nothing Then
                Throw New ArgumentNullException(NameOf(lact),
                                                "La lactation passée à la procédure <LoadPerformanceLaitiere(ByRef bov As BovinPresente, lact As Ede.Objets.Arsoe.BaseLactation)> ne peut être nulle.")
            End If

            bov.PerfLaitNumeroLactation = lact.NumLactation
            bov.PerfLaitDureeLactation = If(lact.Duree <= 305, lact.Duree, CShort(305))
            bov.PerfLaitProduction305Jours = lact.Ref305Lait
            bov.PerfLaitTB305Jours = CDec(lact.Ref305TB / 10)
            bov.PerfLaitTA305Jours = CDec(lact.Ref305TA / 10)
            bov.PerfLaitDateControle = Nothing
            bov.PerfLaitProdMeilleurControle = 0D
        End Sub

        ''' <summary>
        ''' DateDerniereIA is looked up only for an Arsoe.Bovin record, up to the event date; a
        ''' Vosgienne record gets Nothing.
        ''' </summary>
        Private Shared Sub ChargeInfoComplementaires(ByRef bov As BovinPresente, arsBovin As Arsoe.BaseBovin)
            If bov Is Nothing Then Exit Sub

            Dim dateEvt = bov.Evenement.DateManifestation

            If arsBovin IsNot Nothing Then
                bov.DateDerniereIA = If(TypeOf arsBovin Is Arsoe.Bovin,
                                        Arsoe.Bovin.LoadDateDerniereIA(arsBovin.Numero, dateEvt),
                                        Nothing)
            Else
                ' Without a record all three dates are cleared, but the calving dates below are
                ' still recomputed from the gestation tables, so only DateDerniereIA stays empty.
                ClearInfoComplementaire(bov)
            End If

            ' For an event later than today, a FinGestationDernierMois record, when present,
            ' supplies the last calving. Otherwise the last FinGestation up to the event date is
            ' used, with the Vosgienne fallback, and Nothing when none is found.
            Dim dernierVelageBdd = Arsoe.FinGestationDernierMois.Load(bov.NumeroBovin)
            If (dernierVelageBdd IsNot Nothing) And (dateEvt > GallaTor.TimeDateHelpers.DateOnlyHelper.Now) Then
                bov.DateDernierVelage = dernierVelageBdd.DateFinGestation
            Else
                Dim dernierVelageArs As Arsoe.BaseFinGestation = Arsoe.FinGestation.LoadDerniere(bov.NumeroBovin, dateEvt)
                If dernierVelageArs Is Nothing Then dernierVelageArs = Arsoe.FinGestationVosgienne.LoadDerniere(
                        bov.NumeroBovin, dateEvt)
                bov.DateDernierVelage = If(dernierVelageArs Is Nothing, Nothing, dernierVelageArs.DateFinGestation)
            End If

            ' Keeps the two dates consistent. No last calving clears the first. A last calving
            ' with no recorded first is copied into the first, so both are equal and later steps
            ' count lactation 1. A first calving after the event date is dropped.
            bov.DatePremierVelage = If(arsBovin Is Nothing, Nothing, arsBovin.DatePremierVelage)
            If bov.DateDernierVelage = Nothing Then
                bov.DatePremierVelage = Nothing
            ElseIf bov.DatePremierVelage = Nothing Then
                bov.DatePremierVelage = bov.DateDernierVelage
            End If

            If bov.DatePremierVelage <> Nothing AndAlso bov.DatePremierVelage > dateEvt Then
                bov.DatePremierVelage = Nothing
            End If
        End Sub

        Private Shared Sub ClearInfoComplementaire(ByRef bov As BovinPresente)
            If bov Is Nothing Then Exit Sub

            bov.DateDerniereIA = Nothing
            bov.DatePremierVelage = Nothing
            bov.DateDernierVelage = Nothing
        End Sub

#End Region 'Méthodes Privées
    End Class
End Namespace
