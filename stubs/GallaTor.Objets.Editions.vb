' Replacement of GallaTor.Objets.Editions (another assembly of the larger program): the mail-merge
' base with one document group, and its one-off edition of the items into a folder.
Imports System.IO

Namespace GallaTor.Objets.Editions

    Public Interface IEditHisto
    End Interface

    Public Interface IEditHistoView
    End Interface

    Public Interface IEditionPonctuelle(Of T)
        Property Selected As Boolean
    End Interface

    Public Class LoadingDocumentsInteropEventArgs
        Inherits EventArgs
        Public Property ModeleFileName As String
    End Class

    Public Class DocumentWriteDataEventArgs(Of T, TDoc)
        Inherits EventArgs

        Public Sub New(dataEntity As T, document As TDoc)
            Me.DataEntity = dataEntity
            Me.Document = document
        End Sub

        Public ReadOnly Property DataEntity As T
        Public ReadOnly Property Document As TDoc
        Public Property Cancel As Boolean
        Public Property Handled As Boolean
    End Class

    ''' <summary>One document of a group: it names its template and writes the item into it.</summary>
    Public MustInherit Class BaseOfficeInteropDocument(Of T)

        Public MustOverride ReadOnly Property Description As String

        Protected Overridable ReadOnly Property WaitOnEmptyPrintPool As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
        End Sub

        Protected Overridable Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of T, GallaTor.Office.Interop.WordDocument))
        End Sub

        Protected Overridable Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of T, GallaTor.Office.Interop.WordDocument))
        End Sub

        ''' <summary>The text this document writes for the item, or Nothing when it cancels.</summary>
        Friend Function Write(item As T) As String
            Dim loading As New LoadingDocumentsInteropEventArgs()
            OnLoadingDocuments(loading)
            Dim e As New DocumentWriteDataEventArgs(Of T, GallaTor.Office.Interop.WordDocument)(item, New GallaTor.Office.Interop.WordDocument(loading.ModeleFileName))
            OnDocumentBeginWriteData(e)
            Dim text = If(e.Cancel, Nothing, e.Document.Text)
            OnDocumentResetWrittenData(New DocumentWriteDataEventArgs(Of T, GallaTor.Office.Interop.WordDocument)(item, e.Document))
            Return text
        End Function

    End Class

    Public Class DocumentsGroup(Of T)
        Public Sub New(ParamArray documents() As BaseOfficeInteropDocument(Of T))
            Me.Documents = documents.ToList()
        End Sub

        Public ReadOnly Property Documents As IList(Of BaseOfficeInteropDocument(Of T))
    End Class

    ''' <summary>
    ''' A mail-merge on one document group. EditerPonctuel writes, for each item, what the documents
    ''' of the group accept into one file named SaveFileName(item) + "." + SaveFileWordExtension(item).
    ''' </summary>
    Public MustInherit Class BaseOfficeInteropMonoGroupPublipostage(Of T)

        Private ReadOnly _Group As DocumentsGroup(Of T)
        Private ReadOnly _Items As New List(Of T)

        Protected Sub New(uniqueGroup As DocumentsGroup(Of T))
            ArgumentNullException.ThrowIfNull(uniqueGroup)
            _Group = uniqueGroup
        End Sub

        Public MustOverride ReadOnly Property CanEditMasse As Boolean
        Public MustOverride ReadOnly Property CanEditPonctuelle As Boolean
        Public MustOverride ReadOnly Property CanEditRelance As Boolean
        Public MustOverride ReadOnly Property CanSuiviReponse As Boolean

        Protected Overridable ReadOnly Property AllowChooseDocuments As Boolean
            Get
                Return True
            End Get
        End Property

        Protected MustOverride Function LoadEntity(edit As IEditHisto) As T
        Protected MustOverride Function UpdateEditToDatabase(edit As IEditHistoView) As Boolean
        Protected MustOverride Function SaveFileName(item As T) As String

        Protected Overridable Function SaveFileWordExtension(item As T) As String
            Return "docx"
        End Function

        Public ReadOnly Property Items As IReadOnlyList(Of T)
            Get
                Return _Items
            End Get
        End Property

        Public Sub ClearItems()
            _Items.Clear()
        End Sub

        Protected Sub InternalAjouterElement(item As T)
            _Items.Add(item)
        End Sub

        Protected Sub InternalSupprimerElement(item As T)
            _Items.Remove(item)
        End Sub

        ''' <summary>Re-creates an item from an edition history.</summary>
        Public Function LoadFromHisto(edit As IEditHisto) As T
            Return LoadEntity(edit)
        End Function

        ''' <summary>Writes an edition back to the database.</summary>
        Public Function UpdateFromHisto(edit As IEditHistoView) As Boolean
            Return UpdateEditToDatabase(edit)
        End Function

        ''' <summary>The one-off edition of the items into a folder; returns the files written.</summary>
        Public Function EditerPonctuel(folder As String) As IList(Of String)
            If Not CanEditPonctuelle Then Throw New NotSupportedException("Édition ponctuelle non prise en charge.")
            Directory.CreateDirectory(folder)
            Dim files As New List(Of String)
            For Each item In _Items
                Dim texts = _Group.Documents.Select(Function(d) d.Write(item)).Where(Function(t) t IsNot Nothing).ToList()
                If texts.Count = 0 Then Continue For
                Dim path = IO.Path.Combine(folder, SaveFileName(item) & "." & SaveFileWordExtension(item))
                File.WriteAllText(path, String.Join(vbFormFeed, texts))
                files.Add(path)
            Next
            Return files
        End Function

    End Class

End Namespace

Namespace GallaTor.Office.Interop

    ''' <summary>
    ''' Stand-in for Microsoft Word (a host program, not rebuilt here): it opens a plain-text template
    ''' whose form fields are written «Name», fills them and gives the filled text.
    ''' </summary>
    Public Class WordDocument
        Private ReadOnly _Template As String
        Private ReadOnly _Values As New Dictionary(Of String, String)

        Public Sub New(templatePath As String)
            _Template = File.ReadAllText(templatePath)
        End Sub

        ''' <summary>Fills a form field; as in Word, a field the template lacks is an error.</summary>
        Public Sub FormFieldSetValue(name As String, value As String)
            If Not _Template.Contains("«" & name & "»") Then Throw New ArgumentException("Le champ de formulaire '" & name & "' n'existe pas dans le modèle.", NameOf(name))
            _Values(name) = value
        End Sub

        ''' <summary>The template with each field replaced by its value (empty when never set).</summary>
        Public ReadOnly Property Text As String
            Get
                Return System.Text.RegularExpressions.Regex.Replace(_Template, "«([^»]+)»", Function(m) If(_Values.GetValueOrDefault(m.Groups(1).Value), String.Empty))
            End Get
        End Property
    End Class

End Namespace

Namespace Lordaren.Core.Editions

    ''' <summary>
    ''' Replacement of the Word document base of Lordaren.Core.Editions (another assembly): the
    ''' templates are read from the Modeles folder beside the program.
    ''' </summary>
    Public MustInherit Class LordarenWordDocument(Of T)
        Inherits GallaTor.Objets.Editions.BaseOfficeInteropDocument(Of T)

        ''' <summary>The services and the number of copies serve printing, which is not done here.</summary>
        Protected Sub New(services As IServiceProvider, nombreExemplaires As Integer)
        End Sub

        Protected ReadOnly Property ModeleDirectory As IO.DirectoryInfo
            Get
                Return New IO.DirectoryInfo(IO.Path.Combine(AppContext.BaseDirectory, "Modeles"))
            End Get
        End Property
    End Class

End Namespace
