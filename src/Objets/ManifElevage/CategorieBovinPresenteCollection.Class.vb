' Loads the MAELCA reference rows as a typed collection of CategorieBovinPresente. Every Load
' overload goes through InternalLoad, which hooks the caller's processing handler for the duration
' of the query and then wraps each RefEdeDivers in a category. The CategorieBovinPresente
' constructor rejects rows of another code. Without the flag, the -- all-categories row is left
' out.
Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.References

Namespace Objets.ManifElevage
    <Serializable()> _
    Public NotInheritable Class CategorieBovinPresenteCollection
        Inherits BaseDataEntityCollection(Of CategorieBovinPresente)

#Region "  Constructeurs  "

        Private Sub New()
            'constructeur privé pour ne pas pouvoir instancier cette classe à l'extérieur
            'de cette même classe, le New public se fait via la méthode partagée Load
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

        ''' <summary>
        ''' Only way to get an empty instance from outside, since the constructor is private.
        ''' </summary>
        Public Shared Function NewInstance() As CategorieBovinPresenteCollection
            Return New CategorieBovinPresenteCollection
        End Function

        ''' <summary>
        ''' Fills a new instance through the base InitializeCollection.
        ''' </summary>
        Public Shared Function NewInstance(
            ByVal queryResult As IEnumerable(Of CategorieBovinPresente)) As CategorieBovinPresenteCollection
            Dim lst = NewInstance()
            lst.InitializeCollection(queryResult)
            Return lst
        End Function

        ''' <summary>
        ''' Overloads without the flag exclude the all-categories row.
        ''' </summary>
        Public Shared Function Load() As CategorieBovinPresenteCollection
            Return InternalLoad(False, Nothing)
        End Function

        Public Shared Function Load(handler As EventHandler(Of DataProcessingEventArgs)) As CategorieBovinPresenteCollection
            Return InternalLoad(False, handler)
        End Function

        Public Shared Function Load(avecToutesCategories As Boolean) As CategorieBovinPresenteCollection
            Return InternalLoad(avecToutesCategories, Nothing)
        End Function

        Public Shared Function Load(avecToutesCategories As Boolean,
                                    handler As EventHandler(Of DataProcessingEventArgs)) _
            As CategorieBovinPresenteCollection
            Return InternalLoad(avecToutesCategories, handler)
        End Function

        Private Shared Function InternalLoad(avecToutesCategories As Boolean,
                                             handler As EventHandler(Of DataProcessingEventArgs)) _
            As CategorieBovinPresenteCollection
            Dim lstReturn As CategorieBovinPresenteCollection
            Dim dataHandler = NewEdeDataWorker.NewInstance()
            lstReturn = NewInstance()
            ' Events are connected before the reference query and disconnected right after it,
            ' before the wrapping loop.
            ConnectDataProcessingEvents(lstReturn, dataHandler, handler)
            ' With the flag, every row of the code is loaded through the caller's handler; without
            ' it, LoadExclude drops the -- row.
            Dim lstRefs = If(avecToutesCategories,
                             RefEdeDiversCollection.Load(CategorieBovinPresente._CODE_REFERENCE, handler),
                             RefEdeDiversCollection.LoadExclude(CategorieBovinPresente._CODE_REFERENCE,
                                                                New String() _
                                                                {CategorieBovinPresente._CODE_TOUTES_CATEGORIES}))
            DisconnectDataProcessingEvents(lstReturn, dataHandler, handler)
            ' A null query result gives Nothing rather than an empty collection. Otherwise the
            ' instance is cleared and refilled with one category per row, in source order.
            If lstRefs Is Nothing Then
                lstReturn = Nothing
            Else
                lstReturn.Clear()
                For Each objRef In lstRefs
                    lstReturn.Add(New CategorieBovinPresente(objRef))
                Next
            End If
            Return lstReturn
        End Function

#End Region 'Méthodes Partagées
    End Class
End Namespace
