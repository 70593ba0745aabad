' Example caller of the module: extracts animals from the register for a show, prints them, saves
' them and edits their signs. Usage: Example <event id> <publipostage> <animal (FR6712345678)>...
Imports System.Globalization
Imports Lordaren.Elevage.Editions.Publipostages
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.ManifElevage

Module Program

    ''' <summary>
    ''' Main returns 2 when fewer than three arguments are given, 1 when the event or the sign kind
    ''' is unknown, and 0 otherwise, even when some animals could not be extracted or saved. Each
    ''' animal is extracted, printed, saved in place of any earlier presentation at the event, then
    ''' added to the signs, which are written last in one batch.
    ''' </summary>
    Function Main(args As String()) As Integer
        ' What the larger program's host sets before it opens a screen of the module.
        AppContext.SetSwitch("System.Drawing.EnableUnixSupport", True)
        ' French culture makes ToShortDateString print day before month, and it is also the
        ' culture CInt uses to read the event id.
        CultureInfo.CurrentCulture = New CultureInfo("fr-FR")
        CultureInfo.CurrentUICulture = CultureInfo.CurrentCulture
        If args.Length < 3 Then
            Console.Error.WriteLine("Usage : Example <id manifestation> <publipostage, ex. Raciaux67> <bovin, ex. FR6712345678>...")
            Return 2
        End If

        Dim evt = Evenement.Load(CInt(args(0)))
        If evt Is Nothing Then
            Console.Error.WriteLine("Manifestation {0} inconnue.", args(0))
            Return 1
        End If
        ' The second argument picks the class by name, e.g. "Raciaux67" gives
        ' Lordaren.Elevage.Editions.Publipostages.PanneauRaciaux67Publipostage, searched only in
        ' the assembly of PanneauBovinBasePublipostage; an unmatched name gives Nothing.
        Dim publipostageType = GetType(PanneauBovinBasePublipostage).Assembly.GetType("Lordaren.Elevage.Editions.Publipostages.Panneau" & args(1) & "Publipostage")
        If publipostageType Is Nothing Then
            Console.Error.WriteLine("Publipostage {0} inconnu.", args(1))
            Return 1
        End If
        ' The one-element array fills the optional services parameter of the sign constructors,
        ' since reflection does not supply optional values by itself.
        Dim publipostage = CType(Activator.CreateInstance(publipostageType, New Object() {Nothing}), PanneauBovinBasePublipostage)
        Console.WriteLine("Manifestation : {0} du {1}", evt.Libelle, evt.DateManifestation.ToShortDateString())

        For Each numero In args.Skip(2)
            ' "FR6712345678" splits into country code "FR" and national number "6712345678".
            Dim bov = BovinPresenteExtractor.ExtraireBovin(evt, New IdentifiantBovin(Left(numero, 2), Mid(numero, 3)))
            Console.WriteLine()
            ' An animal that could not be extracted, or whose identity is incomplete, is neither
            ' saved nor put on a sign.
            If bov Is Nothing OrElse Not bov.IdentiteComplete Then
                Console.WriteLine("{0} : ce bovin n'a pas pu être extrait du registre.", numero)
                Continue For
            End If
            Afficher(bov)
            Dim precedent = BovinPresente.Load(bov.NumeroBovin, evt)
            ' Deleting the earlier presentation first keeps one presentation of the animal per
            ' event; the note prints only when Delete reports success.
            If precedent IsNot Nothing AndAlso precedent.Delete() Then Console.WriteLine("  (remplace la présentation {0})", precedent.IdBovin)
            If bov.SaveToDatabase() Then
                Console.WriteLine("  Enregistré : IdBovin {0}", bov.IdBovin)
            Else
                Console.WriteLine("  Enregistrement refusé (voir le message ci-dessus).")
            End If
            ' The animal goes on the signs even when its save was refused.
            publipostage.AjouterElement(bov)
        Next

        Dim dossier = IO.Path.Combine(IO.Path.GetTempPath(), "panneaux-" & args(1))
        Console.WriteLine()
        ' Files go to a temporary folder named after the sign kind, e.g. "panneaux-Raciaux67".
        For Each fichier In publipostage.EditerPonctuel(dossier)
            Console.WriteLine("Panneau écrit : {0}", fichier)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Prints a presented animal on a few console lines; a missing breed prints "?" and a missing
    ''' herd number prints nothing.
    ''' </summary>
    Private Sub Afficher(bov As BovinPresente)
        Console.WriteLine("{0} {1} — {2}, né(e) le {3}, race {4}", bov.NumeroBovin.IdentifiantBovinFormatted, bov.NomBovin, bov.SexeLibelleCourt,
                          bov.DateNaissance.ToShortDateString(), If(bov.RaceSujet?.Libelle, "?"))
        Console.WriteLine("  Père : {0} {1} ; mère : {2} {3}", bov.NumeroPereComplet, bov.NomPere, bov.NumeroMereComplet, bov.NomMere)
        Console.WriteLine("  Détenteur : {0} {1} {2}", bov.NumeroCheptelDetenteur?.IdentifiantTiersFormatted(), bov.Nom, bov.CodePostalCommuneComplet)
        Console.WriteLine("  Catégorie : {0} ({1})", bov.CodeCategorieComplet, bov.LibelleCategorie)
        Console.WriteLine("  Lait : {0} — lactation {1}, {2} j, {3} kg, TB {4}, TA {5}, meilleur contrôle {6} kg",
                          bov.LibelleTypePerformanceLaitiere, bov.PerfLaitNumeroLactation, bov.PerfLaitDureeLactation, bov.PerfLaitProduction305Jours,
                          bov.PerfLaitTB305Jours, bov.PerfLaitTA305Jours, bov.PerfLaitProdMeilleurControle)
        For Each alerte In bov.Alertes
            Console.WriteLine("  Alerte {0} : {1}", alerte.CodeAlerte, alerte.Libelle)
        Next
    End Sub

End Module
