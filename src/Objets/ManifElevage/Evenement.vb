Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Data

Namespace Objets.ManifElevage

    ''' <summary>A show (event), with the participation criteria of its animals.</summary>
    <Serializable()>
    Public NotInheritable Class Evenement
        Inherits BaseDataEntity

        Private _Libelle As String
        Private _DtManifestation As DateOnly
        ''' <summary>
        ''' Serialization skips this list, so a copy rebuilt from a stream starts with Nothing and
        ''' reads the criteria again on first access.
        ''' </summary>
        <NonSerialized()> Private _Criteres As List(Of CritereParticipation)

        ''' <summary>
        ''' The constructors are private, so Load is the only way to get an Evenement from a row.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)
            ' The key is stored as the base's primary key value, and IdEvenement casts it back to
            ' Integer.
            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdEvenement")))
            _Libelle = dRow("Libelle").ToString()
            _DtManifestation = DateOnlyHelper.FromDB(dRow, "DtManifestation")
        End Sub

        ''' <summary>
        ''' The label and then the date are written. InternalDeserializeOwnedData reads them back in
        ''' this same order.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_Libelle)
            writer.WriteOptimized(_DtManifestation)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _Libelle = reader.ReadOptimizedString()
            _DtManifestation = reader.ReadOptimizedDateOnly()
        End Sub

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The show's identity is its numeric id, converted to text.
                Return IdEvenement.ToNumberInvariantString()
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Manifestation"
            End Get
        End Property

        Public ReadOnly Property IdEvenement As Integer
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property

        Public ReadOnly Property Libelle As String
            Get
                Return _Libelle
            End Get
        End Property

        Public ReadOnly Property DateManifestation As DateOnly
            Get
                Return _DtManifestation
            End Get
        End Property

        ''' <summary>The participation criteria, read on first use.</summary>
        Public ReadOnly Property Criteres As IList(Of CritereParticipation)
            Get
                ' The first access runs the query. A result with no rows gives an empty list,
                ' which is kept, so the query is not run again. Callers receive the cached list
                ' itself, so any change they make to it stays for this instance.
                If _Criteres Is Nothing Then
                    Dim dTable = NewEdeDataWorker.NewInstance().GetDataTable(Nothing, CommandType.StoredProcedure, "ede.sp_getcol_MANELV_CRITERES_Evenement",
                                                                             New SqlParameter("@CdEvenement", IdEvenement))
                    ' Each row becomes one CritereParticipation, in the order the procedure
                    ' returns them.
                    _Criteres = dTable.Rows.Cast(Of DataRow)().Select(Function(r) New CritereParticipation(r)).ToList()
                End If
                Return _Criteres
            End Get
        End Property

        Public ReadOnly Property NombreCriteres As Integer
            Get
                ' Reading the count also triggers the criteria query on first use.
                Return Criteres.Count
            End Get
        End Property

        ''' <summary>Nothing when no event has this id.</summary>
        Public Shared Function Load(idEvenement As Integer) As Evenement
            Dim dRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_get_MANELV_EVENEMENTS_Id",
                                                                 New SqlParameter("@IdEvenement", idEvenement))
            ' A row from this lookup is passed with position 1.
            Return If(dRow Is Nothing, Nothing, New Evenement(dRow, 1))
        End Function

    End Class

    ''' <summary>
    ''' A participation criterion of a show, for a breed, a category and a lactation rank (empty,
    ''' the all-breeds code, "--" and 0 match all); a threshold of 0 is no limit.
    ''' </summary>
    Public NotInheritable Class CritereParticipation
        ''' <summary>
        ''' Only this assembly can build a criterion. The codes are trimmed so that fixed-width
        ''' values compare equal to short codes such as "--". A NULL in any numeric column makes the
        ''' conversion throw InvalidCastException.
        ''' </summary>
        Friend Sub New(dRow As DataRow)
            CodeRace = dRow("CodeRace").ToString().Trim()
            CodeCategorie = dRow("CodeCategorie").ToString().Trim()
            NumeroLactation = CShort(dRow("NumLactation"))
            AgeMinimum = CInt(dRow("AgeMin"))
            AgeMaximum = CInt(dRow("AgeMax"))
            TBMinimum = CDec(dRow("TBMin"))
            TAMinimum = CDec(dRow("TAMin"))
            LaitMinimum = CInt(dRow("LaitMin"))
            AgePremierVelageMinimum = CInt(dRow("AgePremierVelageMin"))
            AgePremierVelageMaximum = CInt(dRow("AgePremierVelageMax"))
            LaitMeilleurControleMinimum = CDec(dRow("LaitMeilleurControleMin"))
        End Sub

        ''' <summary>
        ''' All the properties are set once in the constructor and never change afterwards.
        ''' </summary>
        Public ReadOnly Property CodeRace As String
        Public ReadOnly Property CodeCategorie As String
        Public ReadOnly Property NumeroLactation As Short
        Public ReadOnly Property AgeMinimum As Integer
        Public ReadOnly Property AgeMaximum As Integer
        Public ReadOnly Property TBMinimum As Decimal
        Public ReadOnly Property TAMinimum As Decimal
        Public ReadOnly Property LaitMinimum As Integer
        Public ReadOnly Property AgePremierVelageMinimum As Integer
        Public ReadOnly Property AgePremierVelageMaximum As Integer
        Public ReadOnly Property LaitMeilleurControleMinimum As Decimal
    End Class

End Namespace
