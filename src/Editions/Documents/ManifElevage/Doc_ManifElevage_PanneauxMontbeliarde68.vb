' Fills the model-68 Montbéliarde board for one presented animal through named form fields in a
' Word template. Loading sets the template path. The write step checks the breed code against
' "46", writes order number, identity, sire, dam and maternal grandsire, then chooses the
' milk-performance figures from TypePerformanceLaitiere. The breeder name and commune come last,
' and the event is marked handled. The reset step marks itself handled after the inherited reset.
Option Strict On
Option Explicit On

Imports GallaTor.Extensions
Imports Lordaren.Core
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    Friend NotInheritable Class Doc_ManifElevage_PanneauxMontbeliarde68
        Inherits LordarenWordDocument(Of BovinPresente)

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Panneau - Race Montbéliarde (Modèle 68)"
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

            ' The template resides in the ManifElevage subfolder of the models directory.
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "ManifElevage", "68 - Pancarte Montbéliarde.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            Dim b As BovinPresente
            b = e.DataEntity

            ' When RaceSujet is Nothing, ?. yields Nothing, and VB string comparison treats that
            ' as an empty string. Such a record is therefore cancelled, just like any code other
            ' than "46".
            If b.RaceSujet?.CodeRace <> "46" Then
                e.Cancel = True
                e.Handled = True
            End If

            With e.Document
                ' This template's field names (NumOrdre, NTrav, DtNais, Jours) differ from those
                ' of the Jersiaise board, so each name must match a form field in this .doc.
                .FormFieldSetValue("NumOrdre", b.NumeroOrdre)
                .FormFieldSetValue("Nom", b.NomBovin)
                .FormFieldSetValue("NTrav", b.NumeroTravail)
                .FormFieldSetValue("DtNais", b.DateNaissance.ToShortDateString)

                ' A null or empty parent name is written as two spaces. The Mere and GPM checks
                ' below apply the same rule independently.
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

                .FormFieldSetValue("Lact", b.LibelleCourtTypePerformanceLaitiere)

                ' Types "MC" and "MCM" show only the best-control production and clear Jours, TB
                ' and TA. Every other type shows the 305-day figures. Example: type "MCM" with a
                ' best-control production of 0 leaves all four fields blank.
                Select Case b.TypePerformanceLaitiere
                    Case "MC", "MCM"
                        .FormFieldSetValue("Jours", String.Empty)

                        If b.PerfLaitProdMeilleurControle = Decimal.Zero Then
                            .FormFieldSetValue("Lait", String.Empty)
                        Else
                            .FormFieldSetValue("Lait", b.PerfLaitProdMeilleurControle.ToNumberString(1))
                        End If

                        .FormFieldSetValue("TB", String.Empty)
                        .FormFieldSetValue("TA", String.Empty)

                    Case Else
                        ' Each figure is tested on its own, and a zero becomes an empty field
                        ' rather than a printed 0. A 305-day record with production 6000 and TA 0
                        ' shows Lait and leaves TA blank.
                        If b.PerfLaitDureeLactation = 0 Then
                            .FormFieldSetValue("Jours", String.Empty)
                        Else
                            .FormFieldSetValue("Jours", b.PerfLaitDureeLactation.ToNumberString)
                        End If

                        If b.PerfLaitProduction305Jours = 0 Then
                            .FormFieldSetValue("Lait", String.Empty)
                        Else
                            .FormFieldSetValue("Lait", b.PerfLaitProduction305Jours.ToNumberString)
                        End If

                        If b.PerfLaitTB305Jours = Decimal.Zero Then
                            .FormFieldSetValue("TB", String.Empty)
                        Else
                            .FormFieldSetValue("TB", b.PerfLaitTB305Jours.ToNumberString(1))
                        End If

                        If b.PerfLaitTA305Jours = Decimal.Zero Then
                            .FormFieldSetValue("TA", String.Empty)
                        Else
                            .FormFieldSetValue("TA", b.PerfLaitTA305Jours.ToNumberString(1))
                        End If
                End Select

                .FormFieldSetValue("NomEleveur", b.Nom)
                ' Commune is trimmed directly, so it must not be Nothing.
                .FormFieldSetValue("Commune", b.Commune.Trim)
            End With

            ' Handled is set on every path, including records cancelled by the breed check.
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub
    End Class
End Namespace
