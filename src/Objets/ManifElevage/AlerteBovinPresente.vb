#Region " Imports "

Imports System.Data
Imports System.Runtime.Serialization

Imports Microsoft.Data.SqlClient

Imports GallaTor.Data
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports GallaTor.UI.Core

Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.ManifElevage

#End Region

Namespace Objets.ManifElevage

    ''' <summary>
    ''' An alert attached to a presented animal. An alert is lifted when DateLevee holds a date, and
    ''' is active while DateLevee is the default DateOnly.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class AlerteBovinPresente
        Inherits NewEdeUpdatableDataEntity
        Implements ICopyable(Of AlerteBovinPresente)

#Region " Constructeurs "

        ''' <summary>
        ''' Création d'un objet Alerte
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Chargement par constructeur
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Constructeur de désérialisation.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The streaming context.</param>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation "

        ''' <summary>
        ''' Alimente le <see cref="GallaTor.FastSerializer.SerializationInfo">dictionnaires de données</see> avec les informations de l'objet à sérialiser.
        ''' </summary>
        ''' <param name="info">The <see cref="SerializationInfo"/> to populate with data. </param>
        ''' <param name="context">The destination for this serialization.</param>
        ''' <exception cref="System.Security.SecurityException">
        ''' The caller does not have the required permission.
        ''' </exception>
        ''' <remarks>
        ''' Ajout des informations de la version de la classe.
        ''' </remarks>
        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Sérialisation spécifique de l'objet.
        ''' </summary>
        ''' <param name="writer">Writer.</param>
        ''' <param name="context">Contexte à passer en paramètre aux objets contenus pour éventuellement
        ''' affiner la sérialisation.</param>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer)

            ' The fields must be written in exactly the order InternalDeserializeOwnedData reads
            ' them, after the base data. Adding, removing or reordering one here without the same
            ' change there corrupts every field read after it.
            MyBase.InternalSerializeOwnedData(writer, context)

            With writer
                .WriteOptimized(_CdBovin)
                ' Written as a plain byte to match ReadByte on the reading side.
                .Write(_Code)
                .WriteOptimized(_Libelle)
                .WriteOptimized(_Commentaire)
                .WriteOptimized(_DtLevee)
                .WriteOptimized(_UserLevee)

                .WriteOptimized(_DCRE)
                .WriteOptimized(_UCRE)
                .WriteOptimized(_DMAJ)
                .WriteOptimized(_UMAJ)
            End With
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader)

            MyBase.InternalDeserializeOwnedData(reader, context)

            ' Reads in the same order as the writer. Keep the two lists in sync.
            With reader
                _CdBovin = .ReadOptimizedInt32()
                _Code = .ReadByte()
                _Libelle = .ReadOptimizedString()
                _Commentaire = .ReadOptimizedString()
                _DtLevee = .ReadOptimizedDateOnly()
                _UserLevee = .ReadOptimizedString()

                _DCRE = .ReadOptimizedDateTime()
                _UCRE = .ReadOptimizedString()
                _DMAJ = .ReadOptimizedDateTime()
                _UMAJ = .ReadOptimizedString()
            End With
        End Sub

#End Region

#Region " Interface ICopyable(Of AlerteBovinPresente) "

        ''' <summary>
        ''' Copie un objet.
        ''' </summary>
        ''' <returns>Copie.</returns>
        Public Shadows Function Copy() As AlerteBovinPresente Implements ICopyable(Of AlerteBovinPresente).Copy
            Return CType(CopyCore(), AlerteBovinPresente)
        End Function

#End Region

