Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.Arsoe

Namespace Objets.ManifElevage

    ''' <summary>
    ''' A section of a show: its number, the ages in months, the category, the lactation ranks and
    ''' the sex it takes (0, "--" and Inconnu meaning any).
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class Section
        Inherits BaseDataEntity

        ''' <summary>
        ''' These fields are filled from the row or from the stream and have no setters, so a
        ''' Section cannot change after it is loaded.
        ''' </summary>
        Private _NumOrdre, _AgeMin, _AgeMax As Integer
        Private _Description, _CodeCategorie As String
        Private _NumLactMin, _NumLactMax As Short
        Private _Sexe As Sexe

        ''' <summary>
        ''' The constructors are private, so Section.Load is the only way to create a Section from a
        ''' row.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)
            ' The section id becomes the base primary key value, and IdSection reads it back as an
            ' Integer.
            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdSection")))
            _NumOrdre = CInt(dRow("NumOrdre"))
            _Description = dRow("Description").ToString()
            _AgeMin = CInt(dRow("AgeMin"))
            _AgeMax = CInt(dRow("AgeMax"))
            ' The category code is trimmed so that padded database values match codes such as
            ' "--".
            _CodeCategorie = dRow("Categorie").ToString().Trim()
            _NumLactMin = CShort(dRow("NumLactMin"))
            _NumLactMax = CShort(dRow("NumLactMax"))
            ' The stored integer is cast to Sexe without any check, so a value outside the enum is
            ' kept as it is.
            _Sexe = CType(CInt(dRow("Sexe")), Sexe)
        End Sub

        ''' <summary>
        ''' The fields are written in a fixed order, which InternalDeserializeOwnedData must follow
        ''' exactly.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_NumOrdre)
            writer.WriteOptimized(_Description)
            writer.WriteOptimized(_AgeMin)
            writer.WriteOptimized(_AgeMax)
            writer.WriteOptimized(_CodeCategorie)
            writer.WriteOptimized(_NumLactMin)
            writer.WriteOptimized(_NumLactMax)
            ' The enum is written as its Int32 value and cast back to Sexe when read.
            writer.WriteOptimized(CInt(_Sexe))
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _NumOrdre = reader.ReadOptimizedInt32()
            _Description = reader.ReadOptimizedString()
            _AgeMin = reader.ReadOptimizedInt32()
            _AgeMax = reader.ReadOptimizedInt32()
            _CodeCategorie = reader.ReadOptimizedString()
            _NumLactMin = reader.ReadOptimizedInt16()
            _NumLactMax = reader.ReadOptimizedInt16()
            ' The reads mirror the writes field for field, so both lists must change together.
            _Sexe = CType(reader.ReadOptimizedInt32(), Sexe)
        End Sub

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The section's identity is its numeric id, converted to text.
                Return IdSection.ToNumberInvariantString()
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Section"
            End Get
        End Property

        Public ReadOnly Property IdSection As Integer
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property

        Public ReadOnly Property NumOrdre As Integer
            Get
                Return _NumOrdre
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return _Description
            End Get
        End Property

        Public ReadOnly Property AgeMinimum As Integer
            Get
                Return _AgeMin
            End Get
        End Property

        Public ReadOnly Property AgeMaximum As Integer
            Get
                Return _AgeMax
            End Get
        End Property

        Public ReadOnly Property CodeCategorie As String
            Get
                Return _CodeCategorie
            End Get
        End Property

        Public ReadOnly Property Categorie As CategorieBovinPresente
            Get
                ' The category is looked up from the code on every read; this class caches
                ' nothing.
                Return CategorieBovinPresente.GetCategorie(_CodeCategorie)
            End Get
        End Property

        Public ReadOnly Property NumeroLactationMinimum As Short
            Get
                Return _NumLactMin
            End Get
        End Property

        Public ReadOnly Property NumeroLactationMaximum As Short
            Get
                Return _NumLactMax
            End Get
        End Property

        Public ReadOnly Property Sexe As Sexe
            Get
                Return _Sexe
            End Get
        End Property

        ''' <summary>Nothing when no section has this id.</summary>
        Public Shared Function Load(idSection As Integer) As Section
            Dim dRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_get_MANELV_SECTIONS_Id",
                                                                 New SqlParameter("@IdSection", idSection))
            ' A row from this lookup is passed with position 1.
            Return If(dRow Is Nothing, Nothing, New Section(dRow, 1))
        End Function

    End Class

    ''' <summary>A group of sections of a show.</summary>
    Public NotInheritable Class Groupe
        ''' <summary>
        ''' A group keeps only its id, and only Load can create one.
        ''' </summary>
        Private Sub New(idGroupe As Integer)
            Me.IdGroupe = idGroupe
        End Sub

        Public ReadOnly Property IdGroupe As Integer

        ''' <summary>Nothing when no group has this id.</summary>
        Public Shared Function Load(idGroupe As Integer) As Groupe
            Dim dRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_get_MANELV_GROUPES_Id",
                                                                 New SqlParameter("@IdGroupe", idGroupe))
            ' The id is taken from the returned row rather than from the argument.
            Return If(dRow Is Nothing, Nothing, New Groupe(CInt(dRow("IdGroupe"))))
        End Function
    End Class

End Namespace
