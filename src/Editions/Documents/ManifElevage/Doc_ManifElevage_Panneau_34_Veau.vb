Option Strict On
Option Explicit On
Option Infer Off

Imports GallaTor.Objets
Imports GallaTor.Windows.Printing
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.Documents.ManifElevage

	''' <summary>
	''' Calf panel for race code "34": the Limousine calf template is filled only for entities of
	''' that race in category "VX", and every other entity is cancelled before the base writer runs.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_34_Veau
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Veau Limousine"
			End Get
		End Property

		''' <summary>
		''' The base handler runs first and the template path is assigned afterwards, so this path
		''' replaces any ModeleFileName the base may have set; the file is looked up in the
		''' ManifElevage subfolder of ModeleDirectory.
		''' </summary>
		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Veau Limousine.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				' AndAlso stops at a null RaceSujet before CodeRace is read, so an entity with no
				' race is rejected here instead of throwing; CodeRace and CodeCategorie are
				' compared as exact strings.
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "34" AndAlso .CodeCategorie = "VX") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					' A rejected entity gets both Cancel and Handled set and never reaches the
					' base writer, so this document writes nothing for it.
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Performance panel for race code "35", built on the performance base class rather than the
	''' presentation one; it accepts categories "VL", "GL" and "VT", the same three as the "46",
	''' "66" and mixed-race performance panels.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_35_PerfLait
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67_PerfLait

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Simmental (avec performances)"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Simmental - Performances.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				' The inner Or evaluates all three category comparisons, which gives the same
				' result as OrElse because the comparisons have no side effects. For example, race
				' "35" with category "GL" reaches the base writer, while race "35" with category
				' "BP" is cancelled here and matched instead by the presentation panel below.
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "35" AndAlso ((.CodeCategorie = "VL") Or (.CodeCategorie = "GL") Or (.CodeCategorie = "VT"))) Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Presentation panel for race code "35": only category "BP" is written, so together with the
	''' performance panel above, a race "35" entity in category "VX" is accepted by neither.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_35_Presentation
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Simmental"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Simmental - Présentation.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "35" AndAlso .CodeCategorie = "BP") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Presentation panel for race code "41"; no performance or calf panel for this code appears
	''' among these classes, so only category "BP" entities of race "41" get a race-specific panel
	''' here.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_41_Presentation
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Rouge des prés"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Rouge des prés - Présentation.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "41" AndAlso .CodeCategorie = "BP") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Performance panel for race code "46", with the same category set ("VL", "GL", "VT") as the
	''' other performance panels apart from "57".
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_46_PerfLait
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67_PerfLait

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Montbéliarde (avec performances)"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Montbéliarde - Performances.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "46" AndAlso ((.CodeCategorie = "VL") Or (.CodeCategorie = "GL") Or (.CodeCategorie = "VT"))) Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Presentation panel for race code "46", restricted to category "BP"; the calf panel below
	''' takes "VX" for the same race.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_46_Presentation
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Montbéliarde"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Montbéliarde - Présentation.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "46" AndAlso .CodeCategorie = "BP") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Calf panel for race code "46", accepting only category "VX".
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_46_Veau
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Veau Montbéliarde"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Veau Montbéliarde.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "46" AndAlso .CodeCategorie = "VX") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Performance panel for race code "57": unlike the other race performance panels, it drops
	''' "VT" and also requires a milk performance type other than "XX".
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_57_PerfLait
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67_PerfLait

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Vosgienne (avec performances)"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Vosgienne - Performances.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				' Three conditions must all hold: race "57", category "VL" or "GL", and
				' TypePerformanceLaitiere not equal to "XX". For example, a "VL" entity whose type
				' is "XX" fails here and falls to the presentation panels for race "57".
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "57" AndAlso ((.CodeCategorie = "VL") Or (.CodeCategorie = "GL")) AndAlso (.TypePerformanceLaitiere <> "XX")) Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Presentation panel for race code "57", accepting exactly the entities the performance panel
	''' above rejects on category or performance type, but only when NumeroOrdre is empty.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_57_Presentation
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Vosgienne"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Vosgienne - Présentation.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				' The middle test is the negation of the performance panel's category and type
				' test: "BP", or "VL" with type "XX", both pass it. The plain And between the two
				' Boolean comparisons acts as a logical and. String.IsNullOrEmpty treats Nothing
				' and "" the same, so any non-empty order number cancels the entity.
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "57" AndAlso ((.CodeCategorie <> "VL" And .CodeCategorie <> "GL") Or (.TypePerformanceLaitiere = "XX")) AndAlso String.IsNullOrEmpty(.NumeroOrdre)) Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Same selection as the race "57" presentation panel, but with its own template. It also fills
	''' form field "N" after the base writer has run.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_57_Presentation_AvecNumCatalogue
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Vosgienne"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Vosgienne - Présentation avec num catalogue.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				' The selection is character for character the same as the plain race "57"
				' presentation panel, so both classes accept the same entities and differ only in
				' template and the "N" field.
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "57" AndAlso ((.CodeCategorie <> "VL" And .CodeCategorie <> "GL") Or (.TypePerformanceLaitiere = "XX")) AndAlso String.IsNullOrEmpty(.NumeroOrdre)) Then
					' The base writer runs before field "N" is set, so the value written below is
					' what ends up in that field of the document the base has filled.
					MyBase.OnDocumentBeginWriteData(e)
					Dim doc As Office.Interop.WordDocument = e.Document
					' Nothing, an empty string and the placeholder "XX" all produce two spaces in
					' field "N"; any other value is copied as it is.
					If (String.IsNullOrEmpty(.NumeroOrdre) OrElse .NumeroOrdre = "XX") Then
						doc.FormFieldSetValue("N", "  ")
					Else
						doc.FormFieldSetValue("N", .NumeroOrdre)
					End If
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Performance panel for race code "66", accepting categories "VL", "GL" and "VT".
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_66_PerfLait
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67_PerfLait

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Prim'Holstein (avec performances)"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau PrimHolstein - Performances.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "66" AndAlso ((.CodeCategorie = "VL") Or (.CodeCategorie = "GL") Or (.CodeCategorie = "VT"))) Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Presentation panel for race code "66", category "BP" only.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_66_Presentation
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Prim'Holstein"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau PrimHolstein - Présentation.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "66" AndAlso .CodeCategorie = "BP") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Calf panel for race code "66", category "VX" only.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_66_Veau
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Veau Prim'Holstein"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau Veau PrimHolstein.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)
			With e.DataEntity
				If (.RaceSujet IsNot Nothing AndAlso .RaceSujet.CodeRace = "66" AndAlso .CodeCategorie = "VX") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Performance panel for every race that has no performance panel of its own among these
	''' classes. The race name is written into the document by this class, and the category filter
	''' is applied after that.
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_TR_PerfLait
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67_PerfLait

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Divers (avec performances)"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau NonRacial - Performances.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)

			' "XX" stands in when RaceSujet is null, so a missing race matches none of the
			' excluded codes and falls to Case Else.
			Dim codeRace As String = "XX"
			With e.DataEntity
				If (.RaceSujet IsNot Nothing) Then
					codeRace = .RaceSujet.CodeRace
				End If

				' Codes "35", "46", "66" and "57" are left to their own performance panels. Race
				' "34" is not excluded, so for example a race "34" entity in category "VL" is
				' accepted here.
				Select Case codeRace
					Case "35", "46", "66", "57"
						e.Cancel = True
						e.Handled = True
						Exit Sub

					Case Else
						' This marker text is written only when RaceSujet is null; otherwise the
						' race label is uppercased with the invariant culture, and a null Libelle
						' there would throw.
						Dim contenu As String = "!! ERROR !!"
						If (.RaceSujet IsNot Nothing) Then
							contenu = "RACE " & .RaceSujet.Libelle.ToUpperInvariant
						End If
						' The NomRace field is set before the category test below, so a rejected
						' category still leaves this value in the document that was passed in.
						e.Document.FormFieldSetValue("NomRace", contenu)
				End Select

				' Tracing race "34" with category "VT": the Select writes "RACE " plus the
				' uppercased label, then this test passes and the base writer runs. The same race
				' with category "BP" is cancelled here.
				If (.CodeCategorie = "VL") Or (.CodeCategorie = "GL") Or (.CodeCategorie = "VT") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

	''' <summary>
	''' Presentation panel for every race not covered by a race-specific panel, filling NomRace in
	''' the same way as the mixed-race performance panel and then keeping only category "BP".
	''' </summary>
	Friend NotInheritable Class Doc_ManifElevage_Panneau_TR_Presentation
		Inherits Doc_ManifElevage_Base_PanneauxRaciaux67

		Public Sub New(services As IServiceProvider)
			MyBase.New(services)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				Return "Panneau - Bovin Divers"
			End Get
		End Property

		Protected Overrides Sub OnLoadingDocuments(e As GallaTor.Objets.Editions.LoadingDocumentsInteropEventArgs)
			MyBase.OnLoadingDocuments(e)
			ArgumentNullException.ThrowIfNull(e)

			e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "ManifElevage", "Panneau NonRacial - Présentation.doc")
		End Sub

		Protected Overrides Sub OnDocumentBeginWriteData(e As GallaTor.Objets.Editions.DocumentWriteDataEventArgs(Of BovinPresente, Office.Interop.WordDocument))
			ArgumentNullException.ThrowIfNull(e)

			' As in the performance panel, the default "XX" sends an entity without a race to Case
			' Else, where NomRace receives the error marker.
			Dim codeRace As String = "XX"
			With e.DataEntity
				If (.RaceSujet IsNot Nothing) Then
					codeRace = .RaceSujet.CodeRace
				End If

				Select Case codeRace
					' This list is longer than the performance panel's: it adds "34" and "41",
					' which have race-specific panels here, and also "14", "21" and "23", which
					' have no class in this file. Entities with any of these codes are cancelled
					' before NomRace is touched.
					Case "14", "21", "23", "34", "35", "41", "46", "66", "57"
						e.Cancel = True
						e.Handled = True
						Exit Sub

					Case Else
						' For a non-null RaceSujet, the label is uppercased with the invariant
						' culture and prefixed with "RACE ", so the result does not depend on the
						' current culture.
						Dim contenu As String = "!! ERROR !!"
						If (.RaceSujet IsNot Nothing) Then
							contenu = "RACE " & .RaceSujet.Libelle.ToUpperInvariant
						End If
						e.Document.FormFieldSetValue("NomRace", contenu)
				End Select

				' Only category "BP" reaches the base writer. For example, an unlisted race in
				' category "VX" has NomRace already written by the Select above and is then
				' cancelled here.
				If (.CodeCategorie = "BP") Then
					MyBase.OnDocumentBeginWriteData(e)
				Else
					e.Cancel = True
					e.Handled = True
				End If
			End With
		End Sub

	End Class

End Namespace
