Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.DictionarySpecialized
Imports Lordaren.Elevage.Objets.ManifElevage
Imports Lordaren.Elevage.Objets.References

Public Class ReferencesTests

    <Fact>
    Public Sub Categories_AvecEtSansToutesCategories()
        Dim sans = CategorieBovinPresenteCollection.Load()
        ' Passing True adds exactly one "all categories" entry to the same list.
        Dim avec = CategorieBovinPresenteCollection.Load(True)
        Assert.DoesNotContain(sans, Function(c) c.EstToutesCategories)
        Assert.Equal(sans.Count + 1, avec.Count)
        Assert.Equal("Vache laitière", CategorieBovinPresente.GetCategorie("VL").Libelle)
        Assert.True(CategorieBovinPresente.ToutesCategories.EstToutesCategories)
        ' Code lookup is case-sensitive: "vl" is not found, and an empty code returns Nothing.
        Assert.False(CategorieBovinPresente.CategorieExists("vl"))
        Assert.Null(CategorieBovinPresente.GetCategorie(String.Empty))
    End Sub

    <Fact>
    Public Sub Categories_LeGestionnaireEntendLeChargement()
        Dim messages As New List(Of String)
        ' The load handler is expected to be called exactly once while the list still contains
        ' "BP".
        Dim col = CategorieBovinPresenteCollection.Load(Sub(s, e) messages.Add(e.Message))
        Assert.Contains(col, Function(c) c.Code = "BP")
        Assert.Single(messages)
    End Sub

    <Fact>
    Public Sub Categorie_RefuseUneLigneDUneAutreTable()
        ' Building a category from this FEBOCA row is expected to throw InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Sub()
                                                        Dim cat = New CategorieBovinPresente(New RefEdeDivers("FEBOCA", "VL", "Vache"))
                                                    End Sub)
    End Sub

    <Fact>
    Public Sub DictionnaireFeboca_AjouteToutesCategories()
        ' ON CONFLICT DO NOTHING lets the insert run again on a database that already has the row.
        Db.Exec("INSERT INTO ede.ref_divers VALUES ('FEBOCA', 'VA', 'Vache allaitante', 1) ON CONFLICT DO NOTHING")
        Dim dict = CategorieBovinPresenteDictionary.NewInstance()
        ' The "*" key holds the added "all categories" entry next to the table rows. A second
        ' NewInstance returns the same object.
        Assert.Equal("[Toute catégorie]", dict("*").LibRef)
        Assert.Equal("Vache allaitante", dict("VA").LibRef)
        Assert.Same(dict, CategorieBovinPresenteDictionary.NewInstance())
    End Sub

    <Fact>
    Public Sub TypePerformanceLaitiere_LibelleOuEffacement()
        Dim bov = Db.NouveauBovin(Db.NouvelEvenement(), "46", "GL")
        bov.TypePerformanceLaitiere = "MLM"
        bov.PerfLaitNumeroLactation = 2
        Assert.Equal("Meilleure lactation de la mère", bov.LibelleTypePerformanceLaitiere)
        ' The short label joins "M" with the lactation number, giving "M2" for lactation 2.
        Assert.Equal("M2", bov.LibelleCourtTypePerformanceLaitiere)
        ' An unknown type code is not kept: the type and its label become empty.
        bov.TypePerformanceLaitiere = "ZZ"
        Assert.Equal(String.Empty, bov.TypePerformanceLaitiere)
        Assert.Equal(String.Empty, bov.LibelleTypePerformanceLaitiere)
    End Sub

    <Fact>
    Public Sub Races_Recherche()
        Dim montbeliarde = Race.GetRace("46")
        Assert.Equal(TypeProduction.Lait, montbeliarde.TypeProductionEde67)
        Assert.Equal(287, montbeliarde.DureeGestation)
        Assert.False(Race.RaceExists("99"))
        ' A missing code returns Nothing instead of throwing, and "99" is not a known breed.
        Assert.Null(Race.GetRace(Nothing))
        Assert.Equal("Toutes races", Race.ToutesRaces.Libelle)
    End Sub

End Class
