' Fills a presentation board from a Word template, limited to animals with breed code "34" in
' category "BP". Loading sets the template path. Each record is then screened before writing:
' matches reach the inherited write step, and others are cancelled and marked handled so no board
' is produced.
Option Strict On
Option Explicit On

Imports Lordaren.Core
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    Friend NotInheritable Class Doc_ManifElevage_Panneau_34_Presentation
        Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Panneau - Bovin Limousine"
            End Get
        End Property

        Public Sub New(services As IServiceProvider)
            MyBase.New(services)
        End Sub

        Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' The template is expected in the ManifElevage subfolder under the models directory
            ' supplied by the base document.
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "ManifElevage", "Panneau Limousine - Présentation.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            Dim b As BovinPresente
            b = e.DataEntity
            ' Because AndAlso short-circuits, a record with no RaceSujet is cancelled rather than
            ' dereferenced. A record with code "34" but category "VA" is cancelled too.
            If b.RaceSujet IsNot Nothing AndAlso b.RaceSujet.CodeRace = "34" AndAlso b.CodeCategorie = "BP" Then
                MyBase.OnDocumentBeginWriteData(e)
            Else
                e.Cancel = True
                e.Handled = True
            End If
        End Sub
    End Class
End Namespace
