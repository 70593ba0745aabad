#Region " Imports "

Imports System.Runtime.Serialization

Imports Lordaren.Elevage.Objets.DictionarySpecialized
Imports Lordaren.Elevage.Objets.References

#End Region

Namespace Objets.DictionarySpecialized

    ''' <summary>
    ''' La liste des catégories de bovins présentés
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class CategorieBovinPresenteDictionary
        Inherits BaseEdeDiversDictionary

#Region " Constructeur(s) "

        ''' <summary>
        ''' Private, so outside code must go through NewInstance; it builds the "FEBOCA" list and
        ''' seeds a "*" entry meaning any category.
        ''' </summary>
        Private Sub New()
            MyBase.New("FEBOCA")

            Add("*", New RefEdeDivers("FEBOCA", "*", "[Toute catégorie]"))
        End Sub

        ''' <summary>
        ''' Used when deserializing: it does not add the "*" entry itself, leaving the contents to
        ''' the base class.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Nouveau dictionnaire
        ''' </summary>
        Public Overloads Shared Function NewInstance() As CategorieBovinPresenteDictionary
            ' Lazily creates one shared instance. The lock stops concurrent first calls from
            ' building two copies.
            SyncLock _Mylock
                If (_Instance Is Nothing) Then
                    _Instance = New CategorieBovinPresenteDictionary()
                End If
                ' Every caller gets the same object, so an entry added through one reference is
                ' seen by all.
                Return _Instance
            End SyncLock
        End Function

#End Region

#Region " Champ statics "

        ''' <summary>
        ''' Stays Nothing until the first NewInstance call; deserialized copies are never stored
        ''' here.
        ''' </summary>
        Private Shared _Instance As CategorieBovinPresenteDictionary
        Private Shared ReadOnly _Mylock As New Object

#End Region

        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Only delegates, since this class adds no fields to save.
            MyBase.GetObjectData(info, context)
        End Sub

    End Class

End Namespace
