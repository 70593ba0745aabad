' Fills the Alsace-model Jersiaise board for one presented animal by writing its data into named
' form fields of a Word template. Loading sets the template path. The write step screens the breed
' code against "15", copies identity, parentage and breeder details, and chooses the
' milk-performance figures according to TypePerformanceLaitiere. Every pass through the write step
' marks the event handled, and the reset step marks itself handled after the inherited reset.
Option Strict On
Option Explicit On

Imports GallaTor.Extensions
Imports Lordaren.Core
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    Friend NotInheritable Class Doc_ManifElevage_PanneauxJersiaiseAlsace
        Inherits LordarenWordDocument(Of BovinPresente)

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Panneau - Race Jersiaise (Modèle Alsace)"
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

            ' The template file is resolved in the ManifElevage subfolder of the models directory.
            e.ModeleFileName = IO.Path.Combine(Me.ModeleDirectory.FullName, "ManifElevage", "Alsace - Pancarte Jersiaise.doc")
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            Dim b As BovinPresente
            b = e.DataEntity

            ' A missing RaceSujet, or any code other than "15", sets Cancel and Handled. OrElse
            ' stops before CodeRace is read when RaceSujet is Nothing.
            If b.RaceSujet Is Nothing OrElse b.RaceSujet.CodeRace <> "15" Then
                e.Cancel = True
                e.Handled = True
            End If

            With e.Document
                .FormFieldSetValue("Nom", b.NomBovin)
                .FormFieldSetValue("NumNat", b.NumeroBovinComplet)
                ' ToShortDateString formats the birth date with the current culture's short date
                ' pattern.
                .FormFieldSetValue("DtNaiss", b.DateNaissance.ToShortDateString)
                .FormFieldSetValue("N", b.NumeroOrdre)

                ' Null and empty names both take the two-space branch, so the Pere field is never
                ' written as an empty string. The Mere check below follows the same rule.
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

                .FormFieldSetValue("LibTypePerf", b.LibelleTypePerformanceLaitiere)
                .FormFieldSetValue("Lact", b.LibelleCourtTypePerformanceLaitiere)

                ' For types "MC" and "MCM", only the best-control production is shown, and Dur, TB
                ' and TA are cleared. Every other type shows the 305-day figures. Example: type
                ' "MC" with PerfLaitProdMeilleurControle 0 leaves Dur, Lait, TB and TA all blank.
                Select Case b.TypePerformanceLaitiere
                    Case "MC", "MCM"
                        .FormFieldSetValue("Dur", String.Empty)

                        If b.PerfLaitProdMeilleurControle = Decimal.Zero Then
                            .FormFieldSetValue("Lait", String.Empty)
                        Else
                            .FormFieldSetValue("Lait", b.PerfLaitProdMeilleurControle.ToNumberString(1))
                        End If

                        .FormFieldSetValue("TB", String.Empty)
                        .FormFieldSetValue("TA", String.Empty)

                    Case Else
                        ' Here each figure is tested separately, and a zero is written as an empty
                        ' field instead of a printed zero. A lactation of 280 days with
                        ' PerfLaitTB305Jours 0 shows Dur but leaves TB blank.
                        If b.PerfLaitDureeLactation = 0 Then
                            .FormFieldSetValue("Dur", String.Empty)
                        Else
                            .FormFieldSetValue("Dur", b.PerfLaitDureeLactation.ToNumberString)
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

                .FormFieldSetValue("NomEleveur", b.NomCheptelDetenteur)
                ' CodePostalCommuneComplet is trimmed before writing, so it must not be Nothing at
                ' this point.
                .FormFieldSetValue("CpCommune", b.CodePostalCommuneComplet.Trim)
            End With

            ' Handled is set on every path through this method, including records screened out
            ' above.
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub
    End Class
End Namespace
