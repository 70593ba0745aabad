Imports Lordaren.Elevage.Objets.ManifElevage

''' <summary>
''' Each test builds its own event, animal and criteria rows through Db, so counts and lookups see
''' only the rows that test made. Db turns off parallel runs for the assembly, so tests run one at a
''' time.
''' </summary>
Public Class AlertesTests

    ''' <summary>
    ''' Inserts one criteria row for the event. Every threshold left out is written as 0. The codes
    ''' for race and category are stored exactly as given, including "" and "--".
    ''' </summary>
    Private Shared Sub AjouterCritere(evt As Evenement, race As String, categorie As String, numLact As Integer, ageMax As Integer, Optional tbMin As Decimal = 0,
                                      Optional laitMin As Integer = 0, Optional agePremierVelageMin As Integer = 0, Optional laitMeilleurControleMin As Decimal = 0)
        Db.Exec("INSERT INTO ede.manelv_criteres (CdEvenement, CodeRace, CodeCategorie, NumLactation, AgeMax, TBMin, LaitMin, AgePremierVelageMin, LaitMeilleurControleMin)
                 VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9)", evt.IdEvenement, race, categorie, numLact, ageMax, tbMin, laitMin, agePremierVelageMin, laitMeilleurControleMin)
    End Sub

    ''' <summary>
    ''' Sorts the codes so that assertions against a fixed array do not depend on the order in which
    ''' EvaluateAlertes added the alerts. xUnit compares the list with the array element by element.
    ''' </summary>
    Private Shared Function Codes(bov As BovinPresente) As IEnumerable(Of Integer)
        Return bov.AlertesActives.Select(Function(a) CInt(a.CodeAlerte)).OrderBy(Function(c) c).ToList()
    End Function

    <Fact>
    Public Sub Chargement_ToutesActivesLevees()
        Dim bov = Db.NouveauBovin(Db.NouvelEvenement(), "46", "VL", 2)
        bov.EvaluateAlertes()
        bov.Alertes.First(Function(a) a.CodeAlerte = 2).LeverAlerte()
        Assert.True(bov.SaveToDatabase())

        Dim toutes = AlerteBovinPresenteCollection.LoadAll(bov)
        Dim actives = AlerteBovinPresenteCollection.LoadActifs(bov)
        Dim levees = AlerteBovinPresenteCollection.LoadLevees(bov)
        Assert.Equal(toutes.Count, actives.Count + levees.Count)
        Assert.Equal(2, levees.Single().CodeAlerte)
        Assert.DoesNotContain(actives, Function(a) a.EstLevee)

        ' Loading a single alert by its id must give the same row that the lifted list gave. Its
        ' lift date must be today's date as a DateOnly, and CodeBovin must point back to the
        ' animal. An unknown id gives Nothing, while a Nothing animal makes LoadAll throw.
        Dim alerte = AlerteBovinPresente.Load(levees(0).IdAlerte)
        Assert.Equal(levees(0).Libelle, alerte.Libelle)
        Assert.Equal(DateOnly.FromDateTime(Date.Today), alerte.DateLevee)
        Assert.Equal(bov.IdBovin, alerte.CodeBovin)
        Assert.Null(AlerteBovinPresente.Load(-1))
        Assert.Throws(Of ArgumentNullException)(Sub() AlerteBovinPresenteCollection.LoadAll(Nothing))
    End Sub

    <Fact>
    Public Sub LeveeEtReactivation_DateEtUtilisateurPosesUneFois()
        Dim alerte As New AlerteBovinPresente() With {.CodeBovin = 1, .CodeAlerte = 20, .Libelle = "Catégorie"}
        Dim utilisateur = Lordaren.Data.CurrentUser.Nom
        ' The expected user is the login name cut to its first 10 characters and put in upper
        ' case. For example, "abcdefghijk" becomes "ABCDEFGHIJ". A new alert takes that value for
        ' both its creation user and its update user.
        utilisateur = If(utilisateur.Length > 10, utilisateur.Substring(0, 10), utilisateur).ToUpperInvariant()
        Assert.Equal(utilisateur, alerte.UserCreation)
        Assert.Equal(utilisateur, alerte.UserMaj)

        alerte.LeverAlerte()
        Assert.True(alerte.EstLevee)
        Assert.Equal(utilisateur, alerte.UtilisateurLevee)
        ' The user is overwritten by hand before a second LeverAlerte. Since "AUTRE" is kept,
        ' lifting an alert that is already lifted does not set its user again.
        alerte.UtilisateurLevee = "AUTRE"
        alerte.LeverAlerte()
        Assert.Equal("AUTRE", alerte.UtilisateurLevee)

        ' Reactivating an alert clears the user who lifted it to an empty string, not to Nothing.
        alerte.ReactiverAlerte()
        Assert.False(alerte.EstLevee)
        Assert.Equal(String.Empty, alerte.UtilisateurLevee)
    End Sub

    ''' <summary>
    ''' Each row breaks exactly one required field. The message is matched as a substring, so
    ''' "libell" matches without its accent or its ending.
    ''' </summary>
    <Theory>
    <InlineData(0, 20, "x", "code du bovin")>
    <InlineData(1, 0, "x", "code de l'alerte")>
    <InlineData(1, 20, "", "libell")>
    Public Sub Validation_RefuseUneAlerteIncomplete(codeBovin As Integer, code As Byte, libelle As String, message As String)
        Dim alerte As New AlerteBovinPresente() With {.CodeBovin = codeBovin, .CodeAlerte = code, .Libelle = libelle}
        Dim resultat As Boolean = True
        ' resultat starts as True, so the Assert.False that follows proves SaveToDatabase ran and
        ' returned False, rather than the flag simply keeping its default.
        Assert.Contains(message, Db.Erreurs(Sub() resultat = alerte.SaveToDatabase()))
        Assert.False(resultat)
    End Sub

    <Fact>
    Public Sub Criteres_LeDernierCritereConformeFixeLesSeuils()
        Dim evt = Db.NouvelEvenement()
        ' There are two rows: a generic one with no thresholds, and a specific one for race 46,
        ' category VL, lactation 2. The animal's values sit under every minimum of the specific
        ' row: TB 39.5 against 40, 8500 against 9000, first calving at 26 months against 30, and
        ' 35 against 40. As a result, five codes are expected on top of 2 and 10.
        AjouterCritere(evt, "", "--", 0, 100)
        AjouterCritere(evt, "46", "VL", 2, 12, tbMin:=40, laitMin:=9000, agePremierVelageMin:=30, laitMeilleurControleMin:=40)
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        bov.TypePerformanceLaitiere = "ML"
        bov.PerfLaitNumeroLactation = 2
        bov.PerfLaitDureeLactation = 300
        bov.PerfLaitTB305Jours = 39.5D
        bov.PerfLaitTA305Jours = 33D
        bov.PerfLaitProduction305Jours = 8500
        bov.DatePremierVelage = bov.DateNaissance.AddMonths(26)
        bov.PerfLaitProdMeilleurControle = 35D
        bov.EvaluateAlertes()
        Assert.Equal({2, 10, 52, 53, 55, 56, 58}, Codes(bov))

        ' Lactation 3 no longer matches the specific row. Only the generic row applies, and its
        ' zero thresholds raise none of the extra codes.
        bov.NumeroLactationEnCours = 3
        bov.EvaluateAlertes()
        Assert.Equal({2, 10}, Codes(bov))

        ' Race 38 against an event that has only a race-46 row must give alert 50, whose label
        ' says the animal does not meet the criteria.
        bov.CodeRaceSujet = "38"
        Dim evtSansGenerique = Db.NouvelEvenement()
        AjouterCritere(evtSansGenerique, "46", "--", 0, 0)
        bov.Evenement = evtSansGenerique
        bov.EvaluateAlertes()
        Assert.Contains(bov.AlertesActives, Function(a) a.CodeAlerte = 50 AndAlso a.Libelle.Contains("n'est pas conforme aux critères"))
    End Sub

    <Fact>
    Public Sub Velages_AlertesSelonLaDateDeLaManifestation()
        Dim evt = Db.NouvelEvenement()
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        bov.CodeRaceMere = "46"
        ' The insemination is 280 days before the event and the calving two months before, which
        ' gives 40 but not 41.
        bov.DateDerniereIA = evt.DateManifestation.AddDays(-280)
        bov.DateDernierVelage = evt.DateManifestation.AddMonths(-2)
        bov.EvaluateAlertes()
        Assert.Contains(40, Codes(bov))
        Assert.DoesNotContain(41, Codes(bov))

        ' -287 + 21 puts the insemination 266 days before the event. Together with a calving 10
        ' days before, 40 disappears and 41, labelled as a recent calving, appears.
        bov.DateDerniereIA = evt.DateManifestation.AddDays(-287 + 21)
        bov.DateDernierVelage = evt.DateManifestation.AddDays(-10)
        bov.EvaluateAlertes()
        Assert.DoesNotContain(40, Codes(bov))
        Assert.Contains(bov.AlertesActives, Function(a) a.CodeAlerte = 41 AndAlso a.Libelle.Contains("a vêlé récemment"))
    End Sub

    <Fact>
    Public Sub Reevaluation_ReprendLAlerteSupprimeeEtGardeLaLevee()
        Dim evt = Db.NouvelEvenement()
        Dim bov = Db.NouveauBovin(evt, "46", "VL", 2)
        ' A calving 10 days before the event gives alert 41, which is saved with an id.
        bov.DateDernierVelage = evt.DateManifestation.AddDays(-10)
        Assert.True(bov.SaveToDatabase())
        Dim idAlerte = bov.Alertes.Single(Function(a) a.CodeAlerte = 41).IdAlerte

        Dim lu = BovinPresente.Load(bov.IdBovin)
        ' Moving the calving one year back makes re-evaluation drop alert 41 from the list.
        lu.DateDernierVelage = evt.DateManifestation.AddYears(-1)
        lu.EvaluateAlertes()
        Assert.DoesNotContain(lu.Alertes, Function(a) a.CodeAlerte = 41)
        ' Bringing the calving back to 5 days before restores alert 41 under the id it had before,
        ' so no second row is created for it.
        lu.DateDernierVelage = evt.DateManifestation.AddDays(-5)
        lu.EvaluateAlertes()
        Dim reprise = lu.Alertes.Single(Function(a) a.CodeAlerte = 41)
        Assert.Equal(idAlerte, reprise.IdAlerte)
        ' A lifted alert must stay lifted when the conditions are evaluated again.
        reprise.LeverAlerte()
        lu.EvaluateAlertes()
        Assert.True(lu.Alertes.Single(Function(a) a.CodeAlerte = 41).EstLevee)
        Assert.True(lu.SaveToDatabase())

        ' After saving, exactly one lifted row with code 41 exists. count(*) is a PostgreSQL
        ' bigint, hence the 1L. Reloading must give as many alerts as the in-memory animal holds,
        ' which shows the save wrote no duplicates.
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM ede.manelv_alertes WHERE CdBovin = $1 AND Code = 41 AND DtLevee IS NOT NULL", bov.IdBovin))
        Assert.Equal(BovinPresente.Load(bov.IdBovin).Alertes.Count, lu.Alertes.Count)
    End Sub

End Class
