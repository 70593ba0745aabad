' Replacement of the GallaTor.Objets.Core library of the larger program (another assembly, not
' to be had here): the data-entity base, the updatable entity with its save pipeline and the entity
' collections, with only the members that Lordaren.Elevage calls.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core

    Public Interface ICopyable(Of T)
        Function Copy() As T
    End Interface

    Public Enum DataState
        Unmodified
        Added
        Modified
        Deleted
    End Enum

    Public Enum SortType
        Alphabetic
        NumericIncrease
    End Enum

    <AttributeUsage(AttributeTargets.Property)>
    Public NotInheritable Class SortTypeAttribute
        Inherits Attribute
        Public Sub New(sort As SortType, Optional sortPropertyName As String = Nothing)
            Me.Sort = sort
            Me.SortPropertyName = sortPropertyName
        End Sub
        Public ReadOnly Property Sort As SortType
        Public ReadOnly Property SortPropertyName As String
    End Class

    Public Class ValidatingEventArgs
        Inherits EventArgs
        Public Property Validated As Boolean = True
    End Class

    ''' <summary>
    ''' An entity read from the database: identity, key, state, change notification and a deep copy
    ''' through the fast serializer.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BaseDataEntity
        Implements INotifyPropertyChanged, INotifyPropertyChanging, ISerializable

        Private _ObjectId As String = Guid.NewGuid().ToString()
        Private _PrimaryKey As Object = 0
        Private _State As DataState = DataState.Added
        Private _StateBeforeDelete As DataState = DataState.Added

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            FillEntityFromDataRow(dRow, rowPosition)
            _State = DataState.Unmodified
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ArgumentNullException.ThrowIfNull(info)
            Using reader As New SerializationReader(CType(info.GetValue("data", GetType(Byte())), Byte()))
                InternalDeserializeOwnedData(reader, context)
            End Using
        End Sub

        Public ReadOnly Property ObjectId As String
            Get
                Return _ObjectId
            End Get
        End Property

        Public ReadOnly Property DatabasePrimaryKeyValue As Object
            Get
                Return _PrimaryKey
            End Get
        End Property

        Public ReadOnly Property DataState As DataState
            Get
                Return _State
            End Get
        End Property

        Public MustOverride ReadOnly Property IdentiteEntiteMetier As String
        Public MustOverride ReadOnly Property TypeEntiteMetier As String

        Protected Sub SetObjectDatabasePrimaryKeyValue(value As Object)
            _PrimaryKey = value
        End Sub

        Protected Sub SetDataState(state As DataState)
            If state = DataState.Deleted AndAlso _State <> DataState.Deleted Then _StateBeforeDelete = _State
            _State = state
        End Sub

        ''' <summary>Once gone from the database, an undeleted entity is a new one.</summary>
        Friend Sub ForgetStoredState()
            _StateBeforeDelete = DataState.Added
        End Sub

        ''' <summary>The state the entity had before it was marked deleted.</summary>
        Protected ReadOnly Property StateBeforeDelete As DataState
            Get
                Return _StateBeforeDelete
            End Get
        End Property

        Protected Overridable Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        End Sub

        Protected Overridable ReadOnly Property ReloadDataRow As DataRow
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable Sub OnPropertyChanging(ParamArray propertyNames() As String)
            For Each name In propertyNames
                RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(name))
            Next
        End Sub

        ''' <summary>Notifies the change and marks a stored entity as modified.</summary>
        Protected Overridable Sub OnPropertyChanged(ParamArray propertyNames() As String)
            If _State = DataState.Unmodified Then _State = DataState.Modified
            OnPropertyChangedWithKeepDatastate(propertyNames)
        End Sub

        Protected Sub OnPropertyChangedWithKeepDatastate(ParamArray propertyNames() As String)
            For Each name In propertyNames
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
            Next
        End Sub

        Protected Overridable Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer)
            writer.WriteOptimized(_ObjectId)
            writer.WriteObject(_PrimaryKey)
            writer.WriteOptimized(CInt(_State))
            writer.WriteOptimized(CInt(_StateBeforeDelete))
        End Sub

        Protected Overridable Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader)
            _ObjectId = reader.ReadOptimizedString()
            _PrimaryKey = reader.ReadObject()
            _State = CType(reader.ReadOptimizedInt32(), DataState)
            _StateBeforeDelete = CType(reader.ReadOptimizedInt32(), DataState)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            ArgumentNullException.ThrowIfNull(info)
            Using writer As New SerializationWriter()
                InternalSerializeOwnedData(writer, context)
                info.AddValue("data", writer.ToArray())
            End Using
        End Sub

        ''' <summary>A deep copy: the entity is written by the fast serializer and read back.</summary>
        Protected Function CopyCore() As Object
            Using writer As New SerializationWriter()
                writer.WriteObject(Me)
                Using reader As New SerializationReader(writer.ToArray())
                    Return reader.ReadObject()
                End Using
            End Using
        End Function

    End Class

    ''' <summary>
    ''' An entity that saves itself: validation, then insert, update or delete by state, with the
    ''' dependance hooks around it. The SQL of each entity lives in the entity.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class UpdatableDataEntity
        Inherits BaseDataEntity

        <ThreadStatic()> Private Shared _MajSyncDepth As Integer

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected ReadOnly Property WarnTitleSaisieIncomplete As String
            Get
                Return "Saisie incomplète"
            End Get
        End Property

        Protected ReadOnly Property WarnTitleSaisieNonValide As String
            Get
                Return "Saisie non valide"
            End Get
        End Property

        ''' <summary>True while entities are being synchronised with the database (save or fill).</summary>
        Public Shared Function GetElementIsProcessingMajSync(e As ListChangedEventArgs) As Boolean
            Return _MajSyncDepth > 0
        End Function

        Friend Shared Sub EnterMajSync()
            _MajSyncDepth += 1
        End Sub

        Friend Shared Sub LeaveMajSync()
            _MajSyncDepth -= 1
        End Sub

        Protected Overridable Sub OnValidating(e As ValidatingEventArgs)
        End Sub

        Protected MustOverride Function InsertIntoDatabase() As Boolean
        Protected MustOverride Function UpdateIntoDatabase() As Boolean
        Protected MustOverride Function DeleteFromDatabase() As Boolean

        Protected Overridable Function DependanceUpdateAfterAdding() As Boolean
            Return True
        End Function

        Protected Overridable Function DependanceUpdateBeforeModifying() As Boolean
            Return True
        End Function

        Protected Overridable Function DependanceUpdateBeforeDeleting() As Boolean
            Return True
        End Function

        Public Function SaveToDatabase() As Boolean
            EnterMajSync()
            Try
                Select Case DataState
                    Case DataState.Unmodified
                        Return True
                    Case DataState.Deleted
                        If StateBeforeDelete <> DataState.Added Then
                            If Not DependanceUpdateBeforeDeleting() OrElse Not DeleteFromDatabase() Then Return False
                            ForgetStoredState()
                        End If
                        Return True
                End Select
                Dim e As New ValidatingEventArgs()
                OnValidating(e)
                If Not e.Validated Then Return False
                If DataState = DataState.Added Then
                    If Not InsertIntoDatabase() OrElse Not DependanceUpdateAfterAdding() Then Return False
                Else
                    If Not DependanceUpdateBeforeModifying() OrElse Not UpdateIntoDatabase() Then Return False
                End If
                SetDataState(DataState.Unmodified)
                Return True
            Finally
                LeaveMajSync()
            End Try
        End Function

        ''' <summary>Deletes the entity, from the database too when it is stored there.</summary>
        Public Function Delete() As Boolean
            If DataState <> DataState.Deleted Then SetDataState(DataState.Deleted)
            Return SaveToDatabase()
        End Function

        Friend Sub MarkDeleted()
            If DataState <> DataState.Deleted Then SetDataState(DataState.Deleted)
        End Sub

        ''' <summary>Gives back the state the entity had before it was deleted.</summary>
        Public Sub Undelete()
            If DataState = DataState.Deleted Then SetDataState(StateBeforeDelete)
        End Sub

    End Class

    ''' <summary>A list of entities filled from a query.</summary>
    <Serializable()>
    Public MustInherit Class BaseDataEntityCollection(Of T As BaseDataEntity)
        Inherits BindingList(Of T)
        Implements ISerializable

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ArgumentNullException.ThrowIfNull(info)
            Using reader As New SerializationReader(CType(info.GetValue("data", GetType(Byte())), Byte()))
                InternalDeserializeOwnedData(reader)
            End Using
        End Sub

        <System.Security.SecurityCritical()>
        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            ArgumentNullException.ThrowIfNull(info)
            Using writer As New SerializationWriter()
                InternalSerializeOwnedData(writer)
                info.AddValue("data", writer.ToArray())
            End Using
        End Sub

        Protected Overridable Sub InternalSerializeOwnedData(writer As SerializationWriter)
            writer.WriteOptimized(Count)
            For Each entity In Me
                writer.WriteObject(entity)
            Next
        End Sub

        Protected Overridable Sub InternalDeserializeOwnedData(reader As SerializationReader)
            For i = 1 To reader.ReadOptimizedInt32()
                Add(CType(reader.ReadObject(), T))
            Next
        End Sub

        Protected Sub InitializeCollection(queryResult As IEnumerable(Of T))
            Clear()
            If queryResult Is Nothing Then Return
            For Each entity In queryResult.ToList()
                Add(entity)
            Next
        End Sub

        ''' <summary>Builds one entity per row through its (DataRow, Integer) constructor.</summary>
        Public Sub Fill(clearBefore As Boolean, dTable As DataTable)
            ArgumentNullException.ThrowIfNull(dTable)
            UpdatableDataEntity.EnterMajSync()
            Try
                If clearBefore Then ClearItems()
                For i = 0 To dTable.Rows.Count - 1
                    Add(CType(Activator.CreateInstance(GetType(T), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                                       Nothing, New Object() {dTable.Rows(i), i + 1}, Nothing), T))
                Next
            Finally
                UpdatableDataEntity.LeaveMajSync()
            End Try
        End Sub

        Public Function FindObjectIndexByGuid(objectId As String) As Integer
            For i = 0 To Count - 1
                If Me(i).ObjectId = objectId Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Until disconnected, the handler hears every read that the data workers make on this thread.</summary>
        Public Shared Sub ConnectDataProcessingEvents(col As Object, dataWorker As Lordaren.Core.Data.NewLordarenDataWorker,
                                                      handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs))
            Lordaren.Core.Data.NewLordarenDataWorker.Connect(handler)
        End Sub

        Public Shared Sub DisconnectDataProcessingEvents(col As Object, dataWorker As Lordaren.Core.Data.NewLordarenDataWorker,
                                                         handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs))
            Lordaren.Core.Data.NewLordarenDataWorker.Disconnect(handler)
        End Sub

    End Class

    ''' <summary>
    ''' A list of updatable entities. With DeleteOnListRemove, a removed entity is marked deleted and
    ''' kept in RemovedItems until the next save, or until it is added again.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BaseUpdatableDataEntityCollection(Of T As UpdatableDataEntity)
        Inherits BaseDataEntityCollection(Of T)

        ' No initializer: the deserialization constructor of the base fills it before one would run.
        Private _RemovedItems As List(Of T)

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Property DeleteOnListRemove As Boolean

        Public ReadOnly Property RemovedItems As IList(Of T)
            Get
                If _RemovedItems Is Nothing Then _RemovedItems = New List(Of T)
                Return _RemovedItems
            End Get
        End Property

        Public ReadOnly Property IsDirty As Boolean
            Get
                Return RemovedItems.Count > 0 OrElse Me.Any(Function(i) i.DataState <> DataState.Unmodified)
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, entity As T)
            RemovedItems.Remove(entity)
            MyBase.InsertItem(index, entity)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            If DeleteOnListRemove Then
                Dim entity = Me(index)
                entity.MarkDeleted()
                RemovedItems.Add(entity)
            End If
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            RemovedItems.Clear()
            MyBase.ClearItems()
        End Sub

        ''' <summary>Deletes the removed items, then saves the changed ones.</summary>
        Public Function SaveToDatabase() As Boolean
            For Each entity In RemovedItems.ToList()
                If Not entity.SaveToDatabase() Then Return False
                RemovedItems.Remove(entity)
            Next
            For Each entity In Me.ToList()
                If entity.DataState <> DataState.Unmodified AndAlso Not entity.SaveToDatabase() Then Return False
            Next
            Return True
        End Function

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter)
            MyBase.InternalSerializeOwnedData(writer)
            writer.Write(DeleteOnListRemove)
            writer.WriteOptimized(RemovedItems.Count)
            For Each entity In RemovedItems
                writer.WriteObject(entity)
            Next
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader)
            MyBase.InternalDeserializeOwnedData(reader)
            DeleteOnListRemove = reader.ReadBoolean()
            _RemovedItems = New List(Of T)
            For i = 1 To reader.ReadOptimizedInt32()
                _RemovedItems.Add(CType(reader.ReadObject(), T))
            Next
        End Sub

    End Class

End Namespace