#Region " DataRow "

        ''' <summary>
        ''' <para>Charge une entité en ligne de données... dans le but de recharger l'entité dans l'état avant
        ''' modification en cas d'annulation.</para>
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Rereads the stored row so a cancelled edit can be restored to its saved state.
                Return ReadData(Me.IdAlerte)
            End Get
        End Property

        ''' <summary>
        ''' Remplir l'objet depuis la ligne de données
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)

            ' IdAlerte, CdBovin, Code, Libelle and the audit columns are converted without null
            ' checks, so they must not be DBNull.
            MyBase.SetObjectDatabasePrimaryKeyValue(CType(dRow("IdAlerte"), Integer))
            _CdBovin = CInt(dRow("CdBovin"))
            _Code = CByte(dRow("Code"))
            _Libelle = dRow("Libelle").ToString()
            ' Nullable columns become an empty string rather than Nothing.
            _Commentaire = If(dRow.IsNull("Commentaire"), String.Empty, dRow("Commentaire").ToString())
            _DtLevee = DateOnlyHelper.FromDB(dRow, "DtLevee")
            _UserLevee = If(dRow.IsNull("UserLevee"), String.Empty, dRow("UserLevee").ToString())

            _DCRE = CDate(dRow("DCRE"))
            _UCRE = dRow("UCRE").ToString()
            _DMAJ = CDate(dRow("DMAJ"))
            _UMAJ = dRow("UMAJ").ToString()
        End Sub

#End Region

#Region " Méthodes métiers "

        ''' <summary>
        ''' Validation de la fiche.
        ''' </summary>
        ''' <param name="e">Classe contenant les données pour l'événement de validation.</param>
        Protected Overrides Sub OnValidating(e As ValidatingEventArgs)
            MyBase.OnValidating(e)
            ArgumentNullException.ThrowIfNull(e)

            ' Validation stops at the first missing mandatory field, so the user sees one warning
            ' at a time. A zero bovin code or alert code counts as missing.
            If _CdBovin = 0 Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le code du bovin est obligatoire !")
                e.Validated = False
                Return
            End If

            If _Code = 0 Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le code de l'alerte est obligatoire !")
                e.Validated = False
                Return
            End If

            ' Both Nothing and an empty string are rejected.
            If String.IsNullOrEmpty(_Libelle) Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le libellé de l'alerte est obligatoire !")
                e.Validated = False
            End If
        End Sub

#End Region

#Region " IBaseDataEntity "

        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' Formatted with invariant culture.
                Return Me.IdAlerte.ToNumberInvariantString()
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Alerte bovin présenté"
            End Get
        End Property

#End Region

#Region " Propriétés "

        Public ReadOnly Property IdAlerte As Integer
            Get
                Return CInt(MyBase.DatabasePrimaryKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Code du bovin
        ''' </summary>
        Public Property CodeBovin As Integer
            Get
                Return _CdBovin
            End Get
            Set(value As Integer)
                ' Change notifications fire only when the value actually differs. This holds for
                ' every setter below.
                If Not Object.Equals(_CdBovin, value) Then
                    MyBase.OnPropertyChanging("CodeBovin")
                    _CdBovin = value
                    MyBase.OnPropertyChanged("CodeBovin")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Code de l'alerte
        ''' </summary>
        Public Property CodeAlerte As Byte
            Get
                Return _Code
            End Get
            Set(value As Byte)
                If Not Object.Equals(_Code, value) Then
                    MyBase.OnPropertyChanging("CodeAlerte")
                    _Code = value
                    MyBase.OnPropertyChanged("CodeAlerte")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Libellé de l'alerte
        ''' </summary>
        Public Property Libelle As String
            Get
                Return _Libelle
            End Get
            Set(value As String)
                If Not Object.Equals(_Libelle, value) Then
                    MyBase.OnPropertyChanging("Libelle")
                    _Libelle = value
                    MyBase.OnPropertyChanged("Libelle")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Commentaire associé à l'alerte levée
        ''' </summary>
        Public Property Commentaire As String
            Get
                Return _Commentaire
            End Get
            Set(value As String)
                If Not Object.Equals(_Commentaire, value) Then
                    MyBase.OnPropertyChanging("Commentaire")
                    _Commentaire = value
                    MyBase.OnPropertyChanged("Commentaire")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Date de levée de l'alerte
        ''' </summary>
        Public Property DateLevee As DateOnly
            Get
                Return _DtLevee
            End Get
            Set(value As DateOnly)
                If Not Object.Equals(_DtLevee, value) Then
                    ' EstLevee is derived from DateLevee, so it is notified together with it.
                    MyBase.OnPropertyChanging("DateLevee", "EstLevee")
                    _DtLevee = value
                    MyBase.OnPropertyChanged("DateLevee", "EstLevee")
                End If
            End Set
        End Property

        Public ReadOnly Property EstLevee As Boolean
            Get
                ' The default DateOnly means the alert has not been lifted. Nothing assigned to
                ' DateLevee therefore reactivates the alert.
                Return (Me.DateLevee <> Nothing)
            End Get
        End Property

        Public Property UtilisateurLevee As String
            Get
                Return _UserLevee
            End Get
            Set(value As String)
                If Not Object.Equals(_UserLevee, value) Then
                    MyBase.OnPropertyChanging("UtilisateurLevee")
                    _UserLevee = value
                    MyBase.OnPropertyChanged("UtilisateurLevee")
                End If
            End Set
        End Property

        Public ReadOnly Property DateCreation As Date
            Get
                ' A record that has not been saved yet has no stored audit values, so the current
                ' time and user are shown instead. The same applies to the three properties below.
                Return If(Me.DataState = DataState.Added, Date.Now, _DCRE)
            End Get
        End Property

        Public ReadOnly Property UserCreation As String
            Get
                Return If(Me.DataState = DataState.Added, CurrentUserName, _UCRE)
            End Get
        End Property

        Public ReadOnly Property DateMaj As Date
            Get
                Return If(Me.DataState = DataState.Added, Date.Now, _DMAJ)
            End Get
        End Property

        Public ReadOnly Property UserMaj As String
            Get
                Return If(Me.DataState = DataState.Added, CurrentUserName, _UMAJ)
            End Get
        End Property

        Private ReadOnly Property CurrentUserName As String
            Get
                ' Kept to at most 10 characters and upper-cased. For example, a 13-character name
                ' keeps its first 10 characters.
                Return CurrentUser.Nom.ToTruncated(10).ToUpperInvariant()
            End Get
        End Property

