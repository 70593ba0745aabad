Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.ManifElevage

Public Class ExtracteurTests

    ''' <summary>
    ''' Wraps the extractor with a new event from Db on each call, so every extraction starts with
    ''' no animals already attached to an event.
    ''' </summary>
    Private Shared ReadOnly Manifestation As New DateOnly(2026, 9, 20)

    Private Shared Function Extraire(num As IdentifiantBovin) As BovinPresente
        Return BovinPresenteExtractor.ExtraireBovin(Db.NouvelEvenement(), num)
    End Function

    ''' <summary>
    ''' Registers a female in register "A", born 2021-02-10, with the given breed code. The mother
    ''' defaults to a new unregistered number, and the father is always a new unregistered number.
    ''' </summary>
    Private Shared Function Vache(race As String, Optional mere As IdentifiantBovin = Nothing) As IdentifiantBovin
        Dim num = Db.NewNumero()
        Db.AddBovin("A", num, Sexe.Femelle, New DateOnly(2021, 2, 10), race, If(mere, Db.NewNumero()), Db.NewNumero(), race)
        Return num
    End Function

    <Fact>
    Public Sub ExtraireBovin_VacheLaitiereDuRegistreGeneral()
        Dim num = Vache("46")
        ' Lactation 2 (calving 2024-11-02) is the latest one, so the category "VL 2" and the
        ' last-calving date below come from it and not from lactation 1.
        Db.AddLactation(num, 1, New DateOnly(2023, 3, 1), 310, 7100, 395, 335)
        Db.AddLactation(num, 2, New DateOnly(2024, 11, 2), 320, 8450, 402, 341)
        ' Although this test control is dated after the calving, the assertions expect the
        ' full-lactation type "ML" and no control date.
        Db.AddControle(num, 2, New DateOnly(2025, 1, 10), 345, "L")
        ' The movement has no exit date, so the cow stays with this herd. The returned herd number
        ' feeds the holder assertions.
        Dim cheptel = Db.AddMouvement(num, New DateOnly(2021, 2, 10))

        ' Name, holder name and "67000 STRASBOURG" are expected to come from the rows the Db
        ' helper wrote for this number and herd.
        Dim bov = Extraire(num)
        Assert.Equal("NOM" & num.NumeroNational, bov.NomBovin)
        Assert.Equal("46", bov.CodeRaceSujet)
        Assert.Equal("46", bov.CodeRacePere)
        Assert.Equal("46", bov.CodeRaceMere)
        Assert.Equal("GPM", bov.NomGrandPereMaternel)
        Assert.Equal(cheptel, bov.NumeroCheptelDetenteur.Numero)
        Assert.Equal("EARL " & cheptel, bov.Nom)
        Assert.Equal("67000 STRASBOURG", bov.CodePostalCommuneComplet)
        Assert.Equal("VL 2", bov.CodeCategorieComplet)
        Assert.Equal(New DateOnly(2024, 11, 2), bov.DateDernierVelage)
        Assert.Equal(New DateOnly(2024, 11, 2), bov.DatePremierVelage)
        Assert.Equal("ML", bov.TypePerformanceLaitiere)
        ' The lactation lasted 320 days, but the duration is expected to be capped at 305.
        Assert.Equal(305, bov.PerfLaitDureeLactation)
        Assert.Equal(8450, bov.PerfLaitProduction305Jours)
        ' TB and TA are stored in tenths: 402 is expected as 40.2 and 341 as 34.1.
        Assert.Equal(40.2D, bov.PerfLaitTB305Jours)
        Assert.Equal(34.1D, bov.PerfLaitTA305Jours)
        Assert.Equal(Nothing, bov.PerfLaitDateControle)
        Assert.Empty(bov.Alertes)
    End Sub

    <Fact>
    Public Sub ExtraireBovin_InconnuInvalideOuSansManifestation()
        ' An unregistered number is expected to give category "IN", unknown sex, alert 1, and
        ' alert 10 because no herd can be found.
        Dim inconnu = Extraire(Db.NewNumero())
        Assert.Equal("IN", inconnu.CodeCategorie)
        Assert.Equal(Sexe.Inconnu, inconnu.Sexe)
        Assert.Contains(inconnu.Alertes, Function(a) a.CodeAlerte = 1)
        Assert.Contains(inconnu.Alertes, Function(a) a.CodeAlerte = 10 AndAlso a.Libelle.StartsWith("Impossible de déterminer le cheptel"))
        ' A malformed identifier, or a missing event on the next line, makes the extractor return
        ' Nothing instead of an animal.
        Assert.Null(Extraire(New IdentifiantBovin("FR", "12AB")))
        Assert.Null(BovinPresenteExtractor.ExtraireBovin(Nothing, Db.NewNumero()))
    End Sub

    <Fact>
    Public Sub ExtraireBovin_RegistreVosgienEtRacesDesParentsParLeurGenealogie()
        Dim pere = Db.NewNumero()
        Db.AddBovin("V", pere, Sexe.Mâle, New DateOnly(2015, 5, 1), "15")
        Dim num = Db.NewNumero()
        ' The father is registered with breed "15" and is read from his own row. The mother is
        ' unregistered, and her expected breed "57" matches the calf's own.
        Db.AddBovin("V", num, Sexe.Mâle, New DateOnly(2024, 5, 1), "57", Db.NewNumero(), pere)

        Dim bov = Extraire(num)
        Assert.Equal("NOM" & num.NumeroNational, bov.NomBovin)
        Assert.Equal("MA", bov.CodeCategorie)
        Assert.Equal("15", bov.CodeRacePere)
        Assert.Equal("57", bov.CodeRaceMere)

        Dim mere = Db.NewNumero()
        Db.AddBovin("V", mere, Sexe.Femelle, New DateOnly(2016, 5, 1), "35")
        Dim veau = Db.NewNumero()
        Db.AddBovin("V", veau, Sexe.Mâle, New DateOnly(2024, 5, 1), "57", mere)
        ' Clearing the calf's CodeRaceInitial1 means the mother's breed "35" can only be read from
        ' the mother's own registered row.
        Db.Exec("UPDATE ede.arsoe_bovins SET CodeRaceInitial1 = NULL WHERE Bovin = $1", veau.NumeroNational)
        Assert.Equal("35", Extraire(veau).CodeRaceMere)

        Dim taureau = Db.NewNumero()
        Db.AddBovin("A", taureau, Sexe.Mâle, New DateOnly(2015, 5, 1), "66")
        Dim croise = Db.NewNumero()
        ' In register "A" the crossbred female's father breed is expected from the registered
        ' bull, "66", not from her own "46".
        Db.AddBovin("A", croise, Sexe.Femelle, New DateOnly(2025, 5, 1), "46", Db.NewNumero(), taureau)
        Assert.Equal("66", Extraire(croise).CodeRacePere)
    End Sub

    <Fact>
    Public Sub Categorie_VacheTariePremiereLactationCourteEtNouveauVelage()
        Dim tarie = Vache("66")
        Db.AddLactation(tarie, 2, New DateOnly(2025, 10, 1), 300, 9100, 410, 330)
        ' The later test control has a yield of 0 and the earlier one 120, both with state "T".
        ' The cow is expected to be "VT", keeping "ML" figures.
        Db.AddControle(tarie, 2, New DateOnly(2026, 8, 1), 120, "T")
        Db.AddControle(tarie, 2, New DateOnly(2026, 9, 25), 0, "T")
        Dim bov = Extraire(tarie)
        Assert.Equal("VT", bov.CodeCategorie)
        Assert.Equal("ML", bov.TypePerformanceLaitiere)

        Dim primipare = Vache("66")
        ' A first lactation of only 200 days is not used as a 305-day figure. The type switches to
        ' best control "MC", and the 305-day production stays 0.
        Db.AddLactation(primipare, 1, New DateOnly(2026, 3, 1), 200, 5000, 400, 320)
        ' The best control is the 325 reading, read in tenths as 32.5. Its date 2026-04-01 wins
        ' over the 298 reading.
        Db.AddControle(primipare, 1, New DateOnly(2026, 4, 1), 325, "L")
        Db.AddControle(primipare, 1, New DateOnly(2026, 5, 1), 298, "L")
        bov = Extraire(primipare)
        Assert.Equal("VL 1", bov.CodeCategorieComplet)
        Assert.Equal("MC", bov.TypePerformanceLaitiere)
        Assert.Equal(32.5D, bov.PerfLaitProdMeilleurControle)
        Assert.Equal(New DateOnly(2026, 4, 1), bov.PerfLaitDateControle)
        Assert.Equal(0, bov.PerfLaitProduction305Jours)

        Dim revelee = Vache("66")
        Db.AddLactation(revelee, 1, New DateOnly(2025, 3, 1), 280, 6000, 400, 320)
        ' An end-of-gestation record dated 2026-06-01 counts as a new calving. Lactation 1 becomes
        ' category "VL 2" and keeps type "ML".
        Db.Exec("INSERT INTO ede.arsoe_fingestations VALUES ('A', $1, $2, '2026-06-01')", revelee.CodePays, revelee.NumeroNational)
        bov = Extraire(revelee)
        Assert.Equal("VL 2", bov.CodeCategorieComplet)
        Assert.Equal("ML", bov.TypePerformanceLaitiere)
    End Sub

    <Fact>
    Public Sub Categorie_GenisseSelonLesDonneesDeLaMere()
        Dim mereLactation = Db.NewNumero()
        ' The mother only has a lactation. The next mother only has a control, so each heifer
        ' below tests a single fallback.
        Db.AddLactation(mereLactation, 1, New DateOnly(2022, 9, 1), 305, 7000, 380, 320)
        Dim mereControle = Db.NewNumero()
        Db.AddControle(mereControle, 1, New DateOnly(2022, 10, 1), 398, "L")

        Dim genisse = Extraire(Vache("66", mereLactation))
        Assert.Equal("GL", genisse.CodeCategorie)
        ' With the mother's lactation, the heifer gets "MLM" and the mother's 7000 kg. With only a
        ' control, she gets "MCM" and 398 read as 39.8.
        Assert.Equal("MLM", genisse.TypePerformanceLaitiere)
        Assert.Equal(7000, genisse.PerfLaitProduction305Jours)
        genisse = Extraire(Vache("66", mereControle))
        Assert.Equal("MCM", genisse.TypePerformanceLaitiere)
        Assert.Equal(39.8D, genisse.PerfLaitProdMeilleurControle)
        genisse = Extraire(Vache("66"))
        ' No data for the mother leaves the type "XX" and raises alert 35.
        Assert.Equal("XX", genisse.TypePerformanceLaitiere)
        Assert.Contains(genisse.Alertes, Function(a) a.CodeAlerte = 35)
    End Sub

    <Fact>
    Public Sub Categorie_RaceAViandeEtMale()
        Dim genisse = Vache("38")
        ' A female of breed "38" with no calving is "GA". Once an end-of-gestation record exists,
        ' she is "VA", without milk figures or a lactation number.
        Assert.Equal("GA", Extraire(genisse).CodeCategorie)
        Dim allaitante = Vache("38")
        Db.Exec("INSERT INTO ede.arsoe_fingestations VALUES ('A', $1, $2, '2025-03-15')", allaitante.CodePays, allaitante.NumeroNational)
        Dim bov = Extraire(allaitante)
        Assert.Equal("VA", bov.CodeCategorie)
        Assert.Equal("XX", bov.TypePerformanceLaitiere)
        Assert.Equal(0, bov.NumeroLactationEnCours)

        Dim male = Db.NewNumero()
        Db.AddBovin("A", male, Sexe.Mâle, New DateOnly(2025, 1, 1), "46")
        ' A male is expected to be "MA" even when his breed code is the dairy "46" used above.
        Assert.Equal("MA", Extraire(male).CodeCategorie)
    End Sub

    <Fact>
    Public Sub Detenteur_EffaceQuandLeDernierMouvementEstUneSortie()
        Dim num = Vache("46")
        ' The second date is the exit from the herd. The last movement being an exit clears the
        ' holder and its name and address.
        Dim cheptel = Db.AddMouvement(num, New DateOnly(2021, 2, 10), New DateOnly(2026, 6, 1))
        Dim bov = Extraire(num)
        Assert.Null(bov.NumeroCheptelDetenteur)
        Assert.Equal(String.Empty, bov.Nom)
        Assert.Equal(String.Empty, bov.CodePostalCommuneComplet)
        Dim alerte = bov.Alertes.Single(Function(a) a.CodeAlerte = 10)
        Assert.Contains("n'est plus présent dans un cheptel", alerte.Libelle)
        ' The alert is expected to show the old herd number split after 2 and 5 characters, and no
        ' alert 11 is raised.
        Assert.Contains(cheptel.Substring(0, 2) & " " & cheptel.Substring(2, 3), alerte.Libelle)
        Assert.DoesNotContain(bov.Alertes, Function(a) a.CodeAlerte = 11)
    End Sub

End Class
