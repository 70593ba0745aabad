' Collection of alerts for one presented animal, loaded through a single stored procedure. The
' public Load methods differ only in the two flags they pass to InternalLoad and in whether they
' pass a progress handler. InternalLoad connects progress events, runs the query with the animal's
' IdBovin, disconnects the events, and fills a fresh collection from the returned table. Instances
' are created only through NewInstance, because both constructors are private.
#Region " Imports "

Imports System.Data
Imports System.Runtime.Serialization

Imports Microsoft.Data.SqlClient

Imports GallaTor.Data
Imports GallaTor.Objets.Core

Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.ManifElevage

#End Region

Namespace Objets.ManifElevage

    <Serializable()>
    Public NotInheritable Class AlerteBovinPresenteCollection
        Inherits NewBaseEdeUpdatableDataEntityCollection(Of AlerteBovinPresente)

#Region " Constructeur(s) "

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deserialization constructor, reached through the serializer rather than through
        ''' NewInstance.
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overloads Shared Function NewInstance() As AlerteBovinPresenteCollection
            Return New AlerteBovinPresenteCollection()
        End Function

        ''' <summary>
        ''' Builds an empty collection, then seeds it from an existing sequence of alerts instead of
        ''' from the database.
        ''' </summary>
        Public Overloads Shared Function NewInstance(queryResult As IEnumerable(Of AlerteBovinPresente)) As AlerteBovinPresenteCollection
            Dim col As AlerteBovinPresenteCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

#Region " Sérialisation "

        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " Shared methods "

        ''' <summary>
        ''' LoadAll asks for both active and lifted alerts. LoadActifs asks only for active ones,
        ''' and LoadLevees only for lifted ones.
        ''' </summary>
        Public Shared Function LoadAll(bov As BovinPresente) As AlerteBovinPresenteCollection
            Return InternalLoad(bov, True, True, Nothing)
        End Function

        Public Shared Function LoadAll(bov As BovinPresente, handler As EventHandler(Of DataProcessingEventArgs)) As AlerteBovinPresenteCollection
            Return InternalLoad(bov, True, True, handler)
        End Function

        Public Shared Function LoadActifs(bov As BovinPresente) As AlerteBovinPresenteCollection
            Return InternalLoad(bov, True, False, Nothing)
        End Function

        Public Shared Function LoadActifs(bov As BovinPresente, handler As EventHandler(Of DataProcessingEventArgs)) As AlerteBovinPresenteCollection
            Return InternalLoad(bov, True, False, handler)
        End Function

        Public Shared Function LoadLevees(bov As BovinPresente) As AlerteBovinPresenteCollection
            Return InternalLoad(bov, False, True, Nothing)
        End Function

        Public Shared Function LoadLevees(bov As BovinPresente, handler As EventHandler(Of DataProcessingEventArgs)) As AlerteBovinPresenteCollection
            Return InternalLoad(bov, False, True, handler)
        End Function

        Private Shared Function InternalLoad(bov As BovinPresente, bActifs As Boolean, bLevees As Boolean, handler As EventHandler(Of DataProcessingEventArgs)) As AlerteBovinPresenteCollection
            ArgumentNullException.ThrowIfNull(bov)

            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            ' A new empty collection is made on every call, so results are never shared between
            ' loads.
            Dim col As AlerteBovinPresenteCollection = NewInstance()

            ' Events are connected before the query so the handler receives progress during
            ' loading. They are disconnected once the query has returned.
            BaseDataEntityCollection(Of AlerteBovinPresente).ConnectDataProcessingEvents(col, dw, handler)

            Dim dTable As DataTable = dw.GetDataTable(handler, CommandType.StoredProcedure,
                                                      "ede.sp_getcol_MANELV_ALERTES_Bovin",
                                                       New SqlParameter("@CdBovin", bov.IdBovin),
                                                       New SqlParameter("@bActifs", bActifs),
                                                       New SqlParameter("@bLevees", bLevees)
                                                      )
            BaseDataEntityCollection(Of AlerteBovinPresente).DisconnectDataProcessingEvents(col, dw, handler)

            ' When the query returns no table, the method returns Nothing rather than an empty
            ' collection, so callers must test the result for Nothing.
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If

            Return col
        End Function

#End Region

    End Class

End Namespace
