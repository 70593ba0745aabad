' Writes the values of one presented bovine into the form fields of the Jersiaise panel template.
' It follows the same sequence as the Holstein panel: the template path is set first, then each
' data entity is written and the event is marked handled. Unlike that panel, it accepts every
' race, has no NumOrdre field, and takes the breeder name from the holding's keeper.
Imports GallaTor.Extensions
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    ''' <summary>
    '''Classe Document des panneaux de la race Jersiaise (Modèle 68)
    ''' </summary>
    Friend NotInheritable Class Doc_ManifElevage_PanneauxJersiaise68

        Inherits Lordaren.Core.Editions.LordarenWordDocument(Of BovinPresente)

        ''' <summary>
        ''' Initialise une nouvelle instance de la classe <see cref="Doc_ManifElevage_PanneauxJersiaise68"></see>
        ''' </summary>
        ''' <param name="services">Collection qui fournit un mécanisme pour extraire un objet service.</param>
        Public Sub New(services As IServiceProvider)
            MyBase.New(services, 1)
        End Sub

        ''' <summary>
        ''' Obtient la description du modèle de document.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Return "Panneau - Race Jersiaise (Modèle 68)"
            End Get
        End Property

        Protected Overrides ReadOnly Property WaitOnEmptyPrintPool As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Déclenche l'événement correspondant. Permet à une classe dérivée de gérer d'éventuelles opérations suite à la définition des fichiers d'alimentation et du modèle.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            ' The base handler gets e before it is checked for Nothing. The template file is
            ' looked up under the ManifElevage folder of ModeleDirectory.
            MyBase.OnLoadingDocuments(e)
            If e Is Nothing Then Throw New ArgumentNullException("e")

            e.ModeleFileName = System.IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "68 - Pancarte Jersiaise.doc")
        End Sub

        ''' <summary>
        ''' The base method is not called, so every field written for this panel is set here.
        ''' Commune must not be Nothing, because Trim is applied to it.
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            If e Is Nothing Then Throw New ArgumentNullException("e")

            Dim data As BovinPresente = e.DataEntity

            With e.Document
                .FormFieldSetValue("Nom", data.NomBovin)
                .FormFieldSetValue("NTrav", data.NumeroTravail)
                .FormFieldSetValue("DtNais", data.DateNaissance.ToShortDateString)

                ' When the father, mother or maternal grandfather name is Nothing or empty, the
                ' field gets two spaces rather than an empty string.
                If String.IsNullOrEmpty(data.NomPere) = True Then
                    .FormFieldSetValue("Pere", "  ")
                Else
                    .FormFieldSetValue("Pere", data.NomPere)
                End If

                If String.IsNullOrEmpty(data.NomMere) = True Then
                    .FormFieldSetValue("Mere", "  ")
                Else
                    .FormFieldSetValue("Mere", data.NomMere)
                End If

                If String.IsNullOrEmpty(data.NomGrandPereMaternel) = True Then
                    .FormFieldSetValue("GPM", "  ")
                Else
                    .FormFieldSetValue("GPM", data.NomGrandPereMaternel)
                End If

                .FormFieldSetValue("Lact", data.LibelleCourtTypePerformanceLaitiere)
                ' Lact receives the short label for every type. The two best-control types fill
                ' only Lait, and all other types fill Jours, Lait, TB and TA from the 305-day
                ' figures.
                Select Case data.TypePerformanceLaitiere
                    Case "MC", "MCM"
                        .FormFieldSetValue("Jours", String.Empty)

                        ' A best-control production of 0 leaves Lait blank. Any other value is
                        ' passed to ToNumberString with the argument 1.
                        If data.PerfLaitProdMeilleurControle = 0 Then
                            .FormFieldSetValue("Lait", String.Empty)
                        Else
                            .FormFieldSetValue("Lait", data.PerfLaitProdMeilleurControle.ToNumberString(1))
                        End If

                        .FormFieldSetValue("TB", String.Empty)
                        .FormFieldSetValue("TA", String.Empty)
                    Case Else
                        ' Each 305-day field is blank when its value is zero. TB and TA are passed
                        ' the argument 1, while Jours and Lait use the call without it.
                        If data.PerfLaitDureeLactation = 0 Then
                            .FormFieldSetValue("Jours", String.Empty)
                        Else
                            .FormFieldSetValue("Jours", data.PerfLaitDureeLactation.ToNumberString)
                        End If

                        If data.PerfLaitProduction305Jours = 0 Then
                            .FormFieldSetValue("Lait", String.Empty)
                        Else
                            .FormFieldSetValue("Lait", data.PerfLaitProduction305Jours.ToNumberString)
                        End If

                        If data.PerfLaitTB305Jours = 0 Then
                            .FormFieldSetValue("TB", String.Empty)
                        Else
                            .FormFieldSetValue("TB", data.PerfLaitTB305Jours.ToNumberString(1))
                        End If

                        If data.PerfLaitTA305Jours = 0 Then
                            .FormFieldSetValue("TA", String.Empty)
                        Else
                            .FormFieldSetValue("TA", data.PerfLaitTA305Jours.ToNumberString(1))
                        End If
                End Select

                ' This panel names the holding's keeper from NomCheptelDetenteur, where the
                ' Holstein and Charolaise panels use Nom.
                .FormFieldSetValue("NomEleveur", data.NomCheptelDetenteur)
                .FormFieldSetValue("Commune", data.Commune.Trim)
            End With

            e.Handled = True
        End Sub

        ''' <summary>
        ''' Déclenche l'événement correspondant dans l'impression du document.
        ''' </summary>
        ''' <param name="e">Paramètres de l'événement.</param>
        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ' The base reset runs first, then Handled is set on e without a null check.
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub

    End Class
End Namespace
