' Base class for single-group mail-merge panels over presented animals that support only one-off
' editions. Mass, reminder, reply-tracking and document choice are all switched off, and
' historised editions throw NotSupportedException. Items enter through AjouterElement and leave
' through SupprimerElement. Both methods share a set of animal IDs, so the same animal is never
' added twice to the base list. Each output file is named from the holder herd number and the
' animal number, with fallbacks when either is missing.
#Region " Imports "

Imports System.Drawing

Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions

Imports Lordaren.Elevage.Editions.GroupeDocuments
Imports Lordaren.Elevage.Objets
Imports Lordaren.Elevage.Objets.ManifElevage

#End Region

Namespace Editions.Publipostages

    Public MustInherit Class PanneauBovinBasePublipostage
        Inherits BaseOfficeInteropMonoGroupPublipostage(Of BovinPresente)
        Implements IEditionPonctuelle(Of BovinPresente)

#Region " Constructeur(s) "

        ''' <summary>
        ''' The single group is passed unchanged to the base class and is the only group this
        ''' edition works with.
        ''' </summary>
        Protected Sub New(uniqueGroup As GrpBaseManifElevageBovin)
            MyBase.New(uniqueGroup)
        End Sub

#End Region

#Region " IEdition "

        ''' <summary>
        ''' These capability flags are sealed, so no derived panel can enable mass, reminder or
        ''' reply-tracking editions; only the one-off kind is enabled.
        ''' </summary>
        Public NotOverridable Overrides ReadOnly Property CanEditMasse As Boolean
            Get
                Return False
            End Get
        End Property

        Public NotOverridable Overrides ReadOnly Property CanEditPonctuelle As Boolean
            Get
                Return True
            End Get
        End Property

        Public NotOverridable Overrides ReadOnly Property CanEditRelance As Boolean
            Get
                Return False
            End Get
        End Property

        Public NotOverridable Overrides ReadOnly Property CanSuiviReponse As Boolean
            Get
                Return False
            End Get
        End Property

        Protected NotOverridable Overrides ReadOnly Property AllowChooseDocuments As Boolean
            Get
                Return False
            End Get
        End Property

        '*********************************************************************
        '
        ' Crée une entité depuis un historique.
        ' 
        ' **** Note : fonctionnalité non implementée au sein de la manif élevage
        ' 
        ' à transmettre en paramètres :
        ' 	- edit : historique : GallaTor.Objets.Editions.IEditHisto
        ' 
        ' * valeur de retour :
        ' 			- type : Lordaren.Elevage.Objets.ManifElevage.BovinPresente
        '   			- description : nouvelle entité créée
        '
        '*********************************************************************
        Protected NotOverridable Overrides Function LoadEntity(edit As IEditHisto) As BovinPresente
            Throw New NotSupportedException("Les éditions relatives aux panneaux des manifestations d'élevage ne prennent pas en charge les éditions historisées.")
        End Function

        '*********************************************************************
        '		
        ' Mise à jour de la base de données à partir d'une édition.
        '		
        ' **** Note : fonctionnalité non implementée au sein de la manif élevage
        '		
        ' à transmettre en paramètres :
        ' 	- edit : données : GallaTor.Objets.Editions.IEditHistoView
        '
        ' * valeur de retour :
        ' 			- type : System.Boolean
        '   			- description : pas de retour
        '
        '*********************************************************************
        Protected NotOverridable Overrides Function UpdateEditToDatabase(edit As IEditHistoView) As Boolean
            Throw New NotSupportedException("Les éditions relatives aux panneaux des manifestations d'élevage ne prennent pas en charge les éditions historisées.")
        End Function

#End Region

#Region " BaseOpenOfficePublipostage "

        ''' <summary>
        ''' Builds the name as herd number, a dash, then the animal part. With no herd number, no
        ''' animal number and IdBovin 42, the result is "Cheptel_Non_Connu - Bovin ID=42". With both
        ''' numbers present, it uses the herd Numero and NumeroBovinComplet. A null item throws
        ''' ArgumentNullException.
        ''' </summary>
        Protected Overrides Function SaveFileName(ByVal item As BovinPresente) As String
            ArgumentNullException.ThrowIfNull(item)

            Dim nomFichierCheptel As String =
                If(
                    item.NumeroCheptelDetenteur Is Nothing,
                    "Cheptel_Non_Connu",
                    item.NumeroCheptelDetenteur.Numero
                )

            Dim nomFichierBovin As String =
                If(
                    item.NumeroBovin Is Nothing,
                    "Bovin ID={0}".ToFormatInvariant(item.IdBovin),
                    item.NumeroBovinComplet
                )

            Return "{0} - {1}".ToFormatInvariant(nomFichierCheptel, nomFichierBovin)
        End Function

        Protected Overrides Function SaveFileWordExtension(ByVal item As BovinPresente) As String
            Return "doc"
        End Function

#End Region

#Region " Base Lists "

        ''' <summary>
        ''' Resets the ID set along with the base list, so an animal removed by clearing can be
        ''' added again. The set is reset only here.
        ''' </summary>
        Public Overloads Sub ClearItems()
            MyBase.ClearItems()

            _DicBovins = New HashSet(Of Integer)
        End Sub

#End Region

#Region " Ajout / Suppression éléments "

        Public Sub AjouterElement(entity As BovinPresente)
            ' A null entity, or an animal whose IdBovin is already in the set, is ignored
            ' silently, so duplicates are decided by ID, not by object reference.
            If (entity Is Nothing) OrElse _DicBovins.Contains(entity.IdBovin) Then
                Return
            End If

            InternalAjouterElement(entity)

            ' The ID is recorded only after InternalAjouterElement returns, so if that call
            ' throws, the animal is not marked as present.
            _DicBovins.Add(entity.IdBovin)
        End Sub

        Public Sub SupprimerElement(entity As BovinPresente)
            ' Removal is skipped when the ID was never added, so InternalSupprimerElement is not
            ' called for animals that are not in the list.
            If (entity Is Nothing) OrElse Not _DicBovins.Contains(entity.IdBovin) Then
                Return
            End If

            InternalSupprimerElement(entity)

            _DicBovins.Remove(entity.IdBovin)
        End Sub

        ''' <summary>
        ''' IDs of the animals currently in the list; the set must change together with every add,
        ''' remove and clear.
        ''' </summary>
        Private _DicBovins As New HashSet(Of Integer)

#End Region

#Region " Publipostage - Activation "

        ''' <summary>
        ''' Always True in this class; derived panels may override it.
        ''' </summary>
        Public Overloads Overridable ReadOnly Property Active As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region " Sélection "

        Public Property Selected As Boolean Implements IEditionPonctuelle(Of BovinPresente).Selected
            Get
                Return _Selected
            End Get
            Set(value As Boolean)
                _Selected = value
            End Set
        End Property

        Private _Selected As Boolean = False

#End Region

#Region " Abstraits "

        ''' <summary>
        ''' Descriptive values that each concrete panel must provide; no code in this class reads
        ''' them.
        ''' </summary>
        Public MustOverride ReadOnly Property FormatPapier As String

        Public MustOverride ReadOnly Property TypeImpression As String

        Public MustOverride ReadOnly Property ImageExemple As Bitmap

        Public MustOverride ReadOnly Property RacesPossibles As String

        Public MustOverride ReadOnly Property CategoriesPossibles As String

#End Region

    End Class

End Namespace
