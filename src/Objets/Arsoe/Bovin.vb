Imports Microsoft.Data.SqlClient
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.References

Namespace Objets.Arsoe

    ''' <summary>Reads of the register functions, keyed by the animal's number.</summary>
    Friend Module ArsoeData
        Friend Function ReadTable(functionName As String, numero As IdentifiantBovin, ParamArray others() As SqlParameter) As DataTable
            Dim parameters = {New SqlParameter("@CpBovin", numero.CodePays), New SqlParameter("@Bovin", numero.NumeroNational)}.Concat(others).ToArray()
            Return NewEdeDataWorker.NewInstance().GetDataTable(Nothing, CommandType.StoredProcedure, functionName, parameters)
        End Function

        ''' <summary>
        ''' Gives the first row, or Nothing when the procedure returns none; any further rows are
        ''' ignored.
        ''' </summary>
        Friend Function ReadRow(functionName As String, numero As IdentifiantBovin, ParamArray others() As SqlParameter) As DataRow
            Dim dTable = ReadTable(functionName, numero, others)
            Return If(dTable.Rows.Count = 0, Nothing, dTable.Rows(0))
        End Function

        ''' <summary>
        ''' A parent counts only when both its code and its number are present; a half-filled pair
        ''' gives Nothing rather than a partial identifier.
        ''' </summary>
        Friend Function NewIdentifiant(dRow As DataRow, cpColumn As String, numColumn As String) As IdentifiantBovin
            If dRow.IsNull(cpColumn) OrElse dRow.IsNull(numColumn) Then Return Nothing
            Return New IdentifiantBovin(dRow(cpColumn).ToString(), dRow(numColumn).ToString())
        End Function

        ''' <summary>
        ''' Null columns read as an empty string, so callers never get Nothing; other values are
        ''' trimmed.
        ''' </summary>
        Friend Function Text(dRow As DataRow, column As String) As String
            Return If(dRow.IsNull(column), String.Empty, dRow(column).ToString().Trim())
        End Function
    End Module

    ''' <summary>An animal of a register (A: general, V: Vosgienne) with its genealogy.</summary>
    Public MustInherit Class BaseBovin
        ''' <summary>
        ''' The register code ("A" or "V") is kept so MouvementCourant queries the same register the
        ''' row came from.
        ''' </summary>
        Private ReadOnly _Registre As String

        ''' <summary>
        ''' CpBovin, Bovin and Sexe must not be null, since ToString on a null would give an empty
        ''' number and CInt cannot convert DBNull. Sexe values outside the enum keep their number.
        ''' </summary>
        Protected Sub New(dRow As DataRow, registre As String, genealogie As BaseGenealogie)
            _Registre = registre
            Numero = New IdentifiantBovin(dRow("CpBovin").ToString(), dRow("Bovin").ToString())
            Nom = Text(dRow, "Nom")
            Sexe = CType(CInt(dRow("Sexe")), Sexe)
            DateNaissance = DateOnlyHelper.FromDB(dRow, "DtNaiss")
            NumTravail = Text(dRow, "NumTravail")
            DatePremierVelage = DateOnlyHelper.FromDB(dRow, "DtPremierVelage")
            Me.Genealogie = genealogie
        End Sub

        Public ReadOnly Property Numero As IdentifiantBovin
        Public ReadOnly Property Nom As String
        Public ReadOnly Property Sexe As Sexe
        Public ReadOnly Property DateNaissance As DateOnly
        Public ReadOnly Property NumTravail As String
        Public ReadOnly Property DatePremierVelage As DateOnly
        Public ReadOnly Property Genealogie As BaseGenealogie

        ''' <summary>The latest movement of the animal in its register.</summary>
        Public ReadOnly Property MouvementCourant As BaseMouvement
            Get
                ' Each read runs the stored procedure again; nothing is cached, so callers wanting
                ' one consistent value should keep the result.
                Return BaseMouvement.LoadCourant(Numero, _Registre)
            End Get
        End Property

        Friend Shared Function ReadBovin(numero As IdentifiantBovin, registre As String) As DataRow
            Return ReadRow("ede.sp_get_ARSOE_BOVIN", numero, New SqlParameter("@Registre", registre))
        End Function
    End Class

    Public NotInheritable Class Bovin
        Inherits BaseBovin

        Private Sub New(dRow As DataRow)
            ' The same general-register row feeds both the animal and its genealogy, which is
            ' Nothing when the row has no breed.
            MyBase.New(dRow, "A", Arsoe.Genealogie.FromRow(dRow))
        End Sub

        ''' <summary>
        ''' Returns Nothing when the general register holds no row for the number.
        ''' </summary>
        Public Shared Function Load(numero As IdentifiantBovin) As Bovin
            Dim dRow = ReadBovin(numero, "A")
            Return If(dRow Is Nothing, Nothing, New Bovin(dRow))
        End Function

        ''' <summary>The last insemination on or before the date; the default date when none.</summary>
        Public Shared Function LoadDateDerniereIA(numero As IdentifiantBovin, dateLimite As DateOnly) As DateOnly
            ' Returns the default DateOnly when no insemination is found; the limit date is sent
            ' as given.
            Dim dRow = ReadRow("ede.sp_get_ARSOE_DERNIERE_IA", numero, New SqlParameter("@DtLimite", dateLimite))
            Return If(dRow Is Nothing, Nothing, DateOnlyHelper.FromDB(dRow, "DtIA"))
        End Function
    End Class

    Public NotInheritable Class BovinVosgienne
        Inherits BaseBovin

        Private Sub New(dRow As DataRow)
            ' Built from the Vosgienne register ("V") with its own genealogy type.
            MyBase.New(dRow, "V", GenealogieVosgienne.FromRow(dRow))
        End Sub

        Public Shared Function Load(numero As IdentifiantBovin) As BovinVosgienne
            Dim dRow = ReadBovin(numero, "V")
            Return If(dRow Is Nothing, Nothing, New BovinVosgienne(dRow))
        End Function
    End Class

    ''' <summary>
    ''' The genealogy of an animal: its breed, its genetic parents with their names, the maternal
    ''' grandsire's name and the initial breed codes (1: the dam's, 2: the sire's).
    ''' </summary>
    Public MustInherit Class BaseGenealogie
        ''' <summary>
        ''' Breed codes are read as trimmed text, empty when null, before lookup with Race.GetRace;
        ''' parents are Nothing when their code or number is missing.
        ''' </summary>
        Protected Sub New(dRow As DataRow)
            RaceSujet = Race.GetRace(Text(dRow, "RaceSujet"))
            MereGenetique = NewIdentifiant(dRow, "CpMere", "NumMere")
            NomMereGenetique = Text(dRow, "NomMere")
            PereGenetique = NewIdentifiant(dRow, "CpPere", "NumPere")
            NomPereGenetique = Text(dRow, "NomPere")
            NomGrandPereMaternel = Text(dRow, "NomGrandPereMaternel")
            CodeRaceInitial1 = Race.GetRace(Text(dRow, "CodeRaceInitial1"))
            CodeRaceInitial2 = Race.GetRace(Text(dRow, "CodeRaceInitial2"))
        End Sub

        Public ReadOnly Property RaceSujet As Race
        Public ReadOnly Property MereGenetique As IdentifiantBovin
        Public ReadOnly Property NomMereGenetique As String
        Public ReadOnly Property PereGenetique As IdentifiantBovin
        Public ReadOnly Property NomPereGenetique As String
        Public ReadOnly Property NomGrandPereMaternel As String
        Public ReadOnly Property CodeRaceInitial1 As Race
        Public ReadOnly Property CodeRaceInitial2 As Race

        ''' <summary>A register row without breed holds no genealogy.</summary>
        Protected Shared Function HasGenealogie(dRow As DataRow) As Boolean
            ' Both FromRow methods rely on this test, so a missing row or a null RaceSujet gives
            ' no genealogy object instead of one with empty fields.
            Return dRow IsNot Nothing AndAlso Not dRow.IsNull("RaceSujet")
        End Function
    End Class

    Public NotInheritable Class Genealogie
        Inherits BaseGenealogie

        Private Sub New(dRow As DataRow)
            MyBase.New(dRow)
            ' Only the general register supplies the sire's breed; the Vosgienne genealogy does
            ' not read this column.
            RacePere = Race.GetRace(Text(dRow, "RacePere"))
        End Sub

        ''' <summary>The sire's breed as the general register records it.</summary>
        Public ReadOnly Property RacePere As Race

        Friend Shared Function FromRow(dRow As DataRow) As Genealogie
            Return If(HasGenealogie(dRow), New Genealogie(dRow), Nothing)
        End Function

        ''' <summary>
        ''' Reads the whole general-register row again and keeps only its genealogy; Nothing when
        ''' the animal or its breed is missing.
        ''' </summary>
        Public Shared Function Load(numero As IdentifiantBovin) As Genealogie
            Return FromRow(BaseBovin.ReadBovin(numero, "A"))
        End Function
    End Class

    Public NotInheritable Class GenealogieVosgienne
        Inherits BaseGenealogie

        Private Sub New(dRow As DataRow)
            MyBase.New(dRow)
        End Sub

        Friend Shared Function FromRow(dRow As DataRow) As GenealogieVosgienne
            Return If(HasGenealogie(dRow), New GenealogieVosgienne(dRow), Nothing)
        End Function

        ''' <summary>
        ''' Same as Genealogie.Load, but on the Vosgienne register ("V").
        ''' </summary>
        Public Shared Function Load(numero As IdentifiantBovin) As GenealogieVosgienne
            Return FromRow(BaseBovin.ReadBovin(numero, "V"))
        End Function
    End Class

End Namespace
