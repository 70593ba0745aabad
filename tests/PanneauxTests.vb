Imports System.Globalization
Imports System.IO
Imports Lordaren.Elevage.Editions.Publipostages
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.ManifElevage

Public Class PanneauxTests

    Public Sub New()
        ' Runs before each test so that numbers in the generated text use French formatting, such
        ' as "40,2", as the assertions expect.
        CultureInfo.CurrentCulture = New CultureInfo("fr-FR")
    End Sub

    Private Shared Function Dossier() As String
        ' Each call gives a new temporary folder, so files from other tests or runs never mix with
        ' the ones being listed.
        Return Path.Combine(Path.GetTempPath(), "panneaux-" & Guid.NewGuid().ToString("N"))
    End Function

    ''' <summary>A saved animal of the breed and category, held by herd 67123456.</summary>
    Private Shared Function Presente(evt As Evenement, race As String, categorie As String, Optional numLact As Short = 0,
                                     Optional perf As String = "XX") As BovinPresente
        Dim bov = Db.NouveauBovin(evt, race, categorie, numLact)
        bov.NumeroCheptelDetenteur = New IdentifiantCheptel("67123456")
        bov.NomCheptelDetenteur = "GAEC DU RIED"
        bov.CodePostalCheptelDetenteur = "67600"
        bov.VilleCheptelDetenteur = "SELESTAT"
        bov.NomPere = "JUBILE"
        bov.NumeroPere = Db.NewNumero()
        bov.TypePerformanceLaitiere = perf
        ' Only "ML" and "MC" fill milk figures. Any other type leaves them as NouveauBovin set
        ' them, which the panels are expected to print as blanks.
        Select Case perf
            Case "ML"
                bov.PerfLaitNumeroLactation = numLact
                bov.PerfLaitDureeLactation = 300
                bov.PerfLaitProduction305Jours = 8450
                bov.PerfLaitTB305Jours = 40.2D
                bov.PerfLaitTA305Jours = 34.1D
            Case "MC"
                bov.PerfLaitNumeroLactation = 1
                bov.PerfLaitDateControle = evt.DateManifestation.AddMonths(-2)
                bov.PerfLaitProdMeilleurControle = 32.5D
        End Select
        ' Saving gives the animal an IdBovin, which lets later tests reload it with
        ' BovinPresente.Load.
        Assert.True(bov.SaveToDatabase())
        Return bov
    End Function

    <Fact>
    Public Sub Raciaux67_UnFichierParBovinAccepte()
        Dim evt = Db.NouvelEvenement()
        Dim montbeliarde = Presente(evt, "46", "VL", 2, "ML")
        Dim holstein = Presente(evt, "66", "GL", perf:="MC")
        Dim veau = Presente(evt, "34", "VX")
        Dim brune = Presente(evt, "21", "VL", 1, "ML")
        Dim charolaise = Presente(evt, "38", "VA")
        Dim publipostage As New PanneauRaciaux67Publipostage()
        For Each bov In {montbeliarde, holstein, veau, brune, charolaise}
            publipostage.AjouterElement(bov)
        Next

        ' Files come back in the order animals were added. The "VA" animal yields no file for this
        ' panel, so four names are expected, each as "herd - number.doc".
        Dim fichiers = publipostage.EditerPonctuel(Dossier())
        Assert.Equal({montbeliarde, holstein, veau, brune}.Select(Function(b) "67123456 - " & b.NumeroBovinComplet & ".doc"), fichiers.Select(AddressOf Path.GetFileName))
        Dim texte = File.ReadAllText(fichiers(0))
        Assert.StartsWith("PANNEAU MONTBÉLIARDE - PERFORMANCES", texte)
        ' The "ML" figures set in Presente appear in French format, with the thousands separator
        ' and decimal comma.
        Assert.Contains("Lactation : 2   Durée : 300 j   Lait : 8 450 kg   TB : 40,2   TA : 34,1", texte)
        ' No mother was set, so the mother fields stay empty around the brackets.
        Assert.Contains("Mère :     (  )", texte)
        Assert.Contains("GAEC DU RIED" & vbLf & "67600 SELESTAT", texte)
        ' For an "MC" animal, the best control fills the milk line, and TB and TA are left blank.
        Assert.Contains("Lait : 32,5 kg   TB :    TA : ", File.ReadAllText(fichiers(1)))
        Assert.StartsWith("PANNEAU VEAU LIMOUSINE", File.ReadAllText(fichiers(2)))
        Assert.StartsWith("PANNEAU PERFORMANCES" & vbLf & "RACE BRUNE", File.ReadAllText(fichiers(3)))
    End Sub

    <Fact>
    Public Sub Raciaux67_RegleDesChamps()
        Dim evt = Db.NouvelEvenement()
        Dim longue = Presente(evt, "57", "VL", 3, "ML")
        ' A 340-day lactation is expected to print as 305 days. The order number "XX" is expected
        ' to print as an empty "N°".
        longue.PerfLaitDureeLactation = 340
        longue.NumeroOrdre = "XX"
        ' Category "VT" with the default type "XX" has no milk figures, so every field of the
        ' lactation line is expected to be blank.
        Dim sansDonnees = Presente(evt, "66", "VT", 1)
        ' Breed "15" in category "BP" is expected to use the presentation heading, not the
        ' performance one.
        Dim jersiaise = Presente(evt, "15", "BP")
        Dim publipostage As New PanneauRaciaux67Publipostage()
        For Each bov In {longue, sansDonnees, jersiaise}
            publipostage.AjouterElement(bov)
        Next

        Dim textes = publipostage.EditerPonctuel(Dossier()).Select(AddressOf File.ReadAllText).ToList()
        Assert.Contains("N°   " & vbLf, textes(0))
        Assert.Contains("Durée : 305 j", textes(0))
        Assert.Contains("Lactation :    Durée :  j   Lait :  kg   TB :    TA : ", textes(1))
        Assert.StartsWith("PANNEAU PRÉSENTATION" & vbLf & "RACE JERSIAISE", textes(2))
    End Sub

    <Fact>
    Public Sub Modele68_SelonLaRaceDuPanneau()
        Dim evt = Db.NouvelEvenement()
        Dim holstein = Presente(evt, "66", "GL", perf:="MC")
        Dim montbeliarde = Presente(evt, "46", "VL", 2, "ML")
        Dim publipostage As New PanneauHolstein68Publipostage()
        publipostage.AjouterElement(holstein)
        publipostage.AjouterElement(montbeliarde)
        ' This panel keeps only the "66" animal, so exactly one file is expected, named after it.
        Dim fichier = publipostage.EditerPonctuel(Dossier()).Single()
        Assert.EndsWith(holstein.NumeroBovinComplet & ".doc", fichier)
        Dim texte = File.ReadAllText(fichier)
        ' For an "MC" animal, this layout puts the type in place of the lactation number, with an
        ' empty day count.
        Assert.Contains("Lactation : MC" & vbLf & "Jours : " & vbLf & "Lait : 32,5 kg", texte)
        Assert.Contains("Mère :   ", texte)

        ' With neither holder nor number, the file name is expected to fall back to a fixed herd
        ' label and the id 0.
        Dim sansCheptel = Db.NouveauBovin(evt, "38", "VA")
        sansCheptel.NumeroBovin = Nothing
        Dim charolaise As New PanneauCharolaise68Publipostage()
        charolaise.AjouterElement(sansCheptel)
        Assert.Equal("Cheptel_Non_Connu - Bovin ID=0.doc", Path.GetFileName(charolaise.EditerPonctuel(Dossier()).Single()))

        Dim alsace As New PanneauJersiaiseOSPublipostage()
        alsace.AjouterElement(Presente(evt, "15", "VL", 2, "ML"))
        Assert.Contains("GAEC DU RIED" & vbLf & "67600 SELESTAT", File.ReadAllText(alsace.EditerPonctuel(Dossier()).Single()))
    End Sub

    <Fact>
    Public Sub Elements_DoublonsEffacementEtHistorique()
        Dim evt = Db.NouvelEvenement()
        Dim bov = Presente(evt, "38", "VA")
        Dim publipostage As New PanneauLimousine68Publipostage()
        publipostage.AjouterElement(bov)
        ' A reloaded copy of the same animal counts as a duplicate, so the list still holds one
        ' item.
        publipostage.AjouterElement(BovinPresente.Load(bov.IdBovin))
        Assert.Single(publipostage.Items)
        publipostage.ClearItems()
        publipostage.AjouterElement(bov)
        Assert.Single(publipostage.Items)
        ' After removal the list is empty, and editing returns no file.
        publipostage.SupprimerElement(bov)
        Assert.Empty(publipostage.EditerPonctuel(Dossier()))

        Assert.True(publipostage.CanEditPonctuelle)
        Assert.False(publipostage.CanEditMasse)
        ' Only one-off editing is available: both history methods are expected to throw
        ' NotSupportedException.
        Assert.Throws(Of NotSupportedException)(Function() publipostage.LoadFromHisto(Nothing))
        Assert.Throws(Of NotSupportedException)(Function() publipostage.UpdateFromHisto(Nothing))
    End Sub

End Class