#End Region

#Region " Variables membres "

        ''' <summary>
        ''' Code du bovin
        ''' </summary>
        Private _CdBovin As Integer

        ''' <summary>
        ''' Code de l'alerte
        ''' </summary>
        Private _Code As Byte

        ''' <summary>
        ''' Libellé de l'alerte
        ''' </summary>
        Private _Libelle As String

        ''' <summary>
        ''' Commentaire associé à l'alerte levée
        ''' </summary>
        Private _Commentaire As String

        ''' <summary>
        ''' Date de levée de l'alerte
        ''' </summary>
        Private _DtLevee As DateOnly

        ''' <summary>
        ''' Utilisateur ayant levé l'alerte
        ''' </summary>
        Private _UserLevee As String

        ''' <summary>
        ''' Date de création de l'enregistrement
        ''' </summary>
        Private _DCRE As Date

        ''' <summary>
        ''' Auteur de création de l'enregistrement
        ''' </summary>
        Private _UCRE As String

        ''' <summary>
        ''' Date de dernière modification de l'enregistrement
        ''' </summary>
        Private _DMAJ As Date

        ''' <summary>
        ''' Auteur de la dernière modification de l'enregistrement
        ''' </summary>
        Private _UMAJ As String

#End Region

#Region " Méthodes métiers "

        ''' <summary>
        ''' Does nothing when the alert is already lifted, so the original date and user are kept.
        ''' </summary>
        Public Sub LeverAlerte()
            If Not Me.EstLevee Then
                Me.DateLevee = DateOnlyHelper.Now
                Me.UtilisateurLevee = Me.CurrentUserName
            End If
        End Sub

        ''' <summary>
        ''' Clears both the date and the user so EstLevee becomes False. Does nothing on an active
        ''' alert.
        ''' </summary>
        Public Sub ReactiverAlerte()
            If Me.EstLevee Then
                Me.DateLevee = Nothing
                Me.UtilisateurLevee = String.Empty
            End If
        End Sub

#End Region


#Region " Shared methods "

        Private Shared Function ReadData(idAlerte As Integer) As DataRow
            Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                               "ede.sp_get_MANELV_ALERTES_Id",
                                                               New SqlParameter("@IdAlerte", idAlerte)
                                                              )
        End Function

        ''' <summary>
        ''' <para>Charge une entité à partir de son identifiant.</para>
        ''' </summary>
        ''' <param name="idAlerte">Identifiant de l'entité.</param>
        ''' <returns>Entité chargée, ou bien <c>Nothing</c> si elle n'existe pas.</returns>
        Public Shared Function Load(idAlerte As Integer) As AlerteBovinPresente
            ' Returns Nothing when no row matches the ID.
            Dim dRow As DataRow = ReadData(idAlerte)
            If dRow IsNot Nothing Then
                ' The row position passed is 1.
                Return New AlerteBovinPresente(dRow, 1)
            End If

            Return Nothing
        End Function

#End Region

    End Class

End Namespace
