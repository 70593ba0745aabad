Imports Microsoft.Data.SqlClient
Imports GallaTor.Extensions
Imports Lordaren.Data

Namespace Objets.ManifElevage

    ''' <summary>The insert, update and delete of a presented animal (the functions ede.sp_ins/upd/del_MANELV_BOVINS).</summary>
    Partial Class BovinPresente

        ''' <summary>
        ''' The procedure takes all the animal's parameters and returns one row with the new IdBovin
        ''' and the four audit columns. If no row comes back, the method returns False and leaves
        ''' the object unchanged.
        ''' </summary>
        Protected Overrides Function InsertIntoDatabase() As Boolean
            Dim dRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_ins_MANELV_BOVINS", Parametres().ToArray())
            If dRow Is Nothing Then Return False
            ' The returned id becomes this entity's primary key. Update and Delete later send it
            ' as @IdBovin. CInt throws if the column is NULL.
            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdBovin")))
            _DCRE = CDate(dRow("DCRE"))
            _UCRE = dRow("UCRE").ToString()
            _DMAJ = CDate(dRow("DMAJ"))
            _UMAJ = dRow("UMAJ").ToString()
            Return True
        End Function

        Protected Overrides Function UpdateIntoDatabase() As Boolean
            Dim dRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_upd_MANELV_BOVINS",
                                                                 Parametres().Append(New SqlParameter("@IdBovin", IdBovin)).ToArray())
            If dRow Is Nothing Then Return False
            _DMAJ = CDate(dRow("DMAJ"))
            _UMAJ = dRow("UMAJ").ToString()
            Return True
        End Function

        ''' <summary>The animal's alerts go with it (the foreign key cascades).</summary>
        Protected Overrides Function DeleteFromDatabase() As Boolean
            ' Success means the scalar is exactly 1. A scalar of Nothing converts to 0 and gives
            ' False; any other count also gives False.
            Return CInt(NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.StoredProcedure, "ede.sp_del_MANELV_BOVINS",
                                                                     New SqlParameter("@IdBovin", IdBovin))) = 1
        End Function

        ''' <summary>
        ''' The exhibitor parameters come first, then the animal's. _Evenement and _NumeroBovin are
        ''' dereferenced without a test, so they must be set. Missing section, mother and father
        ''' become DBNull. Missing text becomes "", except _TypePerfLait, which is sent as DBNull
        ''' when it is Nothing or empty. Dates go through DateParametre. The user name passes
        ''' through ToTruncated(10) and is upper-cased with the invariant culture.
        ''' </summary>
        Private Function Parametres() As IEnumerable(Of SqlParameter)
            Return ParametresExposant().Concat({
                New SqlParameter("@CdEvenement", _Evenement.IdEvenement),
                New SqlParameter("@CdSection", If(_Section Is Nothing, CObj(DBNull.Value), _Section.IdSection)),
                New SqlParameter("@NumOrdre", If(_NumOrdre, String.Empty)),
                New SqlParameter("@Categorie", _CodeCategorie),
                New SqlParameter("@NumLactEnCours", _NumLactEnCours),
                New SqlParameter("@CpBovin", _NumeroBovin.CodePays),
                New SqlParameter("@Bovin", _NumeroBovin.NumeroNational),
                New SqlParameter("@AgeMois", _AgeMois),
                New SqlParameter("@Sexe", CInt(_Sexe)),
                New SqlParameter("@NumTravail", If(_NumTravail, String.Empty)),
                DateParametre("@DtNaiss", _DtNaiss),
                New SqlParameter("@Nom", If(_Nom, String.Empty)),
                New SqlParameter("@RaceSujet", CodeRaceSujet),
                New SqlParameter("@CpMere", If(_Mere Is Nothing, CObj(DBNull.Value), _Mere.CodePays)),
                New SqlParameter("@NumMere", If(_Mere Is Nothing, CObj(DBNull.Value), _Mere.NumeroNational)),
                New SqlParameter("@NomMere", If(_NomMere, String.Empty)),
                New SqlParameter("@RaceMere", CodeRaceMere),
                New SqlParameter("@CpPere", If(_Pere Is Nothing, CObj(DBNull.Value), _Pere.CodePays)),
                New SqlParameter("@NumPere", If(_Pere Is Nothing, CObj(DBNull.Value), _Pere.NumeroNational)),
                New SqlParameter("@NomPere", If(_NomPere, String.Empty)),
                New SqlParameter("@RacePere", CodeRacePere),
                New SqlParameter("@NomGrandPereMaternel", If(_NomGrandPereMaternel, String.Empty)),
                DateParametre("@DtDerniereIA", _DateDerniereIA),
                DateParametre("@DtDernierVelage", _DateDernierVelage),
                DateParametre("@DtPremierVelage", _DatePremierVelage),
                New SqlParameter("@AgePremierVelage", _AgePremierVelage),
                New SqlParameter("@TypePerfLait", If(String.IsNullOrEmpty(_TypePerfLait), CObj(DBNull.Value), _TypePerfLait)),
                New SqlParameter("@PerfLaitNumLact", _PerfLaitNumLact),
                New SqlParameter("@PerfLaitDureeLact", _PerfLaitDureeLact),
                New SqlParameter("@PerfLaitProd305j", _PerfLaitProd305j),
                New SqlParameter("@PerfLaitTB305j", _PerfLaitTB305j),
                New SqlParameter("@PerfLaitTA305j", _PerfLaitTA305j),
                DateParametre("@PerfLaitDtControle", _PerfLaitDtControle),
                New SqlParameter("@PerfLaitProdMeilleurCtle", _PerfLaitProdMeilleurCtle),
                New SqlParameter("@Utilisateur", CurrentUser.Nom.ToTruncated(10).ToUpperInvariant())})
        End Function

        ''' <summary>The default date is stored as NULL.</summary>
        Friend Shared Function DateParametre(name As String, value As DateOnly) As SqlParameter
            ' Comparing with Nothing tests for default(DateOnly), which is 0001-01-01. A date that
            ' was never set is therefore stored as NULL, and that day itself cannot be saved as a
            ' real date.
            Return New SqlParameter(name, If(value = Nothing, CObj(DBNull.Value), value))
        End Function

    End Class

End Namespace
