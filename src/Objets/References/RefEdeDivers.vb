Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports Lordaren.Data

Namespace Objets.References

    ''' <summary>
    ''' A row of the generic reference table: the reference code (the table), its value, its label
    ''' and its display order.
    ''' </summary>
    <Serializable()>
    Public Class RefEdeDivers
        Inherits BaseDataEntity

        ''' <summary>
        ''' CodeRef and ValRef are stored trimmed when read from a row. The public constructor
        ''' stores its arguments unchanged.
        ''' </summary>
        Private _CodeRef As String
        Private _ValRef As String
        Private _LibRef As String
        Private _Ordre As Integer

        ''' <summary>
        ''' Lets subclasses start from an empty reference, with every field Nothing and Ordre 0.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Builds a reference in code, not from the database. The values are not trimmed, and Ordre
        ''' stays 0 unless a subclass calls SetOrdre.
        ''' </summary>
        Public Sub New(codeRef As String, valRef As String, libRef As String)
            _CodeRef = codeRef
            _ValRef = valRef
            _LibRef = libRef
        End Sub

        ''' <summary>
        ''' Only forwards the row and its position to the base.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)
            ' The code and value are trimmed so that lookups and exclusions compare without
            ' padding. The label keeps its spaces. A NULL Ordre becomes 0.
            _CodeRef = dRow("CodeRef").ToString().Trim()
            _ValRef = dRow("ValRef").ToString().Trim()
            _LibRef = dRow("LibRef").ToString()
            _Ordre = If(dRow.IsNull("Ordre"), 0, CInt(dRow("Ordre")))
        End Sub

        ''' <summary>
        ''' The four fields are written in a fixed order, which InternalDeserializeOwnedData reads
        ''' back in the same order.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_CodeRef)
            writer.WriteOptimized(_ValRef)
            writer.WriteOptimized(_LibRef)
            writer.WriteOptimized(_Ordre)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _CodeRef = reader.ReadOptimizedString()
            _ValRef = reader.ReadOptimizedString()
            _LibRef = reader.ReadOptimizedString()
            _Ordre = reader.ReadOptimizedInt32()
        End Sub

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The identity joins code and value with a slash. For example, CodeRef "SEXE" and
                ' ValRef "1" give "SEXE/1".
                Return _CodeRef & "/" & _ValRef
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Référence"
            End Get
        End Property

        Public ReadOnly Property CodeRef As String
            Get
                Return _CodeRef
            End Get
        End Property

        Public ReadOnly Property ValRef As String
            Get
                Return _ValRef
            End Get
        End Property

        Public ReadOnly Property LibRef As String
            Get
                Return _LibRef
            End Get
        End Property

        Public ReadOnly Property Ordre As Integer
            Get
                Return _Ordre
            End Get
        End Property

        ''' <summary>
        ''' Lets subclasses change the display order after construction. No change notification is
        ''' raised.
        ''' </summary>
        Protected Sub SetOrdre(ordre As Integer)
            _Ordre = ordre
        End Sub

    End Class

    ''' <summary>The rows of one reference code, in their order.</summary>
    <Serializable()>
    Public NotInheritable Class RefEdeDiversCollection
        Inherits BaseDataEntityCollection(Of RefEdeDivers)

        Private Sub New()
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The handler is passed straight to the data worker. A Nothing table gives Nothing, which
        ''' differs from an empty collection. Otherwise the rows go into a new collection through
        ''' Fill.
        ''' </summary>
        Public Shared Function Load(codeRef As String, handler As EventHandler(Of DataProcessingEventArgs)) As RefEdeDiversCollection
            Dim dTable = NewEdeDataWorker.NewInstance().GetDataTable(handler, CommandType.StoredProcedure, "ede.sp_getcol_REF_DIVERS",
                                                                     New SqlParameter("@CodeRef", codeRef))
            If dTable Is Nothing Then Return Nothing
            Dim col As New RefEdeDiversCollection()
            col.Fill(True, dTable)
            Return col
        End Function

        ''' <summary>The rows of the code, less those whose value is listed.</summary>
        Public Shared Function LoadExclude(codeRef As String, valeursExclues As String()) As RefEdeDiversCollection
            ' A Nothing collection from Load is returned as it is. The exclusion uses Contains
            ' with the default string equality, so it is exact and case-sensitive. It runs against
            ' the trimmed ValRef, so a padded exclusion such as " 1" removes nothing.
            Dim col = Load(codeRef, Nothing)
            If col IsNot Nothing Then
                ' ToList takes a snapshot of the matches first, so Remove never runs while the
                ' collection is being enumerated.
                For Each ref In col.Where(Function(r) valeursExclues.Contains(r.ValRef)).ToList()
                    col.Remove(ref)
                Next
            End If
            Return col
        End Function

    End Class

    ''' <summary>
    ''' A breed of the breed table, with its gestation length in days and its production type.
    ''' The table is read once and kept for the life of the process.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class Race
        Inherits BaseDataEntity

        ''' <summary>
        ''' This is the code of the all-breeds row, used by ToutesRaces.
        ''' </summary>
        Private Const _CODE_TOUTES_RACES As String = "00"
        ''' <summary>
        ''' Shared by every caller. It is filled once under _Lock on first use and never cleared.
        ''' </summary>
        Private Shared _Races As Dictionary(Of String, Race)
        Private Shared ReadOnly _Lock As New Object

        Private _CodeRace As String
        Private _Libelle As String
        Private _DureeGestation As Integer
        Private _TypeProduction As Arsoe.TypeProduction

        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The breed code is trimmed, so the dictionary keys are trimmed codes. GetRace trims its
        ''' argument to match them.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)
            _CodeRace = dRow("CodeRace").ToString().Trim()
            _Libelle = dRow("Libelle").ToString()
            _DureeGestation = CInt(dRow("DureeGestation"))
            ' The stored integer is cast to the production type without checking that it is a
            ' defined value.
            _TypeProduction = CType(CInt(dRow("TypeProduction")), Arsoe.TypeProduction)
        End Sub

        ''' <summary>
        ''' The fields are written in a fixed order, which InternalDeserializeOwnedData must read
        ''' back in that same order.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_CodeRace)
            writer.WriteOptimized(_Libelle)
            writer.WriteOptimized(_DureeGestation)
            writer.WriteOptimized(CInt(_TypeProduction))
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _CodeRace = reader.ReadOptimizedString()
            _Libelle = reader.ReadOptimizedString()
            _DureeGestation = reader.ReadOptimizedInt32()
            _TypeProduction = CType(reader.ReadOptimizedInt32(), Arsoe.TypeProduction)
        End Sub

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return _CodeRace
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Race"
            End Get
        End Property

        Public ReadOnly Property CodeRace As String
            Get
                Return _CodeRace
            End Get
        End Property

        Public ReadOnly Property Libelle As String
            Get
                Return _Libelle
            End Get
        End Property

        ''' <summary>Durée de gestation, en jours.</summary>
        Public ReadOnly Property DureeGestation As Integer
            Get
                Return _DureeGestation
            End Get
        End Property

        Public ReadOnly Property TypeProductionEde67 As Arsoe.TypeProduction
            Get
                Return _TypeProduction
            End Get
        End Property

        Private Shared ReadOnly Property Races As Dictionary(Of String, Race)
            Get
                ' Each access takes the lock, and only the first one queries the table while
                ' others wait. A duplicate trimmed code makes ToDictionary throw; _Races then
                ' stays Nothing, so the next access tries again. Row positions start at 1, as in
                ' the Load methods.
                SyncLock _Lock
                    If _Races Is Nothing Then
                        Dim dTable = NewEdeDataWorker.NewInstance().GetDataTable(Nothing, CommandType.StoredProcedure, "ede.sp_getcol_RACES")
                        _Races = Enumerable.Range(0, dTable.Rows.Count).Select(Function(i) New Race(dTable.Rows(i), i + 1)).ToDictionary(Function(r) r.CodeRace)
                    End If
                    Return _Races
                End SyncLock
            End Get
        End Property

        ''' <summary>Nothing for an empty or unknown code.</summary>
        Public Shared Function GetRace(code As String) As Race
            ' Nothing and "" return Nothing without loading the table. Other codes are trimmed and
            ' looked up with the dictionary's default ordinal, case-sensitive comparison. For
            ' example, " 12 " finds key "12", but a code that differs only in case finds nothing.
            If String.IsNullOrEmpty(code) Then Return Nothing
            Return Races.GetValueOrDefault(code.Trim())
        End Function

        Public Shared Function RaceExists(code As String) As Boolean
            ' Checking a code loads the breed table on its first call.
            Return GetRace(code) IsNot Nothing
        End Function

        Public Shared ReadOnly Property ToutesRaces As Race
            Get
                ' Returns Nothing if the table has no row with the all-breeds code.
                Return GetRace(_CODE_TOUTES_RACES)
            End Get
        End Property

    End Class

End Namespace
