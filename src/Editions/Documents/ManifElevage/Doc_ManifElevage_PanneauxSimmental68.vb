' Fills the model-68 Simmental board, which carries only the animal's name, birth date, breeder
' name and commune. Loading sets the template path. The write step fills those four form fields
' without any breed check and marks the event handled. The reset step runs the inherited reset and
' marks itself handled.
Option Strict On
Option Explicit On

Imports GallaTor.Extensions
Imports Lordaren.Core
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    Friend NotInheritable Class Doc_ManifElevage_PanneauxSimmental68
        Inherits LordarenWordDocument(Of BovinPresente)

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Panneau - Race Simmental (Modèle 68)"
            End Get
        End Property

        Protected Overrides ReadOnly Property WaitOnEmptyPrintPool As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New(services As IServiceProvider)
            MyBase.New(services, 1)
        End Sub

        Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' The template is resolved under the ManifElevage subfolder of the models directory.
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "ManifElevage", "68 - Pancarte Simmental.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            Dim b As BovinPresente
            b = e.DataEntity

            With e.Document
                .FormFieldSetValue("Nom", b.NomBovin)
                ' The birth date is formatted with the current culture's short date pattern.
                .FormFieldSetValue("DtNais", b.DateNaissance.ToShortDateString)

                .FormFieldSetValue("NomEleveur", b.Nom)
                ' Commune is trimmed without a null check, so it must be set for every record.
                .FormFieldSetValue("Commune", b.Commune.Trim)
            End With

            ' Handled is set on the only path through the method, since no record is cancelled.
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub
    End Class
End Namespace
