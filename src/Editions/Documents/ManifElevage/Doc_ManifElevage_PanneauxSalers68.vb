' Fills the model-68 Salers board for a presented animal by writing into named form fields of a
' Word template. Loading sets the template path. The write step copies name, work number, birth
' date, sire, dam, maternal grandsire, breeder name and commune with no breed screening, then
' marks the event handled. The reset step runs the inherited reset and marks itself handled.
Option Strict On
Option Explicit On

Imports GallaTor.Extensions
Imports Lordaren.Core
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    Friend NotInheritable Class Doc_ManifElevage_PanneauxSalers68
        Inherits LordarenWordDocument(Of BovinPresente)

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Panneau - Race Salers (Modèle 68)"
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

            ' The template file sits in the ManifElevage subfolder of the models directory.
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "ManifElevage", "68 - Pancarte Salers.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            Dim b As BovinPresente
            b = e.DataEntity

            With e.Document
                .FormFieldSetValue("Nom", b.NomBovin)
                .FormFieldSetValue("NTrav", b.NumeroTravail)
                ' The birth date follows the current culture's short date pattern.
                .FormFieldSetValue("DtNais", b.DateNaissance.ToShortDateString)

                ' Pere, Mere and GPM each fall back to two spaces when their name is null or
                ' empty. Each is checked independently, so a known sire with an unknown dam still
                ' prints the sire.
                If String.IsNullOrEmpty(b.NomPere) Then
                    .FormFieldSetValue("Pere", "  ")
                Else
                    .FormFieldSetValue("Pere", b.NomPere)
                End If

                If String.IsNullOrEmpty(b.NomMere) Then
                    .FormFieldSetValue("Mere", "  ")
                Else
                    .FormFieldSetValue("Mere", b.NomMere)
                End If

                If String.IsNullOrEmpty(b.NomGrandPereMaternel) Then
                    .FormFieldSetValue("GPM", "  ")
                Else
                    .FormFieldSetValue("GPM", b.NomGrandPereMaternel)
                End If

                .FormFieldSetValue("NomEleveur", b.Nom)
                ' Commune is trimmed directly, which requires it to be non-null.
                .FormFieldSetValue("Commune", b.Commune.Trim)
            End With

            ' Handled is set unconditionally, because no record is screened out on this board.
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub
    End Class
End Namespace
