Imports Microsoft.Data.SqlClient
Imports Lordaren.Data

Namespace Objets.ManifElevage

    ''' <summary>The insert, update and delete of an alert (the functions ede.sp_ins/upd/del_MANELV_ALERTES).</summary>
    Partial Class AlerteBovinPresente

        ''' <summary>
        ''' The procedure returns the new IdAlerte and the audit columns, which are copied onto the
        ''' object; with no row the result is False and the object is left unchanged.
        ''' </summary>
        Protected Overrides Function InsertIntoDatabase() As Boolean
            Dim dRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_ins_MANELV_ALERTES", Parametres().ToArray())
            If dRow Is Nothing Then Return False
            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdAlerte")))
            _DCRE = CDate(dRow("DCRE"))
            _UCRE = dRow("UCRE").ToString()
            _DMAJ = CDate(dRow("DMAJ"))
            _UMAJ = dRow("UMAJ").ToString()
            Return True
        End Function

        Protected Overrides Function UpdateIntoDatabase() As Boolean
            ' Sends the same parameters plus @IdAlerte; only the update date and user come back.
            Dim dRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_upd_MANELV_ALERTES",
                                                                 Parametres().Append(New SqlParameter("@IdAlerte", IdAlerte)).ToArray())
            If dRow Is Nothing Then Return False
            _DMAJ = CDate(dRow("DMAJ"))
            _UMAJ = dRow("UMAJ").ToString()
            Return True
        End Function

        Protected Overrides Function DeleteFromDatabase() As Boolean
            ' The scalar is not read, and True is returned once the call completes.
            NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.StoredProcedure, "ede.sp_del_MANELV_ALERTES", New SqlParameter("@IdAlerte", IdAlerte))
            Return True
        End Function

        Private Function Parametres() As IEnumerable(Of SqlParameter)
            ' An empty comment or release user is sent as DBNull, the code as its integer value,
            ' and the release date through BovinPresente.DateParametre.
            Return {New SqlParameter("@CdBovin", _CdBovin),
                    New SqlParameter("@Code", CInt(_Code)),
                    New SqlParameter("@Libelle", _Libelle),
                    New SqlParameter("@Commentaire", If(String.IsNullOrEmpty(_Commentaire), CObj(DBNull.Value), _Commentaire)),
                    BovinPresente.DateParametre("@DtLevee", _DtLevee),
                    New SqlParameter("@UserLevee", If(String.IsNullOrEmpty(_UserLevee), CObj(DBNull.Value), _UserLevee)),
                    New SqlParameter("@Utilisateur", CurrentUserName)}
        End Function

    End Class

End Namespace
