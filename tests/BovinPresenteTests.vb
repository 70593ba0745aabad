Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.ManifElevage

''' <summary>
''' Each test makes its own event, and its own group and section where needed. Section and group
''' counts therefore start from zero.
''' </summary>
Public Class BovinPresenteTests

    ''' <summary>
    ''' Writes a group, then a section tied to that group, straight into the schema. The section has
    ''' order number 7, ages 24 to 72 months, lactations 2 to 3, sex code 2, and the given category.
    ''' Both rows are then read back through their Load methods.
    ''' </summary>
    Private Shared Function NouvelleSection(evt As Evenement, Optional categorie As String = "VL") As (Section As Section, Groupe As Groupe)
        Dim idGroupe = CInt(Db.Scalar("INSERT INTO ede.manelv_groupes (CdEvenement, Libelle) VALUES ($1, 'Laitières') RETURNING IdGroupe", evt.IdEvenement))
        Dim idSection = CInt(Db.Scalar("INSERT INTO ede.manelv_sections (CdEvenement, CdGroupe, NumOrdre, Description, AgeMin, AgeMax, Categorie, NumLactMin, NumLactMax, Sexe)
                                        VALUES ($1, $2, 7, 'Vaches 2e à 3e lactation', 24, 72, $3, 2, 3, 2) RETURNING IdSection", evt.IdEvenement, idGroupe, categorie))
        Return (Section.Load(idSection), Groupe.Load(idGroupe))
    End Function

    <Fact>
    Public Sub Enregistrement_InsereLeBovinEtSesAlertesPuisLeRecharge()
        Dim evt = Db.NouvelEvenement()
        Dim sect = NouvelleSection(evt)
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        bov.IntegerSection(sect.Section)
        bov.NomCheptelDetenteur = "GAEC DU RIED"
        bov.DateDernierVelage = evt.DateManifestation.AddDays(-20)
        bov.TypePerformanceLaitiere = "ML"
        bov.PerfLaitProduction305Jours = 8450
        ' A successful save leaves the animal in the Unmodified state.
        Assert.True(bov.SaveToDatabase())
        Assert.Equal(GallaTor.Objets.Core.DataState.Unmodified, bov.DataState)

        ' Age 0 and a code padded with a space are written behind the object's back. The reload
        ' must still give 48 months, because NouveauBovin sets birth four years before the event,
        ' and the code "ML" without the space.
        Db.Exec("UPDATE ede.manelv_bovins SET AgeMois = 0, TypePerfLait = 'ML ' WHERE IdBovin = $1", bov.IdBovin)
        Dim lu = BovinPresente.Load(bov.IdBovin)
        Assert.Equal(bov.NumeroBovin, lu.NumeroBovin)
        Assert.Equal(48, lu.AgeMois)
        ' The full category joins the category code and the lactation rank with a space.
        Assert.Equal("VL 2", lu.CodeCategorieComplet)
        Assert.Equal("ML", lu.TypePerformanceLaitiere)
        Assert.Equal("Meilleure lactation", lu.LibelleTypePerformanceLaitiere)
        Assert.Equal(8450, lu.PerfLaitProduction305Jours)
        Assert.Equal("GAEC DU RIED", lu.Nom)
        Assert.Equal(evt.IdEvenement, lu.Evenement.IdEvenement)
        ' The section number is the section's order number, 7, shown as text.
        Assert.Equal("7", lu.NumeroSection)
        Assert.Contains(lu.Alertes, Function(a) a.CodeAlerte = 41 AndAlso a.CodeBovin = bov.IdBovin)
        Assert.Equal(bov.Alertes.Count, lu.Alertes.Count)
        ' Loading by national number within the event must find the same row as loading by id.
        Assert.Equal(lu.IdBovin, BovinPresente.Load(bov.NumeroBovin, evt).IdBovin)
        ' The section and the group are new, so each counts exactly the one animal placed in it.
        Assert.Equal(1, BovinPresente.GetCount(sect.Section))
        Assert.Equal(1, BovinPresente.GetCount(sect.Groupe))
        Assert.Null(BovinPresente.Load(-1))
    End Sub

    <Fact>
    Public Sub Modification_MetAJourLeBovinEtSesAlertes()
        Dim evt = Db.NouvelEvenement()
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        bov.DateDernierVelage = evt.DateManifestation.AddDays(-20)
        Assert.True(bov.SaveToDatabase())

        Dim lu = BovinPresente.Load(bov.IdBovin)
        Assert.Equal(GallaTor.Objets.Core.DataState.Unmodified, lu.DataState)
        lu.NomBovin = "HERMINE"
        ' The lift is made on a reloaded animal, so the next reload proves the save wrote alert
        ' changes for a row that already existed.
        lu.Alertes.First(Function(a) a.CodeAlerte = 41).LeverAlerte()
        Assert.True(lu.SaveToDatabase())

        Dim relu = BovinPresente.Load(bov.IdBovin)
        Assert.Equal("HERMINE", relu.NomBovin)
        Assert.True(relu.Alertes.First(Function(a) a.CodeAlerte = 41).EstLevee)
        ' Passes when there are no active alerts at all, or when none of them is alert 41.
        Assert.False(relu.HasAlertesActives AndAlso relu.AlertesActives.Any(Function(a) a.CodeAlerte = 41))
    End Sub

    <Fact>
    Public Sub Suppression_RetireLeBovinEtSesAlertes()
        Dim evt = Db.NouvelEvenement()
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        Assert.True(bov.SaveToDatabase())
        Assert.True(bov.HasAlertes)

        ' Deleting the animal must also delete its alert rows. The count is checked straight in
        ' the table, as a bigint 0L.
        Assert.True(BovinPresente.Load(bov.IdBovin).Delete())
        Assert.Null(BovinPresente.Load(bov.IdBovin))
        Assert.Equal(0L, Db.Scalar("SELECT count(*) FROM ede.manelv_alertes WHERE CdBovin = $1", bov.IdBovin))
    End Sub

    <Theory>
    <InlineData("numero", "numéro national")>
    <InlineData("rang VL", "rang de lactation")>
    <InlineData("rang GL", "Seules les catégories")>
    <InlineData("sexe", "sexe")>
    <InlineData("travail", "numéro de travail")>
    <InlineData("naissance", "date de naissance")>
    <InlineData("race", "race")>
    <InlineData("duree", "305 jours")>
    Public Sub Validation_RefuseUneSaisieIncompleteOuNonValide(defaut As String, message As String)
        ' The base animal is a VL in lactation 1, which passes validation, so each case below
        ' breaks a single rule.
        Dim bov = Db.NouveauBovin(Db.NouvelEvenement(), "46", "VL", 1)
        Select Case defaut
            Case "numero" : bov.NumeroBovin = New IdentifiantBovin(String.Empty, String.Empty)
            Case "rang VL" : bov.NumeroLactationEnCours = 0
            ' A GL category with lactation rank 1 is refused with the message listing the allowed
            ' categories.
            Case "rang GL" : bov.CodeCategorie = "GL"
            Case "sexe" : bov.Sexe = Sexe.Inconnu
            Case "travail" : bov.NumeroTravail = String.Empty
            Case "naissance" : bov.DateNaissance = Nothing
            Case "race" : bov.CodeRaceSujet = "99"
            ' With performance type ML, a length of 306 days is one day over the 305-day limit in
            ' the message.
            Case "duree"
                bov.TypePerformanceLaitiere = "ML"
                bov.PerfLaitDureeLactation = 306
        End Select
        Dim resultat As Boolean = True
        Assert.Contains(message, Db.Erreurs(Sub() resultat = bov.SaveToDatabase()))
        Assert.False(resultat)
        ' IdBovin stays 0, which shows that nothing was inserted.
        Assert.Equal(0, bov.IdBovin)
    End Sub

    <Fact>
    Public Sub Sections_ValiditeEtAffectation()
        Dim evt = Db.NouvelEvenement()
        Dim sect = NouvelleSection(evt).Section
        ' A four-year-old VL in lactation 2 is 48 months old. That falls inside the section's 24
        ' to 72 months and lactations 2 to 3. A Nothing section is never valid.
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        Assert.True(bov.EstValideSection(sect))
        Assert.False(bov.EstValideSection(Nothing))

        ' Seven years gives 84 months, which is over 72. One year gives 12 months, which is under
        ' 24.
        bov.DateNaissance = evt.DateManifestation.AddYears(-7)
        Assert.False(bov.EstValideSectionAge(sect))
        bov.DateNaissance = evt.DateManifestation.AddYears(-1)
        Assert.False(bov.EstValideSectionAge(sect))
        ' Lactation 4 is above the maximum of 3. Lactation 0 is still accepted by the category
        ' check.
        bov.NumeroLactationEnCours = 4
        Assert.False(bov.EstValideSectionCategorie(sect))
        bov.NumeroLactationEnCours = 0
        Assert.True(bov.EstValideSectionCategorie(sect))
        ' A VT is refused by the VL section but accepted by a section whose category is "--".
        bov.CodeCategorie = "VT"
        Assert.False(bov.EstValideSectionCategorie(sect))
        Assert.True(bov.EstValideSectionCategorie(NouvelleSection(evt, "--").Section))
        bov.Sexe = Sexe.Mâle
        Assert.False(bov.EstValideSectionSexe(sect))

        ' IntegerSection copies the section's id, its order number as text and its description
        ' onto the animal.
        bov.NumeroOrdre = "12"
        bov.IntegerSection(sect)
        Assert.Equal(sect.IdSection, bov.CodeSection)
        Assert.Equal("7", bov.NumeroSection)
        Assert.Equal("Vaches 2e à 3e lactation", bov.LibelleSection)
        ' RetirerSection(False) clears the section but keeps the animal's order number.
        ' RetirerSection(True) also empties the order number and the description, setting them to
        ' empty strings.
        bov.RetirerSection(False)
        Assert.Equal(0, bov.CodeSection)
        Assert.Equal("12", bov.NumeroOrdre)
        bov.IntegerSection(sect)
        bov.RetirerSection(True)
        Assert.Equal(String.Empty, bov.NumeroOrdre)
        Assert.Equal(String.Empty, bov.LibelleSection)
    End Sub

    <Fact>
    Public Sub Copie_EgaleEtIndependante()
        Dim evt = Db.NouvelEvenement()
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        bov.IntegerSection(NouvelleSection(evt).Section)
        bov.NumeroMere = Db.NewNumero()
        bov.CodeRaceMere = "46"
        bov.NumeroCheptelDetenteur = New IdentifiantCheptel("67123456")
        bov.EvaluateAlertes()

        ' The copy must be a separate object carrying the same number, dam, section, event date,
        ' herd and alert labels.
        Dim copie = bov.Copy()
        Assert.NotSame(bov, copie)
        Assert.Equal(bov.NumeroBovin, copie.NumeroBovin)
        Assert.Equal(bov.NumeroMere, copie.NumeroMere)
        Assert.Equal("46", copie.CodeRaceMere)
        Assert.Equal(bov.CodeSection, copie.CodeSection)
        Assert.Equal(evt.DateManifestation, copie.Evenement.DateManifestation)
        Assert.Equal("67123456", copie.NumeroCheptelDetenteur.Numero)
        Assert.Equal(bov.Alertes.Select(Function(a) a.Libelle), copie.Alertes.Select(Function(a) a.Libelle))

        ' Changing the copy's alert label leaves the original's label untouched, so Copy
        ' duplicates the alerts as well. A copied alert keeps its code.
        Dim alerteCopiee = copie.Alertes(0).Copy()
        alerteCopiee.Libelle = "modifiée"
        copie.Alertes(0).Libelle = "autre"
        Assert.NotEqual("autre", bov.Alertes(0).Libelle)
        Assert.Equal(bov.Alertes(0).CodeAlerte, alerteCopiee.CodeAlerte)
    End Sub

    <Fact>
    Public Sub IconeAlerte_SelonLesAlertesActives()
        Dim bov = Db.NouveauBovin(Db.NouvelEvenement(), "46", "VL", 2)
        Assert.False(bov.HasAlertesActives)
        ' The icon is 16 pixels both before and after alerts exist. Lifting every alert clears
        ' HasAlertesActives, while HasAlertes stays true.
        Assert.Equal(16, bov.AlerteIcon.Width)
        bov.EvaluateAlertes()
        Assert.True(bov.HasAlertesActives)
        Assert.Equal(16, bov.AlerteIcon.Height)
        For Each a In bov.Alertes
            a.LeverAlerte()
        Next
        Assert.False(bov.HasAlertesActives)
        Assert.True(bov.HasAlertes)
    End Sub

End Class
