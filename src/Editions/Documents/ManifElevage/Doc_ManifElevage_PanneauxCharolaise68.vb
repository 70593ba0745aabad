Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    ''' <summary>
    '''Classe Document des panneaux de la race Charolaise (Modèle 68)
    ''' </summary>
    Friend NotInheritable Class Doc_ManifElevage_PanneauxCharolaise68

        Inherits Lordaren.Core.Editions.LordarenWordDocument(Of BovinPresente)

        ''' <summary>
        ''' Initialise une nouvelle instance de la classe <see cref="Doc_ManifElevage_PanneauxCharolaise68"></see>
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
                Return "Panneau - Race Charolaise (Modèle 68)"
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
            MyBase.OnLoadingDocuments(e)
            If e Is Nothing Then Throw New ArgumentNullException("e")

            ' The template is read from the ManifElevage folder under ModeleDirectory, and the
            ' file name must match exactly.
            e.ModeleFileName = System.IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "68 - Pancarte Charolaise.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ' MyBase is not called here, so every field of this sign, including name and birth
            ' date, is written by this method. No milk fields are written for the Charolaise sign.
            If e Is Nothing Then Throw New ArgumentNullException("e")

            Dim data As BovinPresente = e.DataEntity
            With e.Document
                .FormFieldSetValue("Nom", data.NomBovin)
                .FormFieldSetValue("NTrav", data.NumeroTravail)
                .FormFieldSetValue("DtNais", data.DateNaissance.ToShortDateString)

                ' An empty or missing name for the sire, the dam or the maternal grandsire prints
                ' two spaces.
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

                .FormFieldSetValue("NomEleveur", data.Nom)
                ' Trim is called on Commune directly, so Commune must not be Nothing. Unlike model
                ' 67, the postal code is not printed.
                .FormFieldSetValue("Commune", data.Commune.Trim)
            End With
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Déclenche l'événement correspondant dans l'impression du document.
        ''' </summary>
        ''' <param name="e">Paramètres de l'événement.</param>
        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ' The reset only defers to the base and marks the event handled.
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub

    End Class
End Namespace
