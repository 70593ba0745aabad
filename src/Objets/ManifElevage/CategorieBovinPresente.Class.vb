' Wraps RefEdeDivers entries whose reference code is MAELCA as bovine categories, exposing ValRef
' as Code and LibRef as Libelle. A shared dictionary keyed by Code is built on first use from
' CategorieBovinPresenteCollection.Load(True), so it includes the -- entry. GetCategorie,
' CategorieExists and ToutesCategories all read from that dictionary, which is never reloaded once
' built.
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports GallaTor.Extensions
Imports Lordaren.Elevage.Objets.References

Namespace Objets.ManifElevage
    <Serializable()> _
    Public NotInheritable Class CategorieBovinPresente
        Inherits RefEdeDivers
        Implements ICopyable(Of CategorieBovinPresente)

#Region "  Constantes  "

        ''' <summary>
        ''' Value of the entry that stands for all categories; EstToutesCategories tests for it and
        ''' ToutesCategories fetches it.
        ''' </summary>
        Friend Const _CODE_TOUTES_CATEGORIES As String = "--"
        Friend Const _CODE_REFERENCE As String = "MAELCA"

#End Region 'Constantes

#Region "  Champs Privés  "

        Private Shared _DicCat As CategorieBovinPresenteDictionary

#End Region 'Champs Privés

#Region "  Constructeurs  "

        Private Sub New()
            'constructeur privé pour empêcher l'instanciation de cette classe
        End Sub

        ''' <summary>
        ''' The base is built and its order copied before the reference code is checked. A reference
        ''' of any other code therefore throws InvalidOperationException instead of producing a
        ''' category.
        ''' </summary>
        Friend Sub New(ByVal ref As RefEdeDivers)
            MyBase.New(ref.CodeRef, ref.ValRef, ref.LibRef)
            MyBase.SetOrdre(ref.Ordre)
            If ref.CodeRef <> _CODE_REFERENCE Then
                Throw New InvalidOperationException(
                    "Une reférence de dont le code est '{0}' ne peut être ajoutée à l'objet 'CategorieBovinPresente'".ToFormatInvariant(ref.CodeRef))
            End If
        End Sub

        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                        ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region 'Constructeurs

#Region "  Propriétés  "

        Public Function Copy() As CategorieBovinPresente Implements ICopyable(Of CategorieBovinPresente).Copy
            Return CType(CopyCore(), CategorieBovinPresente)
        End Function

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Catégorie de bovin présenté"
            End Get
        End Property

        Public ReadOnly Property Code() As String
            Get
                Return MyBase.ValRef
            End Get
        End Property

        Public ReadOnly Property Libelle() As String
            Get
                Return MyBase.LibRef
            End Get
        End Property

        Public ReadOnly Property EstToutesCategories() As Boolean
            Get
                Return (MyBase.ValRef = _CODE_TOUTES_CATEGORIES)
            End Get
        End Property

        ''' <summary>
        ''' Built lazily on first access and then kept in the shared field, so later changes to the
        ''' reference table are not seen.
        ''' </summary>
        Private Shared ReadOnly Property Dictionary() As CategorieBovinPresenteDictionary
            Get
                If _DicCat Is Nothing Then _DicCat = CategorieBovinPresenteDictionary.Load()
                Return _DicCat
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for a null, empty or unknown code rather than throwing.
        ''' </summary>
        Public Shared Function GetCategorie(ByVal code As String) As CategorieBovinPresente
            If String.IsNullOrEmpty(code) Then Return Nothing
            Return If(Dictionary.ContainsKey(code), Dictionary(code), Nothing)
        End Function

        Public Shared Function CategorieExists(ByVal code As String) As Boolean
            If String.IsNullOrEmpty(code) Then Return False
            Return Dictionary.ContainsKey(code)
        End Function

        ''' <summary>
        ''' Found because the cached dictionary is loaded with the all-categories entry; Nothing if
        ''' the table has no -- row.
        ''' </summary>
        Public Shared ReadOnly Property ToutesCategories() As CategorieBovinPresente
            Get
                Return GetCategorie(_CODE_TOUTES_CATEGORIES)
            End Get
        End Property

#End Region 'Propriétés

#Region "  Classe Interne  "

        <Serializable()> _
        Private NotInheritable Class CategorieBovinPresenteDictionary
            Inherits Dictionary(Of String, CategorieBovinPresente)

#Region "  Constructeurs  "

            Private Sub New()
                'constructeur privé pour empêcher l'instanciation de cette classe
            End Sub

            ''' <summary>
            ''' Keys each category by Code. A null source leaves the dictionary empty, and a
            ''' repeated code makes Add throw ArgumentException.
            ''' </summary>
            Public Sub New(ByVal queryResult As IEnumerable(Of CategorieBovinPresente))
                If queryResult Is Nothing Then Exit Sub
                For Each refCat In queryResult
                    Me.Add(refCat.Code, refCat)
                Next
            End Sub

            Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                            ByVal context As System.Runtime.Serialization.StreamingContext)
                MyBase.New(info, context)
            End Sub

#End Region 'Constructeurs

#Region "  Méthodes Publiques  "

            <System.Security.SecurityCritical()> _
            Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo,
                                               ByVal context As System.Runtime.Serialization.StreamingContext)
                MyBase.GetObjectData(info, context)
            End Sub

#End Region 'Méthodes Publiques

#Region "  Méthodes Partagées  "

            Public Shared Function Load() As CategorieBovinPresenteDictionary
                Return New CategorieBovinPresenteDictionary(CategorieBovinPresenteCollection.Load(True))
            End Function

#End Region 'Méthodes Partagées
        End Class

#End Region 'Classe Interne
    End Class
End Namespace
