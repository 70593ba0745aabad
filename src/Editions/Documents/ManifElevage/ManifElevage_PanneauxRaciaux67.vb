' Two abstract Word documents for race panels. The first writes a bovine's name, its identifier,
' its parents' names and valid identifiers, its birth date and the breeder's details into the
' template's form fields. The second derives from it: it runs that writing first, then adds the
' order number and the milk-performance block. Both set Handled at the end. Concrete subclasses
' have to supply whatever this pair leaves undefined, such as the template path and Description.
Imports GallaTor.Extensions
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage
    ''' <summary>
    ''' Classe Document de base des panneaux raciaux (Modèle 67)
    ''' </summary>
    Friend MustInherit Class Doc_ManifElevage_Base_PanneauxRaciaux67

        Inherits Lordaren.Core.Editions.LordarenWordDocument(Of BovinPresente)

        ''' <summary>
        ''' Initialise une nouvelle instance de la classe <see cref="Doc_ManifElevage_Base_PanneauxRaciaux67"></see> 
        ''' </summary>
        ''' <param name="services">Collection qui fournit un mécanisme pour extraire un objet service.</param>
        Protected Sub New(services As IServiceProvider)
            MyBase.New(services, 1)
        End Sub

        ''' <summary>
        ''' Déclenche l'événement correspondant dans l'impression du document.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ' The base handler runs before the null check. Subclasses that call this method first
            ' rely on that check before they read e.DataEntity themselves.
            MyBase.OnDocumentBeginWriteData(e)
            If e Is Nothing Then Throw New ArgumentNullException("e")

            Dim data As BovinPresente = e.DataEntity
            With e.Document
                .FormFieldSetValue("NomBovin", data.NomBovin)
                ' NumeroBovin is read without a check, so it must not be Nothing. The parent
                ' identifiers below are checked.
                .FormFieldSetValue("NumIpgSujet", data.NumeroBovin.IdentifiantBovinFormatted)

                If String.IsNullOrEmpty(data.NomPere) = True Then
                    .FormFieldSetValue("NomPere", "  ")
                Else
                    .FormFieldSetValue("NomPere", data.NomPere)
                End If

                ' A parent identifier is printed only when it is present and IsValid returns True.
                ' Otherwise the field gets two spaces, the same placeholder used for a missing
                ' name.
                If data.NumeroPere Is Nothing OrElse data.NumeroPere.IsValid = False Then
                    .FormFieldSetValue("NumIpgPere", "  ")
                Else
                    .FormFieldSetValue("NumIpgPere", data.NumeroPere.IdentifiantBovinFormatted)
                End If

                If String.IsNullOrEmpty(data.NomMere) = True Then
                    .FormFieldSetValue("NomMere", "  ")
                Else
                    .FormFieldSetValue("NomMere", data.NomMere)
                End If

                If data.NumeroMere Is Nothing OrElse data.NumeroMere.IsValid = False Then
                    .FormFieldSetValue("NumIpgMere", "  ")
                Else
                    .FormFieldSetValue("NumIpgMere", data.NumeroMere.IdentifiantBovinFormatted)
                End If

                .FormFieldSetValue("DtNaiss", data.DateNaissance.ToShortDateString)

                .FormFieldSetValue("NomEleveur", data.Nom)
                ' String.Concat treats Nothing as empty, and Trim drops the edge spaces. For
                ' example, an empty CodePostal with Commune "X" gives " X", which becomes "X".
                .FormFieldSetValue("CommuneEleveur", String.Concat(data.CodePostal, " ", data.Commune).Trim)
            End With
            ' Handled is set here, and again by the PerfLait subclass after it adds its own
            ' fields.
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Déclenche l'événement correspondant dans l'impression du document.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnDocumentResetWrittenData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ' The base reset is followed by setting Handled, with no other cleanup of the written
            ' fields.
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub

        Protected Overrides ReadOnly Property WaitOnEmptyPrintPool As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Adds the order number and the milk-performance fields on top of the base panel fields.
    ''' Subclasses still supply the template and description.
    ''' </summary>
    Friend MustInherit Class Doc_ManifElevage_Base_PanneauxRaciaux67_PerfLait
        Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

        ''' <summary>
        ''' Initialise une nouvelle instance de la classe <see cref="Doc_ManifElevage_Base_PanneauxRaciaux67_PerfLait"></see> 
        ''' </summary>
        ''' <param name="services">Collection qui fournit un mécanisme pour extraire un objet service.</param>
        Protected Sub New(services As IServiceProvider)
            MyBase.New(services)
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, GallaTor.Office.Interop.WordDocument))
            ' Calling the base first writes the common fields and throws ArgumentNullException
            ' when e is Nothing. Without that call, the e.DataEntity read below would fail with a
            ' null reference.
            MyBase.OnDocumentBeginWriteData(e)

            Dim data As BovinPresente = e.DataEntity
            With e.Document
                ' An empty order number and the "XX" value both print as two spaces.
                If String.IsNullOrEmpty(data.NumeroOrdre) OrElse data.NumeroOrdre = "XX" Then
                    .FormFieldSetValue("N", "  ")
                Else
                    .FormFieldSetValue("N", data.NumeroOrdre)
                End If

                ' A type of "XX" clears all six performance fields at once. Any other type fills
                ' them field by field.
                If data.TypePerformanceLaitiere = "XX" Then
                    .FormFieldSetValue("LibPerf", String.Empty)
                    .FormFieldSetValue("NuLac", String.Empty)
                    .FormFieldSetValue("DuLac", String.Empty)
                    .FormFieldSetValue("Lait", String.Empty)
                    .FormFieldSetValue("TB", String.Empty)
                    .FormFieldSetValue("TA", String.Empty)
                Else
                    .FormFieldSetValue("LibPerf", data.LibelleTypePerformanceLaitiere)

                    If data.PerfLaitNumeroLactation = 0 Then
                        .FormFieldSetValue("NuLac", String.Empty)
                    Else
                        .FormFieldSetValue("NuLac", data.PerfLaitNumeroLactation.ToNumberString)
                    End If

                    ' The duration is capped at 305. For example, 0 leaves the field empty, 280
                    ' prints "280", and 320 prints "305".
                    If data.PerfLaitDureeLactation = 0 Then
                        .FormFieldSetValue("DuLac", String.Empty)
                    ElseIf data.PerfLaitDureeLactation > 305 Then
                        .FormFieldSetValue("DuLac", "305")
                    Else
                        .FormFieldSetValue("DuLac", data.PerfLaitDureeLactation.ToNumberString)
                    End If

                    ' Lait depends on the lactation number, not on the production value. With
                    ' lactation number 0 it stays empty even if a production exists. "MC" and
                    ' "MCM" use the best-control value with pattern "#0.0", and every other type
                    ' uses the 305-day total with "# ##0".
                    If data.PerfLaitNumeroLactation = 0 Then
                        .FormFieldSetValue("Lait", String.Empty)
                    ElseIf data.TypePerformanceLaitiere = "MC" Or data.TypePerformanceLaitiere = "MCM" Then
                        .FormFieldSetValue("Lait", data.PerfLaitProdMeilleurControle.ToCustomString("#0.0"))
                    Else
                        .FormFieldSetValue("Lait", data.PerfLaitProduction305Jours.ToCustomString("# ##0"))
                    End If
                    ' TB and TA are cleared when zero and otherwise use the same "#0.0" pattern as
                    ' the best-control production.
                    If data.PerfLaitTB305Jours = 0 Then
                        .FormFieldSetValue("TB", String.Empty)
                    Else
                        .FormFieldSetValue("TB", data.PerfLaitTB305Jours.ToCustomString("#0.0"))
                    End If

                    If data.PerfLaitTA305Jours = 0 Then
                        .FormFieldSetValue("TA", String.Empty)
                    Else
                        .FormFieldSetValue("TA", data.PerfLaitTA305Jours.ToCustomString("#0.0"))
                    End If
                End If
            End With
            e.Handled = True
        End Sub
    End Class


End Namespace
