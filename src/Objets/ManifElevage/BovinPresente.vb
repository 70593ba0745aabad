' Models one animal entered in a show event: identity, parentage, breeds, calving dates and dairy
' performance figures, plus a lazily loaded collection of alerts about the animal and the event.
' Instances come from the shared Load functions, which read one row through a stored procedure and
' map it in FillEntityFromDataRow, or from the fast serializer, whose write and read methods must
' list fields in the same order. Setters raise change notifications and recompute the derived
' ages. OnValidating recomputes alerts and trims milk figures before checking required fields, and
' the Dependance overrides save or delete alerts around the animal's own database write.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports GallaTor.Extensions
Imports Lordaren.Elevage.Objets.DictionarySpecialized
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.References


Namespace Objets.ManifElevage
    ''' <summary>
    ''' Représente les informations d'un bovin présent à une manifestation.
    ''' </summary>
    ''' <remarks>
    ''' - Cette entité stocke une information qui pourrait exister en d'autres endroits. On varie donc éventuellement du fichier original.
    ''' - Peuvent être associées au bovin présent les alertes en rapport avec ce bovin et l'évenement.
    ''' </remarks>
    <Serializable>
    Public NotInheritable Class BovinPresente
        Inherits BaseExposant
        Implements GallaTor.Objets.Core.ICopyable(Of BovinPresente)

        ''' <summary>
        ''' Event the animal is shown at; its DateManifestation is the reference date for the age in
        ''' months, the calving alerts and the date filter of the lactation and control lookups, so
        ''' those expect it to be set.
        ''' </summary>
        Private _Evenement As Evenement
        ''' <summary>
        ''' Section the animal is placed in, or Nothing; after loading it changes only through
        ''' IntegerSection and RetirerSection, and CodeSection reports 0 when it is absent.
        ''' </summary>
        Private _Section As Section

        ''' <summary>
        ''' Order number kept as text; a null column is read as an empty string, and NumeroOrdre is
        ''' tagged for numeric ascending sorting.
        ''' </summary>
        Private _NumOrdre As String

        ''' <summary>
        ''' Category code; the public constructor sets "IN", which EvaluateAlertes treats as an
        ''' undetermined category, and OnValidating only allows a non-zero current lactation rank
        ''' for "VL" and "VT".
        ''' </summary>
        Private _CodeCategorie As String
        Private _NumLactEnCours As Short

        ''' <summary>
        ''' National identifier; when it is Nothing or not valid, every lactation, control and
        ''' movement lookup below returns Nothing.
        ''' </summary>
        Private _NumeroBovin As IdentifiantBovin
        ''' <summary>
        ''' Age in whole calendar months at the event date, only ever recomputed by
        ''' CalculAgeLorsEvenement, never set from outside.
        ''' </summary>
        Private _AgeMois As Integer
        Private _Sexe As Sexe
        Private _NumTravail As String
        ''' <summary>
        ''' Birth date; the default DateOnly value means unknown and makes both computed ages 0.
        ''' </summary>
        Private _DtNaiss As DateOnly
        Private _Nom As String

        ''' <summary>
        ''' Breeds are Race references resolved from codes; the mother's and father's breeds stay
        ''' Nothing when their column is null or empty, whereas the subject's breed is always
        ''' resolved from its column.
        ''' </summary>
        Private _RaceSujet As Race
        Private _Mere As IdentifiantBovin
        Private _NomMere As String
        Private _RaceMere As Race
        Private _Pere As IdentifiantBovin
        Private _NomPere As String
        Private _RacePere As Race
        Private _NomGrandPereMaternel As String

        ''' <summary>
        ''' A default DateOnly in these dates means not known: the calving alerts in EvaluateAlertes
        ''' are skipped and the first-calving age becomes 0.
        ''' </summary>
        Private _DateDerniereIA As DateOnly
        Private _DateDernierVelage As DateOnly
        Private _DatePremierVelage As DateOnly
        ''' <summary>
        ''' Age in months at first calving, derived by CalculAgePremierVelage; 0 means a date is
        ''' missing and disables the first-calving criteria checks in EvaluateAlertes.
        ''' </summary>
        Private _AgePremierVelage As Integer

        ''' <summary>
        ''' The type code decides which of the following figures are meaningful:
        ''' NettoyerPerfLaitieres clears the others, and the label is looked up in
        ''' TypePerfLaitiereDictionary each time the code is set or loaded.
        ''' </summary>
        Private _TypePerfLait As String
        Private _LibTypePerfLait As String
        Private _PerfLaitNumLact As Short
        Private _PerfLaitDureeLact As Short
        Private _PerfLaitProd305j As Integer
        Private _PerfLaitTB305j As Decimal
        Private _PerfLaitTA305j As Decimal
        Private _PerfLaitDtControle As DateOnly
        Private _PerfLaitProdMeilleurCtle As Decimal

        ''' <summary>
        ''' Audit stamps read from the row; no setter exists for them, so they change only by
        ''' reloading or deserializing.
        ''' </summary>
        Private _DCRE, _DMAJ As DateTime
        Private _UCRE, _UMAJ As String

        ''' <summary>
        ''' Lazy-load flag for _Alertes; reset to False by FillEntityFromDataRow so the first read
        ''' of Alertes queries the database, and serialized so a copy does not reload alerts it
        ''' already carries.
        ''' </summary>
        Private _Loaded_Alertes As Boolean
        Private _Alertes As AlerteBovinPresenteCollection

#Region "Constructor/deserialization"
        ''' <summary>
        ''' Constructeur par défaut.
        ''' </summary>
        Public Sub New(evt As Evenement)
            ' Assignments go through the setters: CodeCategorie keeps "IN" only if CategorieExists
            ' accepts it, TypePerformanceLaitiere keeps "XX" only when the type dictionary holds
            ' that code and otherwise clears code and label, and setting Evenement computes
            ' AgeMois, which is 0 here because no birth date is known yet.
            CodeCategorie = "IN"
            TypePerformanceLaitiere = "XX"
            Me.Evenement = evt
        End Sub

        ''' <summary>
        ''' Used by the shared Load functions with a row position of 1; the row is handed straight
        ''' to the base constructor.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Constructeur avec infos de serialization (via interface <see cref="ISerializable"/>).
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            ' Neither this constructor nor GetObjectData touches the fields declared here; those
            ' are written and read by InternalSerializeOwnedData and InternalDeserializeOwnedData.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Sérialisation binaire des données.
        ''' </summary>
        <Security.SecurityCritical>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Sérialisation optimisée des propriétés de la classe.
        ''' </summary>
        ''' <param name="writer">Writer qui sera utilisé pour la sérialisation.</param>
        ''' <param name="context">Information sur le contexte de sérialisation.</param>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            ' The field order here is a wire format: InternalDeserializeOwnedData reads the same
            ' fields in exactly this order and with matching types, so adding, removing or
            ' reordering a field has to be done in both methods together. Base class data is
            ' written first, then references as objects and scalars in their optimized encodings.
            ArgumentNullException.ThrowIfNull(writer, "writer")
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteObject(_Evenement)
            writer.WriteObject(_Section)
            writer.WriteOptimized(_NumOrdre)
            writer.WriteOptimized(_CodeCategorie)
            writer.WriteOptimized(_NumLactEnCours)
            writer.WriteObject(_NumeroBovin)
            writer.WriteOptimized(_AgeMois)
            ' The enum travels as an Integer and is cast back after ReadOptimizedInt32, so the
            ' numeric values of Sexe must stay stable between writer and reader.
            writer.WriteOptimized(CType(_Sexe, Integer))
            writer.WriteOptimized(_NumTravail)
            writer.WriteOptimized(_DtNaiss)
            writer.WriteOptimized(_Nom)
            writer.WriteObject(_RaceSujet)
            writer.WriteObject(_Mere)
            writer.WriteOptimized(_NomMere)
            writer.WriteObject(_RaceMere)
            writer.WriteObject(_Pere)
            writer.WriteOptimized(_NomPere)
            writer.WriteObject(_RacePere)
            writer.WriteOptimized(_NomGrandPereMaternel)
            writer.WriteOptimized(_DateDerniereIA)
            writer.WriteOptimized(_DateDernierVelage)
            writer.WriteOptimized(_DatePremierVelage)
            writer.WriteOptimized(_AgePremierVelage)
            writer.WriteOptimized(_TypePerfLait)
            writer.WriteOptimized(_LibTypePerfLait)
            writer.WriteOptimized(_PerfLaitNumLact)
            writer.WriteOptimized(_PerfLaitDureeLact)
            writer.WriteOptimized(_PerfLaitProd305j)
            writer.WriteOptimized(_PerfLaitTB305j)
            writer.WriteOptimized(_PerfLaitTA305j)
            writer.WriteOptimized(_PerfLaitDtControle)
            writer.WriteOptimized(_PerfLaitProdMeilleurCtle)
            writer.WriteOptimized(_DCRE)
            writer.WriteOptimized(_UCRE)
            writer.WriteOptimized(_DMAJ)
            writer.WriteOptimized(_UMAJ)
            ' The loaded flag is written before the collection so a deserialized object knows
            ' whether _Alertes reflects the database or still needs a lazy load.
            writer.Write(_Loaded_Alertes)
            writer.WriteObject(_Alertes)
        End Sub

        ''' <summary>
        ''' Désérialisation optimisée des propriétés de la classe.
        ''' </summary>
        ''' <param name="reader">Reader qui sera utilisé pour la désérialisation.</param>
        ''' <param name="context">Information sur le contexte de désérialisation.</param>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            ' Mirror of InternalSerializeOwnedData; each read must match the corresponding write,
            ' otherwise every following field would be decoded from the wrong position in the
            ' stream.
            ArgumentNullException.ThrowIfNull(reader, "reader")
            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                ' Fields are assigned directly, bypassing the setters, so no change notifications
                ' fire and AgeMois and AgePremierVelage come back as serialized instead of being
                ' recomputed.
                _Evenement = CType(.ReadObject(), Evenement)
                _Section = CType(.ReadObject(), Section)
                _NumOrdre = .ReadOptimizedString()
                _CodeCategorie = .ReadOptimizedString()
                _NumLactEnCours = .ReadOptimizedInt16()
                _NumeroBovin = CType(.ReadObject(), IdentifiantBovin)
                _AgeMois = .ReadOptimizedInt32()
                _Sexe = CType(.ReadOptimizedInt32(), Sexe)
                _NumTravail = .ReadOptimizedString()
                _DtNaiss = .ReadOptimizedDateOnly()
                _Nom = .ReadOptimizedString()
                _RaceSujet = CType(.ReadObject(), Race)
                _Mere = CType(.ReadObject(), IdentifiantBovin)
                _NomMere = .ReadOptimizedString()
                _RaceMere = CType(.ReadObject(), Race)
                _Pere = CType(.ReadObject(), IdentifiantBovin)
                _NomPere = .ReadOptimizedString()
                _RacePere = CType(.ReadObject(), Race)
                _NomGrandPereMaternel = .ReadOptimizedString()
                _DateDerniereIA = .ReadOptimizedDateOnly()
                _DateDernierVelage = .ReadOptimizedDateOnly()
                _DatePremierVelage = .ReadOptimizedDateOnly()
                _AgePremierVelage = .ReadOptimizedInt32()
                _TypePerfLait = .ReadOptimizedString()
                _LibTypePerfLait = .ReadOptimizedString()
                _PerfLaitNumLact = .ReadOptimizedInt16()
                _PerfLaitDureeLact = .ReadOptimizedInt16()
                _PerfLaitProd305j = .ReadOptimizedInt32()
                _PerfLaitTB305j = .ReadOptimizedDecimal()
                _PerfLaitTA305j = .ReadOptimizedDecimal()
                _PerfLaitDtControle = .ReadOptimizedDateOnly()
                _PerfLaitProdMeilleurCtle = .ReadOptimizedDecimal()
                _DCRE = .ReadOptimizedDateTime()
                _UCRE = .ReadOptimizedString()
                _DMAJ = .ReadOptimizedDateTime()
                _UMAJ = .ReadOptimizedString()
                _Loaded_Alertes = .ReadBoolean()
                _Alertes = CType(.ReadObject(), AlerteBovinPresenteCollection)
                ' Event handlers are not part of the stream, so the ListChanged subscription
                ' normally made in LoadAlertes is restored here; without it, edits to the alerts
                ' would no longer surface as an Alertes property change.
                If _Alertes IsNot Nothing Then
                    AddHandler _Alertes.ListChanged, AddressOf HandleSubCollectionsListChanged
                End If
            End With
        End Sub
#End Region

#Region "Overrides fonctions génériques"
        ''' <summary>
        ''' Crée une nouvelle instance contenant une copie exacte de l'entité actuelle.
        ''' </summary>
        ''' <returns>Une copie de l'entité actuelle.</returns>
        Public Shadows Function Copy() As BovinPresente Implements GallaTor.Objets.Core.ICopyable(Of BovinPresente).Copy
            ' Delegates the copy to the base CopyCore and narrows the result to this type.
            Return CType(MyBase.CopyCore(), BovinPresente)
        End Function

        ''' <summary>
        ''' Returns a new copy of the datarow associated to database for that object, reloaded from database.
        ''' </summary>
        ''' <value>A copy of the datarow containing the same value that the datarow in database.</value>
        ''' <returns>A copy of the datarow containing the same value that the datarow in database.</returns>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Re-reads the row by primary key through the same stored procedure as
                ' Load(idBovin).
                Return ReadData(IdBovin)
            End Get
        End Property
#End Region

#Region "BaseDataEntity"
        ''' <summary>
        ''' Effectue une action au moment de la sauvegarde de l'objet, après que l'entité ait bien été ajoutée dans la base.
        ''' </summary>
        ''' <returns>Doit retourner True si l'action a réussie, False dans le cas contraire.</returns>
        Protected Overrides Function DependanceUpdateAfterAdding() As Boolean
            'Sauvegarde des alertes
            For Each a In Alertes
                ' Runs after the insert, once IdBovin holds the new key: each alert that is not
                ' Unmodified receives that key as CodeBovin and is saved on its own. The first
                ' failed save returns False and the base step is not run. Reading Alertes here
                ' triggers the lazy load if it has not happened yet.
                If a.DataState <> GallaTor.Objets.Core.DataState.Unmodified Then
                    a.CodeBovin = IdBovin
                    If Not a.SaveToDatabase() Then
                        Return False
                    End If
                End If
            Next
            'On laisse la classe mère faire la suite.
            Return MyBase.DependanceUpdateAfterAdding()
        End Function
        ''' <summary>
        ''' Effectue une action chaque fois que l'objet est sur le point d'être modifiée et avant que celle-ci ne soit effectuée en base.
        ''' </summary>
        Protected Overrides Function DependanceUpdateBeforeModifying() As Boolean
            'Sauvegarde des alertes
            If _Loaded_Alertes AndAlso Alertes IsNot Nothing AndAlso Alertes.IsDirty Then
                ' Only alerts already loaded can carry edits, so the _Loaded_Alertes test avoids a
                ' database read just to find nothing to save; a dirty collection is saved in one
                ' call, and a failure stops the update before the base step.
                If Not Alertes.SaveToDatabase() Then Return False
            End If
            Return MyBase.DependanceUpdateBeforeModifying()
        End Function
        ''' <summary>
        ''' Effectue une action chaque fois que l'objet est sur le point d'un être supprimé et avant que celle-ci ne soit effectuée en base.
        ''' </summary>
        Protected Overrides Function DependanceUpdateBeforeDeleting() As Boolean
            ' Each alert that is not Unmodified is deleted individually and the loop stops at the
            ' first failure; the collection is then saved if still dirty, and only after that does
            ' the base class continue its own deletion step.
            For Each a In Alertes
                If a.DataState <> GallaTor.Objets.Core.DataState.Unmodified Then
                    If Not a.Delete() Then Return False
                End If
            Next
            If Alertes IsNot Nothing AndAlso Alertes.IsDirty AndAlso Not Alertes.SaveToDatabase Then Return False
            Return MyBase.DependanceUpdateBeforeDeleting()
        End Function

        ''' <summary>
        ''' Méthode appelée pour remplir une entité à partir des données de la DB.
        ''' </summary>
        ''' <param name="dRow">DataRow permettant de remplir l'entité.</param>
        ''' <param name="rowPosition">Position de la datarow dans le DataSet.</param>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ' Maps one row onto the fields. Columns tested with IsNull fall back to an empty
            ' string, 0 or Nothing; the others are converted directly, which assumes they are
            ' filled. Fields are written directly, so no setter validation or notification runs
            ' until the two age calculations at the end.
            ArgumentNullException.ThrowIfNull(dRow, "dRow")
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
            'ID Bovin
            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdBovin")))
            ' The event is always loaded from its key; the section only when CdSection is not
            ' null.
            _Evenement = Evenement.Load(CInt(dRow("CdEvenement")))
            _Section = If(dRow.IsNull("CdSection"), Nothing, Section.Load(CInt(dRow("CdSection"))))
            _NumOrdre = If(dRow.IsNull("NumOrdre"), String.Empty, dRow("NumOrdre").ToString())

            _AgeMois = CInt(dRow("AgeMois"))
            _CodeCategorie = dRow("Categorie").ToString().Trim()
            _NumLactEnCours = If(dRow.IsNull("NumLactEnCours"), 0S, CShort(dRow("NumLactEnCours")))

            ' Country code and national number are combined as read, without trimming, whereas the
            ' parent identifiers below are trimmed.
            _NumeroBovin = New IdentifiantBovin(dRow("CpBovin").ToString, dRow("Bovin").ToString)
            _Sexe = CType(CInt(dRow("Sexe")), Sexe)
            _NumTravail = dRow("NumTravail").ToString().Trim()
            _DtNaiss = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DtNaiss")
            _Nom = If(dRow.IsNull("Nom"), String.Empty, dRow("Nom").ToString().Trim())

            _RaceSujet = Race.GetRace(dRow("RaceSujet").ToString())
            ' A parent identifier is built only when both its country and number columns are
            ' filled; either one null leaves the parent as Nothing, which GenealogieComplete then
            ' counts as incomplete.
            _Mere = If((Not dRow.IsNull("CpMere") And Not dRow.IsNull("NumMere")), New IdentifiantBovin(dRow("CpMere").ToString().Trim(), dRow("NumMere").ToString().Trim()), Nothing)
            _NomMere = If(dRow.IsNull("NomMere"), String.Empty, dRow("NomMere").ToString.Trim)
            ' A parent breed is resolved only for a non-null, non-empty code, so a blank column
            ' gives Nothing rather than a lookup with a blank code.
            _RaceMere = If((Not dRow.IsNull("RaceMere") AndAlso Not String.IsNullOrEmpty(dRow("RaceMere").ToString())), Race.GetRace(dRow("RaceMere").ToString()), Nothing)

            _Pere = If((Not dRow.IsNull("CpPere") And Not dRow.IsNull("NumPere")), New IdentifiantBovin(dRow("CpPere").ToString().Trim(), dRow("NumPere").ToString().Trim()), Nothing)
            _NomPere = If(dRow.IsNull("NomPere"), String.Empty, dRow("NomPere").ToString.Trim)
            _RacePere = If((Not dRow.IsNull("RacePere") AndAlso Not String.IsNullOrEmpty(dRow("RacePere").ToString())), Race.GetRace(dRow("RacePere").ToString()), Nothing)
            _NomGrandPereMaternel = If(dRow.IsNull("NomGrandPereMaternel"), String.Empty, dRow("NomGrandPereMaternel").ToString().Trim())

            _DateDerniereIA = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DtDerniereIA")
            _DateDernierVelage = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DtDernierVelage")
            _DatePremierVelage = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DtPremierVelage")
            _AgePremierVelage = If(dRow.IsNull("AgePremierVelage"), 0, CInt(dRow("AgePremierVelage")))

            'Informations sur la performance laitière
            If Not dRow.IsNull("TypePerfLait") Then
                _TypePerfLait = dRow("TypePerfLait").ToString().Trim()
                Dim dict = TypePerfLaitiereDictionary.NewInstance()
                _LibTypePerfLait = dict(_TypePerfLait).LibRef
            Else
                _TypePerfLait = String.Empty
                _LibTypePerfLait = String.Empty
            End If

            ' Missing figures become 0, which MeilleurControleComplet and
            ' MeilleureLactationComplet read as not provided.
            _PerfLaitNumLact = If(dRow.IsNull("PerfLaitNumLact"), 0S, CShort(dRow("PerfLaitNumLact")))
            _PerfLaitDureeLact = If(dRow.IsNull("PerfLaitDureeLact"), 0S, CShort(dRow("PerfLaitDureeLact")))
            _PerfLaitProd305j = If(dRow.IsNull("PerfLaitProd305j"), 0, CInt(dRow("PerfLaitProd305j")))
            _PerfLaitTB305j = If(dRow.IsNull("PerfLaitTB305j"), 0D, CDec(dRow("PerfLaitTB305j")))
            _PerfLaitTA305j = If(dRow.IsNull("PerfLaitTA305j"), 0D, CDec(dRow("PerfLaitTA305j")))
            _PerfLaitDtControle = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "PerfLaitDtControle")
            _PerfLaitProdMeilleurCtle = If(dRow.IsNull("PerfLaitProdMeilleurCtle"), 0D, CDec(dRow("PerfLaitProdMeilleurCtle")))

            _DCRE = CDate(dRow("DCRE"))
            _UCRE = dRow("UCRE").ToString()
            _DMAJ = CDate(dRow("DMAJ"))
            _UMAJ = dRow("UMAJ").ToString()

            ' Marks alerts as not loaded so the next read of Alertes fetches them for this row
            ' instead of keeping an earlier collection.
            _Loaded_Alertes = False

            'Calculs:
            CalculAgeLorsEvenement()
            ' Both ages are recomputed from the dates just read, replacing the AgeMois and
            ' AgePremierVelage values so they always match the dates; a differing value raises its
            ' change notification.
            CalculAgePremierVelage()
        End Sub

        Protected Overrides Sub OnValidating(e As GallaTor.Objets.Core.ValidatingEventArgs)
            ' Alerts are recomputed and irrelevant milk figures cleared before any check, so this
            ' happens even when validation then fails. Checks stop at the first problem: a message
            ' is shown, e.Validated is set to False and the base validation is skipped, so only an
            ' entity passing every check reaches MyBase.OnValidating.
            ArgumentNullException.ThrowIfNull(e, "e")
            'Evaluation des alertes (ne met pas nécessairement bien à jour les alertes si des données ont été saisies alors qu'elles existent)
            EvaluateAlertes()
            'Nettoyage des données de perf lait:
            NettoyerPerfLaitieres()
            If _NumeroBovin.IsEmpty Then
                GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieIncomplete, "Le numéro national du bovin est obligatoire.")
                e.Validated = False
                Return
            ElseIf String.IsNullOrEmpty(_CodeCategorie) Then
                GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieIncomplete, "La catégorie du bovin est obligatoire.")
                e.Validated = False
                Return
            Else
                ' "VL" and "VT" require a non-zero current lactation rank and every other category
                ' requires 0: "VL" with rank 0 is rejected, "GL" with rank 2 is rejected, "VL"
                ' with rank 2 passes.
                If _CodeCategorie = "VL" Or _CodeCategorie = "VT" Then
                    If _NumLactEnCours = 0 Then
                        GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieIncomplete, "Le rang de lactation en cours doit être renseigné pour les catégories 'Vache laitière' et 'Vache tarie'.")
                        e.Validated = False
                        Return
                    End If
                ElseIf _NumLactEnCours <> 0 Then
                    GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieNonValide, "Seules les catégories 'Vache laitière' et 'Vache tarie' peuvent avoir un numéro de lactaction en cours.")
                    e.Validated = False
                    Return
                End If
            End If
            If _Sexe = Sexe.Inconnu Then
                GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieIncomplete, "Le sexe du bovin est obligatoire.")
                e.Validated = False
                Return
            ElseIf String.IsNullOrEmpty(_NumTravail) Then
                GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieIncomplete, "Le numéro de travail du bovin est obligatoire.")
                e.Validated = False
                Return
            ElseIf _DtNaiss = Nothing Then
                GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieIncomplete, "La date de naissance du bovin est obligatoire.")
                e.Validated = False
                Return
            End If
            If _RaceSujet Is Nothing Then
                GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieIncomplete, "La race <sujet> du bovin est obligatoire.")
                e.Validated = False
                Return
            ElseIf _PerfLaitDureeLact <> 0 And _PerfLaitDureeLact > 305 Then
                GallaTor.UI.Core.UserMessage.MessageCritical(WarnTitleSaisieNonValide, "La durée de la lactation ne doit pas dépasser 305 jours.")
                e.Validated = False
                Return
            End If
            MyBase.OnValidating(e)
        End Sub
#End Region

#Region "Properties"
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' Business identity shown for the animal: its national number when one is set,
                ' otherwise the numeric key as invariant text.
                If NumeroBovin IsNot Nothing Then
                    Return NumeroBovinComplet
                End If
                Return IdBovin.ToNumberInvariantString()
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Bovin"
            End Get
        End Property

        ''' <summary>
        ''' Gets the object Identifier, which should be unique for each object.
        ''' </summary>
        ''' <value>The object identifier.</value>
        ''' <returns>Integer.</returns>
        Public ReadOnly Property IdBovin() As Integer
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property

        Public Property Evenement As Evenement
            Get
                Return _Evenement
            End Get
            Set(value As Evenement)
                ' A different event recomputes AgeMois, since that age is counted up to the event
                ' date; assigning the same event does nothing.
                If Not Evenement.Equals(_Evenement, value) Then
                    Me.OnPropertyChanging(NameOf(Evenement))
                    _Evenement = value
                    Me.OnPropertyChanged(NameOf(Evenement))
                    CalculAgeLorsEvenement()
                End If
            End Set
        End Property

        Public ReadOnly Property CodeSection As Integer
            Get
                ' 0 stands for no section.
                If _Section IsNot Nothing Then Return _Section.IdSection
                Return 0
            End Get
        End Property
        <GallaTor.Objets.Core.SortTypeAttribute(GallaTor.Objets.Core.SortType.NumericIncrease)>
        Public ReadOnly Property NumeroSection As String
            Get
                If _Section IsNot Nothing Then Return _Section.NumOrdre.ToNumberInvariantString()
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property LibelleSection As String
            Get
                If _Section IsNot Nothing Then Return _Section.Description
                Return String.Empty
            End Get
        End Property

        <GallaTor.Objets.Core.SortTypeAttribute(GallaTor.Objets.Core.SortType.NumericIncrease)>
        Public Property NumeroOrdre As String
            Get
                Return _NumOrdre
            End Get
            Set(value As String)
                ' String.Equals treats Nothing and an empty string as different, so going from
                ' Nothing to empty still raises a change.
                If Not String.Equals(_NumOrdre, value) Then
                    Me.OnPropertyChanging(NameOf(NumeroOrdre))
                    _NumOrdre = value
                    Me.OnPropertyChanged(NameOf(NumeroOrdre))
                End If
            End Set
        End Property

        Public Property CodeCategorie As String
            Get
                Return _CodeCategorie
            End Get
            Set(value As String)
                ' Codes rejected by CategorieBovinPresente.CategorieExists are ignored without any
                ' message; an accepted new code notifies the category-derived properties together
                ' with the code.
                If CategorieBovinPresente.CategorieExists(value) AndAlso Not (String.Equals(_CodeCategorie, value)) Then
                    Me.OnPropertyChanging({"CodeCategorie", "Categorie", "LibelleCategorie", "CategorieComplet", "LibelleCategorieComplet"})
                    _CodeCategorie = value
                    Me.OnPropertyChanged({"CodeCategorie", "Categorie", "LibelleCategorie", "CategorieComplet", "LibelleCategorieComplet"})
                End If
            End Set
        End Property
        Public ReadOnly Property Categorie() As CategorieBovinPresente
            Get
                Return CategorieBovinPresente.GetCategorie(_CodeCategorie)
            End Get
        End Property
        Public ReadOnly Property LibelleCategorie() As String
            Get
                Dim cat = Categorie
                If cat IsNot Nothing Then Return cat.Libelle
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property CodeCategorieComplet As String
            Get
                If NumeroLactationEnCours <> 0 Then
                    ' Appends the current rank when it is not 0: category "VL" with rank 3 gives
                    ' "VL 3", rank 0 gives the bare code.
                    Return "{0} {1}".ToFormatInvariant(CodeCategorie, NumeroLactationEnCours)
                End If
                Return CodeCategorie
            End Get
        End Property

        Public ReadOnly Property LibelleCategorieComplet As String
            Get
                If NumeroLactationEnCours <> 0 Then
                    ' Same rule as CodeCategorieComplet, using the category label instead of the
                    ' code.
                    Return "{0} {1}".ToFormatInvariant(LibelleCategorie, NumeroLactationEnCours)
                End If
                Return LibelleCategorie
            End Get
        End Property

        ''' <summary>
        ''' Mets à jour le numéro de lactation en cours du bovin.
        ''' </summary>
        Public Property NumeroLactationEnCours As Short
            Get
                Return _NumLactEnCours
            End Get
            Set(value As Short)
                ' Object.Equals compares the boxed values, so only a real change raises
                ' notifications; the other value-type setters follow the same pattern.
                If Not Object.Equals(_NumLactEnCours, value) Then
                    Me.OnPropertyChanging(NameOf(NumeroLactationEnCours))
                    _NumLactEnCours = value
                    Me.OnPropertyChanged(NameOf(NumeroLactationEnCours))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Bovin identifier.
        ''' </summary>
        ''' <value>The bovin identifier.</value>
        ''' <returns>The number of the bovin.</returns>
        Public Property NumeroBovin() As IdentifiantBovin
            Get
                Return _NumeroBovin
            End Get
            Set(value As IdentifiantBovin)
                If Not IdentifiantBovin.Equals(_NumeroBovin, value) Then
                    ' NumeroBovinComplet is derived from this identifier, so both names are
                    ' notified.
                    Me.OnPropertyChanging("NumeroBovin", "NumeroBovinComplet")
                    _NumeroBovin = value
                    Me.OnPropertyChanged("NumeroBovin", "NumeroBovinComplet")
                End If
            End Set
        End Property

        Public ReadOnly Property NumeroBovinComplet As String
            Get
                If _NumeroBovin IsNot Nothing Then Return _NumeroBovin.ToString()
                Return String.Empty
            End Get
        End Property

        Public Property Sexe As Sexe
            Get
                Return _Sexe
            End Get
            Set(value As Sexe)
                If Not Object.Equals(_Sexe, value) Then
                    Me.OnPropertyChanging("Sexe", "SexeLibelleCourt")
                    _Sexe = value
                    Me.OnPropertyChanged("Sexe", "SexeLibelleCourt")
                End If
            End Set
        End Property
        Public ReadOnly Property SexeLibelleCourt As String
            Get
                ' Only female and male have a letter; unknown and any other value give an empty
                ' string.
                Select Case _Sexe
                    Case Arsoe.Sexe.Femelle
                        Return "F"
                    Case Arsoe.Sexe.Mâle
                        Return "M"
                    Case Arsoe.Sexe.Inconnu
                        Return String.Empty
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property
        Public Property NumeroTravail As String
            Get
                Return _NumTravail
            End Get
            Set(value As String)
                If Not String.Equals(_NumTravail, value) Then
                    Me.OnPropertyChanging("NumeroTravail")
                    _NumTravail = value
                    Me.OnPropertyChanged("NumeroTravail")
                End If
            End Set
        End Property
        Public Property DateNaissance As DateOnly
            Get
                ' A stored date equal to the date part of the SQL Server minimum datetime is
                ' returned as the default DateOnly, so it reads as no date; the field itself is
                ' left unchanged.
                If _DtNaiss = DateOnly.FromDateTime(SqlTypes.SqlDateTime.MinValue.Value) Then Return Nothing
                Return _DtNaiss
            End Get
            Set(value As DateOnly)
                If Not Object.Equals(_DtNaiss, value) Then
                    ' Both ages depend on the birth date, so they are recomputed between the
                    ' changing and changed notifications; each calculation also raises its own
                    ' notification when its value moves.
                    Me.OnPropertyChanging("DateNaissance", "AgeMois", "AgePremierVelage")
                    _DtNaiss = value
                    CalculAgeLorsEvenement()
                    CalculAgePremierVelage()
                    Me.OnPropertyChanged("DateNaissance", "AgeMois", "AgePremierVelage")
                End If
            End Set
        End Property
        Public Property NomBovin As String
            Get
                Return _Nom
            End Get
            Set(value As String)
                If Not String.Equals(_Nom, value) Then
                    Me.OnPropertyChanging("Nom")
                    _Nom = value
                    Me.OnPropertyChanged("Nom")
                End If
            End Set
        End Property

        Public Property RaceSujet As Race
            Get
                Return _RaceSujet
            End Get
            Set(value As Race)
                If Not Object.Equals(_RaceSujet, value) Then
                    Me.OnPropertyChanging("RaceSujet", "CodeRaceSujet")
                    _RaceSujet = value
                    Me.OnPropertyChanged("RaceSujet", "CodeRaceSujet")
                End If
            End Set
        End Property
        Public Property CodeRaceSujet As String
            Get
                ' An empty string when no breed is set.
                Return If(_RaceSujet Is Nothing, String.Empty, _RaceSujet.CodeRace)
            End Get
            Set(value As String)
                ' The current code is compared with the same empty-string rule as the getter. A
                ' code that Race.RaceExists rejects clears the breed, so after writing an unknown
                ' code the getter returns an empty string, not the value written.
                If Not Object.Equals(If(_RaceSujet Is Nothing, String.Empty, _RaceSujet.CodeRace), value) Then
                    Me.OnPropertyChanging("CodeRaceSujet", "RaceSujet")
                    _RaceSujet = If(Race.RaceExists(value), Race.GetRace(value), Nothing)
                    Me.OnPropertyChanged("CodeRaceSujet", "RaceSujet")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Mere identifier.
        ''' </summary>
        ''' <value>The mere identifier.</value>
        ''' <returns>The number of the mere.</returns>
        Public Property NumeroMere() As IdentifiantBovin
            Get
                Return _Mere
            End Get
            Set(value As IdentifiantBovin)
                If Not IdentifiantBovin.Equals(_Mere, value) Then
                    Me.OnPropertyChanging("NumeroMere", "NumeroMereComplet")
                    _Mere = value
                    Me.OnPropertyChanged("NumeroMere", "NumeroMereComplet")
                End If
            End Set
        End Property
        Public ReadOnly Property NumeroMereComplet As String
            Get
                If _Mere IsNot Nothing Then Return _Mere.ToString
                Return String.Empty
            End Get
        End Property

        Public Property NomMere As String
            Get
                Return _NomMere
            End Get
            Set(value As String)
                If Not String.Equals(_NomMere, value) Then
                    Me.OnPropertyChanging("NomMere")
                    _NomMere = value
                    Me.OnPropertyChanged("NomMere")
                End If
            End Set
        End Property

        Public Property RaceMere As Race
            Get
                Return _RaceMere
            End Get
            Set(value As Race)
                If Not Object.Equals(_RaceMere, value) Then
                    Me.OnPropertyChanging("RaceMere", "CodeRaceMere")
                    _RaceMere = value
                    Me.OnPropertyChanged("RaceMere", "CodeRaceMere")
                End If
            End Set
        End Property
        Public Property CodeRaceMere As String
            Get
                Return If(_RaceMere Is Nothing, String.Empty, _RaceMere.CodeRace)
            End Get
            Set(value As String)
                ' Same rule as CodeRaceSujet, applied to the mother's breed.
                If Not Object.Equals(If(_RaceMere Is Nothing, String.Empty, _RaceMere.CodeRace), value) Then
                    Me.OnPropertyChanging("CodeRaceMere", "RaceMere")
                    _RaceMere = If(Race.RaceExists(value), Race.GetRace(value), Nothing)
                    Me.OnPropertyChanged("CodeRaceMere", "RaceMere")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Pere identifier.
        ''' </summary>
        ''' <value>The pere identifier.</value>
        ''' <returns>The number of the pere.</returns>
        Public Property NumeroPere() As IdentifiantBovin
            Get
                Return _Pere
            End Get
            Set(value As IdentifiantBovin)
                If Not IdentifiantBovin.Equals(_Pere, value) Then
                    Me.OnPropertyChanging("NumeroPere", "NumeroPereComplet")
                    _Pere = value
                    Me.OnPropertyChanged("NumeroPere", "NumeroPereComplet")
                End If
            End Set
        End Property
        Public ReadOnly Property NumeroPereComplet As String
            Get
                If _Pere IsNot Nothing Then Return _Pere.ToString
                Return String.Empty
            End Get
        End Property

        Public Property NomPere As String
            Get
                Return _NomPere
            End Get
            Set(value As String)
                If Not String.Equals(_NomPere, value) Then
                    Me.OnPropertyChanging("NomPere")
                    _NomPere = value
                    Me.OnPropertyChanged("NomPere")
                End If
            End Set
        End Property

        Public Property RacePere As Race
            Get
                Return _RacePere
            End Get
            Set(value As Race)
                If Not Object.Equals(_RacePere, value) Then
                    Me.OnPropertyChanging("RacePere", "CodeRacePere")
                    _RacePere = value
                    Me.OnPropertyChanged("RacePere", "CodeRacePere")
                End If
            End Set
        End Property
        Public Property CodeRacePere As String
            Get
                Return If(_RacePere Is Nothing, String.Empty, _RacePere.CodeRace)
            End Get
            Set(value As String)
                ' Same rule as CodeRaceSujet, applied to the father's breed.
                If Not Object.Equals(If(_RacePere Is Nothing, String.Empty, _RacePere.CodeRace), value) Then
                    Me.OnPropertyChanging("CodeRacePere", "RacePere")
                    _RacePere = If(Race.RaceExists(value), Race.GetRace(value), Nothing)
                    Me.OnPropertyChanged("CodeRacePere", "RacePere")
                End If
            End Set
        End Property

        Public Property NomGrandPereMaternel As String
            Get
                Return _NomGrandPereMaternel
            End Get
            Set(value As String)
                If Not String.Equals(_NomGrandPereMaternel, value) Then
                    Me.OnPropertyChanging("NomGrandPereMaternel")
                    _NomGrandPereMaternel = value
                    Me.OnPropertyChanged("NomGrandPereMaternel")
                End If
            End Set
        End Property

        Public Property DateDerniereIA() As DateOnly
            Get
                Return _DateDerniereIA
            End Get
            Set(value As DateOnly)
                If Not Object.Equals(_DateDerniereIA, value) Then
                    Me.OnPropertyChanging("DateDerniereIA")
                    _DateDerniereIA = value
                    Me.OnPropertyChanged("DateDerniereIA")
                End If
            End Set
        End Property

        Public Property DateDernierVelage() As DateOnly
            Get
                Return _DateDernierVelage
            End Get
            Set(value As DateOnly)
                If Not Object.Equals(_DateDernierVelage, value) Then
                    Me.OnPropertyChanging("DateDernierVelage")
                    _DateDernierVelage = value
                    Me.OnPropertyChanged("DateDernierVelage")
                End If
            End Set
        End Property
        Public Property DatePremierVelage() As DateOnly
            Get
                Return _DatePremierVelage
            End Get
            Set(value As DateOnly)
                If Not Object.Equals(_DatePremierVelage, value) Then
                    Me.OnPropertyChanging("DatePremierVelage", "AgePremierVelage")
                    _DatePremierVelage = value
                    ' AgePremierVelage is derived from this date and the birth date, so it is
                    ' recomputed before the changed notification.
                    CalculAgePremierVelage()
                    Me.OnPropertyChanged("DatePremierVelage", "AgePremierVelage")
                End If
            End Set
        End Property

        Public ReadOnly Property AgeMois() As Integer
            Get
                Return _AgeMois
            End Get
        End Property

        Public ReadOnly Property AgePremierVelage() As Integer
            Get
                Return _AgePremierVelage
            End Get
        End Property
#End Region

#Region "Complétude identité/lait"
        ''' <summary>
        ''' Indique si l'identité du bovin est complète.
        ''' </summary>
        Public ReadOnly Property IdentiteComplete As Boolean
            Get
                ' Identity is complete when birth date, sex and work number are all known; the
                ' birth date is read through DateNaissance, so the SQL minimum date counts as
                ' missing here. EvaluateAlertes raises or clears its identity alert from this
                ' result.
                If DateNaissance = Nothing Then Return False
                If Sexe = Arsoe.Sexe.Inconnu Then Return False
                If String.IsNullOrEmpty(NumeroTravail) Then Return False
                Return True
            End Get
        End Property

        Public ReadOnly Property GenealogieComplete As Boolean
            Get
                ' All three breeds must be set, both parents need an identifier that IsValid
                ' accepts and a name, and the maternal grandfather needs a name; the first missing
                ' item returns False.
                If (RacePere Is Nothing Or RaceMere Is Nothing Or RaceSujet Is Nothing) Then Return False
                If (NumeroMere Is Nothing OrElse Not NumeroMere.IsValid()) Then Return False
                If String.IsNullOrEmpty(NomMere) Then Return False
                If (NumeroPere Is Nothing OrElse Not NumeroPere.IsValid()) Then Return False
                If String.IsNullOrEmpty(NomPere) Then Return False
                If String.IsNullOrEmpty(NomGrandPereMaternel) Then Return False
                Return True
            End Get
        End Property
#End Region

#Region "Perf laitière"
        Public Property TypePerformanceLaitiere As String
            Get
                Return _TypePerfLait
            End Get
            Set(value As String)
                If Not String.Equals(_TypePerfLait, value) Then
                    Me.OnPropertyChanging("TypePerformanceLaitiere", "LibelleTypePerformanceLaitiere", "LibelleCourtTypePerformanceLaitiere")
                    ' A code is kept only if it is non-empty and present in the type dictionary;
                    ' anything else clears code and label, so reading the property back can give
                    ' an empty string after an unknown code was written. The short label is
                    ' notified too because it is derived from the code.
                    Dim dict = TypePerfLaitiereDictionary.NewInstance()
                    _TypePerfLait = value
                    If Not String.IsNullOrEmpty(_TypePerfLait) AndAlso dict.ContainsKey(_TypePerfLait) Then
                        _LibTypePerfLait = dict(_TypePerfLait).LibRef
                    Else
                        _TypePerfLait = String.Empty
                        _LibTypePerfLait = String.Empty
                    End If
                    Me.OnPropertyChanged("TypePerformanceLaitiere", "LibelleTypePerformanceLaitiere", "LibelleCourtTypePerformanceLaitiere")
                End If
            End Set
        End Property

        Public ReadOnly Property LibelleTypePerformanceLaitiere As String
            Get
                Return _LibTypePerfLait
            End Get
        End Property

        Public ReadOnly Property LibelleCourtTypePerformanceLaitiere As String
            Get
                ' "MCM" becomes "MMC", "MLM" becomes M followed by the lactation number (number 2
                ' gives "M2"), "FV" and "MC" are shown as they are, "ML" shows the bare number
                ' only when it is positive, and any other code gives an empty string.
                Select Case TypePerformanceLaitiere
                    Case "MCM" : Return "MMC"
                    Case "MLM" : Return "M{0}".ToFormatInvariant(PerfLaitNumeroLactation)
                    Case "FV", "MC" : Return TypePerformanceLaitiere
                    Case "ML" : If PerfLaitNumeroLactation > 0 Then Return "{0}".ToFormatInvariant(PerfLaitNumeroLactation) Else Return String.Empty
                    Case Else : Return String.Empty
                End Select
            End Get
        End Property

        Public Property PerfLaitNumeroLactation() As Short
            Get
                Return _PerfLaitNumLact
            End Get
            Set(value As Short)
                If Not Object.Equals(_PerfLaitNumLact, value) Then
                    Me.OnPropertyChanging("PerfLaitNumeroLactation")
                    _PerfLaitNumLact = value
                    Me.OnPropertyChanged("PerfLaitNumeroLactation")
                End If
            End Set
        End Property
        Public Property PerfLaitDureeLactation() As Short
            Get
                Return _PerfLaitDureeLact
            End Get
            Set(value As Short)
                If Not Object.Equals(_PerfLaitDureeLact, value) Then
                    Me.OnPropertyChanging("PerfLaitDureeLactation")
                    _PerfLaitDureeLact = value
                    Me.OnPropertyChanged("PerfLaitDureeLactation")
                End If
            End Set
        End Property
        Public Property PerfLaitProduction305Jours() As Integer
            Get
                Return _PerfLaitProd305j
            End Get
            Set(value As Integer)
                If Not Object.Equals(_PerfLaitProd305j, value) Then
                    Me.OnPropertyChanging("PerfLaitProduction305Jours")
                    _PerfLaitProd305j = value
                    Me.OnPropertyChanged("PerfLaitProduction305Jours")
                End If
            End Set
        End Property
        Public Property PerfLaitTB305Jours() As Decimal
            Get
                Return _PerfLaitTB305j
            End Get
            Set(value As Decimal)
                If Not Object.Equals(_PerfLaitTB305j, value) Then
                    Me.OnPropertyChanging("PerfLaitTB305Jours")
                    _PerfLaitTB305j = value
                    Me.OnPropertyChanged("PerfLaitTB305Jours")
                End If
            End Set
        End Property
        Public Property PerfLaitTA305Jours() As Decimal
            Get
                Return _PerfLaitTA305j
            End Get
            Set(value As Decimal)
                If Not Object.Equals(_PerfLaitTA305j, value) Then
                    Me.OnPropertyChanging("PerfLaitTA305Jours")
                    _PerfLaitTA305j = value
                    Me.OnPropertyChanged("PerfLaitTA305Jours")
                End If
            End Set
        End Property
        Public Property PerfLaitDateControle() As DateOnly
            Get
                Return _PerfLaitDtControle
            End Get
            Set(value As DateOnly)
                If Not Object.Equals(_PerfLaitDtControle, value) Then
                    Me.OnPropertyChanging("PerfLaitDateControle")
                    _PerfLaitDtControle = value
                    Me.OnPropertyChanged("PerfLaitDateControle")
                End If
            End Set
        End Property
        Public Property PerfLaitProdMeilleurControle() As Decimal
            Get
                Return _PerfLaitProdMeilleurCtle
            End Get
            Set(value As Decimal)
                If Not Object.Equals(_PerfLaitProdMeilleurCtle, value) Then
                    Me.OnPropertyChanging("PerfLaitProdMeilleurControle")
                    _PerfLaitProdMeilleurCtle = value
                    Me.OnPropertyChanged("PerfLaitProdMeilleurControle")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Best-control data counts as complete only for lactation number 1 with a control date set
        ''' and a non-zero production; a lactation number of 2 with the other two figures filled
        ''' still gives False. EvaluateAlertes uses it for types "MC" and "MCM".
        ''' </summary>
        Public ReadOnly Property MeilleurControleComplet() As Boolean
            Get
                'Contrôle:
                If PerfLaitNumeroLactation <> 1 Then Return False
                If PerfLaitDateControle = New DateOnly Then Return False
                If PerfLaitProdMeilleurControle = 0 Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Best-lactation data needs all five figures non-zero, any 0 meaning missing;
        ''' EvaluateAlertes uses it for types "ML" and "MLM".
        ''' </summary>
        Public ReadOnly Property MeilleureLactationComplet() As Boolean
            Get
                If PerfLaitNumeroLactation = 0 Then Return False
                If PerfLaitDureeLactation = 0 Then Return False
                If PerfLaitProduction305Jours = 0 Then Return False
                If PerfLaitTB305Jours = 0 Then Return False
                If PerfLaitTA305Jours = 0 Then Return False
                Return True
            End Get
        End Property
#End Region

#Region "Calculs sur la lactation en cours"
        ''' <summary>
        ''' True only when a current lactation is found, a last calving date was entered and the two
        ''' calving dates differ; no lactation or no entered date gives False. EvaluateAlertes posts
        ''' its raised-lactation alert from this.
        ''' </summary>
        Friend ReadOnly Property LactEnCoursModifieeParDernierVelage() As Boolean
            Get
                'Vérification que la date de vélage entrée n'est pas plus récente que celle de la lactation normale.
                Dim lEnCours = GetLactationEnCours()
                If lEnCours Is Nothing Then Return False
                If DateDernierVelage = Nothing Then Return False
                If lEnCours.DateVelage <> DateDernierVelage Then Return True
                Return False
            End Get
        End Property
#End Region

#Region "State, dates, users"
        ''' <summary>
        ''' Returns the date on which the item has been created.
        ''' </summary>
        ''' <value>Date of creation.</value>
        ''' <returns>Date of creation.</returns>
        Public ReadOnly Property DateCreation() As DateTime
            Get
                Return _DCRE
            End Get
        End Property
        ''' <summary>
        ''' Returns the name of the user that created the item.
        ''' </summary>
        ''' <value>Name of the user.</value>
        ''' <returns>Name of the user.</returns>
        Public ReadOnly Property UserCreation() As String
            Get
                Return _UCRE
            End Get
        End Property
        ''' <summary>
        ''' Returns the date on which the item has been most recently modified.
        ''' </summary>
        ''' <value>Date of modification.</value>
        ''' <returns>Date of modification.</returns>
        Public ReadOnly Property DateMaj() As DateTime
            Get
                Return _DMAJ
            End Get
        End Property
        ''' <summary>
        ''' Returns the name of the user that most recently modified the item.
        ''' </summary>
        ''' <value>Name of the user.</value>
        ''' <returns>Name of the user.</returns>
        Public ReadOnly Property UserMaj() As String
            Get
                Return _UMAJ
            End Get
        End Property
#End Region

#Region "Alertes"
        Public ReadOnly Property NombreAlertes As Integer
            Get
                ' Reading the count triggers the lazy load, so the first call can query the
                ' database.
                Return (Alertes.Count())
            End Get
        End Property

        Public ReadOnly Property HasAlertes As Boolean
            Get
                Return (NombreAlertes > 0)
            End Get
        End Property

        Public ReadOnly Property Alertes As AlerteBovinPresenteCollection
            Get
                LoadAlertes()
                Return _Alertes
            End Get
        End Property
        Public ReadOnly Property NombreAlertesActives As Integer
            Get
                ' Counts a freshly built collection of alerts not yet lifted, so every call to
                ' this, HasAlertesActives or AlerteIcon builds a new one.
                Return (AlertesActives.Count())
            End Get
        End Property

        Public ReadOnly Property HasAlertesActives As Boolean
            Get
                Return (NombreAlertesActives > 0)
            End Get
        End Property

        Public ReadOnly Property AlertesActives As AlerteBovinPresenteCollection
            Get
                'NOTE: Le ListChanged event handler est supprimé temporairement car la collection suivante est une clone
                'partielle de la collection _Alertes et sera ensuite jetée.
                LoadAlertes()
                RemoveHandler _Alertes.ListChanged, AddressOf HandleSubCollectionsListChanged
                ' Not EstLevee keeps only alerts that are not lifted; the result is a different
                ' collection instance from _Alertes, built on each read.
                Dim res = AlerteBovinPresenteCollection.NewInstance(_Alertes.Where(Function(a) Not a.EstLevee))
                AddHandler _Alertes.ListChanged, AddressOf HandleSubCollectionsListChanged
                Return res
            End Get
        End Property

        <GallaTor.Objets.Core.SortTypeAttribute(GallaTor.Objets.Core.SortType.NumericIncrease, NameOf(NombreAlertes))>
        Public ReadOnly Property AlerteIcon As Drawing.Icon
            Get
                ' The icon reflects only alerts not lifted, while the sort attribute orders by
                ' NombreAlertes, which counts every alert.
                If HasAlertesActives Then Return My.Resources.DangerJaune
                Return My.Resources.IconeVide
            End Get
        End Property
#End Region

#Region "Méthodes"
#Region "Section & validité par rapport au section"
        Public Function EstValideSection(sect As Section) As Boolean
            ' An animal fits a section only when the age, category and sex checks all pass; a
            ' Nothing section never fits.
            If sect Is Nothing Then Return False
            If Not EstValideSectionAge(sect) Then Return False
            If Not EstValideSectionCategorie(sect) Then Return False
            If Not EstValideSectionSexe(sect) Then Return False
            Return True
        End Function
        Public Function EstValideSectionAge(sect As Section) As Boolean
            If sect Is Nothing Then Return False
            ' A bound of 0 means no limit and the limits are inclusive: with AgeMinimum 24 and
            ' AgeMaximum 0, an animal of 20 months fails, one of exactly 24 passes and one of 60
            ' passes.
            If (sect.AgeMinimum <> 0) AndAlso (Me.AgeMois < sect.AgeMinimum) Then Return False
            If (sect.AgeMaximum <> 0) AndAlso (Me.AgeMois > sect.AgeMaximum) Then Return False
            Return True
        End Function
        Public Function EstValideSectionCategorie(sect As Section) As Boolean
            If sect Is Nothing Then Return False
            ' A section whose category covers all categories accepts any code; otherwise the codes
            ' must match exactly. Lactation bounds are applied only when the animal has a non-zero
            ' current rank, so an animal with rank 0 passes any lactation range.
            If Not sect.Categorie.EstToutesCategories AndAlso Me.CodeCategorie <> sect.CodeCategorie Then Return False
            If Me.NumeroLactationEnCours <> 0 Then
                If (sect.NumeroLactationMinimum <> 0) AndAlso (Me.NumeroLactationEnCours < sect.NumeroLactationMinimum) Then Return False
                If (sect.NumeroLactationMaximum <> 0) AndAlso (Me.NumeroLactationEnCours > sect.NumeroLactationMaximum) Then Return False
            End If
            Return True
        End Function
        Public Function EstValideSectionSexe(sect As Section) As Boolean
            If sect Is Nothing Then Return False
            ' A section with unknown sex accepts either sex.
            If sect.Sexe <> Arsoe.Sexe.Inconnu AndAlso Sexe <> sect.Sexe Then Return False
            Return True
        End Function
#End Region

#Region "Gestion des alertes"
        Private Sub SupprimerAlerte(code As Byte)
            ' When several alerts share the code, the loop keeps the ObjectId of the last one, so
            ' only that one is removed; no match leaves the collection untouched.
            ' DeleteOnListRemove is set to True before RemoveAt and stays True afterwards.
            Dim itemGuid As String = String.Empty
            For Each a In Alertes
                If a.CodeAlerte = code Then itemGuid = a.ObjectId
            Next
            If Not String.IsNullOrEmpty(itemGuid) Then
                Dim idx = Alertes.FindObjectIndexByGuid(itemGuid)
                Alertes.DeleteOnListRemove = True
                Alertes.RemoveAt(idx)
            End If
        End Sub
        Private Sub MajAlerte(code As Byte, libelle As String, ParamArray args() As String)
            ' Overload that leaves a lifted alert lifted.
            MajAlerte(code, libelle, False, args)
        End Sub
        Private Sub MajAlerte(code As Byte, libelle As String, oterLevee As Boolean, ParamArray args() As String)
            Dim alrt As AlerteBovinPresente
            Dim isNew = False
            ' An alert with this code in RemovedItems is reused first: it is undeleted and, if
            ' still listed, taken out of the list so it is added back once below. Otherwise an
            ' alert with the code in the list is updated in place, and a new one is created only
            ' when neither exists. The message is always rebuilt from the format and arguments.
            alrt = Alertes.RemovedItems.FirstOrDefault(Function(a) a.CodeAlerte = code)
            If alrt IsNot Nothing Then
                alrt.Undelete()
                Dim idx = Alertes.FindObjectIndexByGuid(alrt.ObjectId)
                If idx <> -1 Then Alertes.RemoveAt(idx)
                isNew = True
            Else
                alrt = Alertes.FirstOrDefault(Function(a) a.CodeAlerte = code)
            End If
            If alrt Is Nothing Then
                ' IdBovin is 0 for an animal not yet saved; DependanceUpdateAfterAdding writes the
                ' real key into CodeBovin before saving the alert.
                alrt = New AlerteBovinPresente() With {.CodeBovin = IdBovin, .CodeAlerte = code, .Libelle = libelle.ToFormatInvariant(args)}
                isNew = True
            Else
                alrt.Libelle = libelle.ToFormatInvariant(args)
                ' oterLevee reopens a lifted alert by clearing its lifted date and user.
                If oterLevee Then
                    alrt.DateLevee = New DateOnly()
                    alrt.UtilisateurLevee = String.Empty
                End If
            End If
            ' Reused and new alerts are added; an alert found in the list is modified where it
            ' stands.
            If isNew Then Alertes.Add(alrt)
        End Sub
        ''' <summary>
        ''' Evaluation des alertes, non sauvegardée en base.
        ''' </summary>
        Public Sub EvaluateAlertes()
            ' Recomputes the alerts managed here from current data, in memory only: each rule
            ' calls MajAlerte to create or refresh its alert, or SupprimerAlerte to drop it, so
            ' two runs on unchanged data leave the same set. Each numeric code identifies one kind
            ' of alert.
            Const CodeAlerteIdentiteNonCharge As Byte = 1                      'Pour chaque participation, vérifier que l’identité du bovin à importer à été chargée (une alerte par bovin non chargé)
            Const CodeAlerteGenealogieIncomplete As Byte = 2                   'Pour chaque participation, vérifier que la filiation du bovin à importer est complète (une alerte par bovin non chargé)

            Const CodeAlerteDetentionInconnue As Byte = 10                     'Pour chaque participation, vérifier que le cheptel de détention actuel du bovin est connue (une alerte par bovin concerné). Si le bovin n’est pas dans la base de données bovine, alors la détention ne peut pas être établie.
            Const CodeAlerteDetentionActuelIncomplet As Byte = 11              'Pour chaque participation, vérifier que les coordonnées minimum du cheptel de détention du bovin sont dans la base de données (nom, CP, commune).
            Const CodeAlerteCategorieNonDeterminable As Byte = 20
            Const CodeAlerteInfoPerfLaitInconnue As Byte = 30
            Const CodeAlerteMeilleurControleMereINComplet As Byte = 31
            Const CodeAlerteMeilleurLactationMereINComplet As Byte = 32
            Const CodeAlerteMeilleurLactationMoyenneMereINComplet As Byte = 33
            Const CodeAlerteNumLactAugmentee As Byte = 34
            Const CodeAlertePerfLaitEnCoursINCompleteGL As Byte = 35
            Const CodeAlertePerfLaitEnCoursInCompleteVL As Byte = 36
            Const CodeAlertePerfLaitEnCoursInCompleteVT As Byte = 37
            Const CodeAlerteMereVeleRecemment As Byte = 40
            Const CodeAlerteBovinVeleRecemment As Byte = 41
            Const CodeAlerteMauvaiseRace As Byte = 50
            Const CodeAlerteHorsCriteresAgeMin As Byte = 51
            Const CodeAlerteHorsCriteresAgeMax As Byte = 52
            Const CodeAlerteHorsCriteresTBMin As Byte = 53
            Const CodeAlerteHorsCriteresTAMin As Byte = 54
            Const CodeAlerteHorsCriteresLaitMin As Byte = 55
            Const CodeAlerteHorsCriteresAgePremierVelageMin As Byte = 56
            Const CodeAlerteHorsCriteresAgePremierVelageMax As Byte = 57
            Const CodeAlerteHorsCriteresLaitMeilleurControleMin As Byte = 58
            ' Reference date for the calving rules below.
            Dim dt = Evenement.DateManifestation

            ' Identity and genealogy alerts follow the two completeness properties directly; their
            ' messages embed NumeroBovin's text.
            If IdentiteComplete Then SupprimerAlerte(CodeAlerteIdentiteNonCharge) Else MajAlerte(CodeAlerteIdentiteNonCharge, "L'identité IPG du bovin {0} n'a pas pu être chargée.", NumeroBovin.ToString())
            If GenealogieComplete Then SupprimerAlerte(CodeAlerteGenealogieIncomplete) Else MajAlerte(CodeAlerteGenealogieIncomplete, "La généalogie du bovin {0} n'est pas complète", NumeroBovin.ToString())

            ' With a valid holder herd, the unknown-holding alert is dropped and the address alert
            ' depends on AdresseChepDetComplete. Without one, the last movement chooses the
            ' wording of the unknown-holding alert (none found, still present with no exit date,
            ' or gone with exit date and cause), and the address alert is dropped since there is
            ' no herd to check.
            If NumeroCheptelDetenteur IsNot Nothing AndAlso NumeroCheptelDetenteur.IsValid Then
                SupprimerAlerte(CodeAlerteDetentionInconnue)
                If AdresseChepDetComplete Then SupprimerAlerte(CodeAlerteDetentionActuelIncomplet) Else MajAlerte(CodeAlerteDetentionActuelIncomplet, "Les coordonnées du cheptel de détention actuel du bovin {0} ({1}) ne sont pas complètes. A minima, il faut renseigner le nom, le code postal et la commune.", NumeroBovin.ToString(), NumeroCheptelDetenteur.ToString())
            Else
                Dim lastMouv = GetDernierMouvement()
                If lastMouv Is Nothing Then
                    MajAlerte(CodeAlerteDetentionInconnue, "Impossible de déterminer le cheptel détenteur du bovin {0}.", NumeroBovin.ToString())
                Else
                    If lastMouv.DateSortie = Nothing Then
                        MajAlerte(CodeAlerteDetentionInconnue, "Le bovin {0} est encore présent dans le cheptel {1} mais cette information n'est pas renseignée au niveau du cheptel détenteur.", NumeroBovin.ToString(), lastMouv.NumeroCheptel.IdentifiantTiersFormatted())
                    Else
                        MajAlerte(CodeAlerteDetentionInconnue, "Le bovin {0} n'est plus présent dans un cheptel. Le dernier cheptel est le {1} (sorti le {2} pour cause '{3}').", NumeroBovin.ToString(), lastMouv.NumeroCheptel.IdentifiantTiersFormatted(), lastMouv.DateSortie.ToShortDateString, lastMouv.CodeCauseSortie)
                    End If
                End If
                SupprimerAlerte(CodeAlerteDetentionActuelIncomplet)
            End If
            ' "IN" is the undetermined category set by the public constructor, so it raises the
            ' category alert; any other code clears it.
            If CodeCategorie <> "IN" Then SupprimerAlerte(CodeAlerteCategorieNonDeterminable) Else MajAlerte(CodeAlerteCategorieNonDeterminable, "Impossible de déterminer la catégorie du bovin {0}.", NumeroBovin.ToString())

            'Evaluation des infos de perfs laitières (dans le cas d'un meilleur contrôle)
            If TypePerformanceLaitiere = "MC" Then
                ' Each performance-type block raises its alert only for its own type and clears it
                ' for any other, so changing the type removes the alert of the previous type.
                If MeilleurControleComplet Then
                    SupprimerAlerte(CodeAlerteInfoPerfLaitInconnue)
                Else
                    MajAlerte(CodeAlerteInfoPerfLaitInconnue, "Les données de meilleur contrôle du bovin {0} sont incomplètes.", NumeroBovin.ToString())
                End If
            Else
                SupprimerAlerte(CodeAlerteInfoPerfLaitInconnue)
            End If

            'Evaluation des infos de perfs laitières (dans le cas d'un meileur contrôle de la mère)
            If TypePerformanceLaitiere = "MCM" Then
                If MeilleurControleComplet Then
                    SupprimerAlerte(CodeAlerteMeilleurControleMereINComplet)
                Else
                    MajAlerte(CodeAlerteMeilleurControleMereINComplet, "Les données de meilleur contrôle de la mère du bovin {0} sont incomplètes.", NumeroBovin.ToString())
                End If
            Else
                SupprimerAlerte(CodeAlerteMeilleurControleMereINComplet)
            End If

            'Evaluation des infos de perfs laitières (dans le cas d'une meilleure lactation de la mère)
            If TypePerformanceLaitiere = "ML" Then
                If MeilleureLactationComplet Then
                    SupprimerAlerte(CodeAlerteMeilleurLactationMereINComplet)
                Else
                    MajAlerte(CodeAlerteMeilleurLactationMereINComplet, "Les données de meilleure lactation de la mère du bovin {0} sont incomplètes.", NumeroBovin.ToString())
                End If
            Else
                SupprimerAlerte(CodeAlerteMeilleurLactationMereINComplet)
            End If
            'Evaluation des infos de perfs laitières (dans le cas d'une meilleure lactation moyenne de la mère)
            If TypePerformanceLaitiere = "MLM" Then
                If MeilleureLactationComplet Then
                    SupprimerAlerte(CodeAlerteMeilleurLactationMoyenneMereINComplet)
                Else
                    MajAlerte(CodeAlerteMeilleurLactationMoyenneMereINComplet, "Les données de meilleure lactation de la mère du bovin {0} sont incomplètes.", NumeroBovin.ToString())
                End If
            Else
                SupprimerAlerte(CodeAlerteMeilleurLactationMoyenneMereINComplet)
            End If
            'Evaluation des infos de perfs laitières (dans le cas d'un numéro de lactation et d'un dernier vêlage pas cohérents)
            If LactEnCoursModifieeParDernierVelage Then
                MajAlerte(CodeAlerteNumLactAugmentee, "Le numéro de lactation en cours a été augmenté de 1 car une date de vélage plus récente est connue.")
            Else
                SupprimerAlerte(CodeAlerteNumLactAugmentee)
            End If
            'Evaluation des infos de perfs laitières (dans le cas où les perfs laitières en cours ne seraient pas présentées pour un bovin de catégoire GL, VL ou VT)
            If TypePerformanceLaitiere = "XX" Then
                ' With type "XX" and one of the three dairy categories, only that category's alert
                ' is raised and the other two cleared; any other category falls through the Select
                ' and leaves these three alerts as they were.
                Select Case CodeCategorie
                    Case "GL"
                        MajAlerte(CodeAlertePerfLaitEnCoursINCompleteGL, "Absence de données de contrôle de performance lait pour le bovin {0}, qui est de catégorie 'GL'.", NumeroBovin.ToString())
                        SupprimerAlerte(CodeAlertePerfLaitEnCoursInCompleteVL)
                        SupprimerAlerte(CodeAlertePerfLaitEnCoursInCompleteVT)
                    Case "VL"
                        SupprimerAlerte(CodeAlertePerfLaitEnCoursINCompleteGL)
                        MajAlerte(CodeAlertePerfLaitEnCoursInCompleteVL, "Absence de données de contrôle de performance lait pour le bovin {0}, qui est de catégorie 'VL'.", NumeroBovin.ToString())
                        SupprimerAlerte(CodeAlertePerfLaitEnCoursInCompleteVT)
                    Case "VT"
                        SupprimerAlerte(CodeAlertePerfLaitEnCoursINCompleteGL)
                        SupprimerAlerte(CodeAlertePerfLaitEnCoursInCompleteVL)
                        MajAlerte(CodeAlertePerfLaitEnCoursInCompleteVT, "Absence de données de contrôle de performance lait pour le bovin {0}, qui est de catégorie 'VT'.", NumeroBovin.ToString())
                End Select
            Else
                'Si les informations sont connues, c'est qu'on a trouvé des données.
                SupprimerAlerte(CodeAlertePerfLaitEnCoursINCompleteGL)
                SupprimerAlerte(CodeAlertePerfLaitEnCoursInCompleteVL)
                SupprimerAlerte(CodeAlertePerfLaitEnCoursInCompleteVT)
            End If

            'Evaluation des infos de véllage
            If Me.DateDerniereIA = Nothing Or Me.RaceMere Is Nothing Then
                SupprimerAlerte(CodeAlerteMereVeleRecemment)
            Else
                ' Expected calving is the last insemination plus the mother's breed gestation
                ' length in days; the alert is raised when that date falls strictly between one
                ' month before and 21 days after the show date, so a date ten days after the show
                ' raises it and one thirty days after clears it.
                Dim vMere = Me.DateDerniereIA.AddDays(Me.RaceMere.DureeGestation)
                If vMere > dt.AddMonths(-1) And vMere < dt.AddDays(21) Then
                    'Evaluateion d'une alerte "La mère risque d'être vèlée"
                    MajAlerte(CodeAlerteMereVeleRecemment, "En tenant compte de la dernière IA, le bovin {0} est susceptible de vêler aux alentours du {1}.", NumeroBovin.ToString(), vMere.ToShortDateString())
                Else
                    SupprimerAlerte(CodeAlerteMereVeleRecemment)
                End If
            End If
            If Me.DateDernierVelage = Nothing Then
                SupprimerAlerte(CodeAlerteBovinVeleRecemment)
            Else
                ' The alert holds while last calving plus two months is still after the show date:
                ' a calving six weeks earlier raises it, one three months earlier clears it, and a
                ' calving dated after the show also raises it.
                Dim v = Me.DateDernierVelage.AddMonths(2)
                If v > dt Then
                    'Le bovin a vêlé récemment
                    MajAlerte(CodeAlerteBovinVeleRecemment, "Le bovin {0} a vêlé récemment ({1}).", NumeroBovin.ToString(), Me.DateDernierVelage.ToShortDateString())
                Else
                    SupprimerAlerte(CodeAlerteBovinVeleRecemment)
                End If
            End If
            'Evaluation des alertes pour hors crtières:
            If Me.Evenement.Criteres Is Nothing OrElse Me.Evenement.NombreCriteres = 0 Then
                'Si il n'y a pas de critères, pas d'alertes à évaluer:
                SupprimerAlerte(CodeAlerteMauvaiseRace)
                SupprimerAlerte(CodeAlerteHorsCriteresAgeMin)
                SupprimerAlerte(CodeAlerteHorsCriteresAgeMax)
                SupprimerAlerte(CodeAlerteHorsCriteresTBMin)
                SupprimerAlerte(CodeAlerteHorsCriteresTAMin)
                SupprimerAlerte(CodeAlerteHorsCriteresLaitMin)
                SupprimerAlerte(CodeAlerteHorsCriteresAgePremierVelageMin)
                SupprimerAlerte(CodeAlerteHorsCriteresAgePremierVelageMax)
                SupprimerAlerte(CodeAlerteHorsCriteresLaitMeilleurControleMin)
                Return
            End If
            'Evaluation des alertes pour hors criètres
            'Détermination du critère à retenir:
            Dim critereConforme As CritereParticipation = Nothing
            'La recherche du critère se fait en trois étapes, par la race, puis par la catégorie, puis par le numéro de lactation
            For Each crt In Me.Evenement.Criteres
                ' A criterion filters on race, category and lactation rank, each filter being
                ' skipped when blank or a wildcard (ToutesRaces, "--", rank 0). The loop never
                ' stops early, so when several criteria fit, the last fitting one in the list is
                ' kept.
                If (Not String.IsNullOrEmpty(crt.CodeRace) And crt.CodeRace <> Race.ToutesRaces.CodeRace) Then
                    If crt.CodeRace <> Me.CodeRaceSujet Then Continue For
                End If
                If (Not String.IsNullOrEmpty(crt.CodeCategorie) And crt.CodeCategorie <> "--") Then
                    If crt.CodeCategorie <> Me.CodeCategorie Then Continue For
                End If
                If crt.NumeroLactation <> 0 Then
                    If crt.NumeroLactation <> Me.NumeroLactationEnCours Then Continue For
                End If
                critereConforme = crt
            Next
            If critereConforme Is Nothing Then
                'Aucun critère trouvé
                MajAlerte(CodeAlerteMauvaiseRace, "La race/catégorie/rang de lactation du bovin {0} n'est pas conforme aux critères de participation retenus.", NumeroBovin.ToString())
                ' With no fitting criterion only the race/category alert is posted and the method
                ' returns, so the age, TB, TA, milk, first-calving and best-control alerts keep
                ' whatever state an earlier evaluation left.
                Return
            Else
                'Un critère a été trouvé, on supprime donc l'alerte:
                SupprimerAlerte(CodeAlerteMauvaiseRace)
                ' Each bound of the chosen criterion is ignored when 0; otherwise its alert is
                ' raised when the animal is outside it and cleared when inside. Comparisons are
                ' strict, so an animal of exactly AgeMinimum months is within range.
                If (critereConforme.AgeMinimum <> 0) Then
                    If (Me.AgeMois < critereConforme.AgeMinimum) Then
                        'L'age minimum n'est pas respecté
                        MajAlerte(CodeAlerteHorsCriteresAgeMin, "L'âge du bovin {0} n'est pas conforme au critère d'âge minimum retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        'L'age minimum est respecté
                        SupprimerAlerte(CodeAlerteHorsCriteresAgeMin)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresAgeMin)
                End If
                If (critereConforme.AgeMaximum <> 0) Then
                    If (Me.AgeMois > critereConforme.AgeMaximum) Then
                        'L'age max n'est pas respecté
                        MajAlerte(CodeAlerteHorsCriteresAgeMax, "L'âge du bovin {0} n'est pas conforme au critère d'âge maximum retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        'L'age max est respecté
                        SupprimerAlerte(CodeAlerteHorsCriteresAgeMax)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresAgeMax)
                End If
                ' TB, TA and milk minimums are compared with the 305-day figures even when those
                ' are 0, so an animal without figures falls below any non-zero minimum.
                If (critereConforme.TBMinimum <> 0) Then
                    If (Me.PerfLaitTB305Jours < critereConforme.TBMinimum) Then
                        MajAlerte(CodeAlerteHorsCriteresTBMin, "Le TB du bovin {0} n'est pas conforme au critère de TB minimum retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        SupprimerAlerte(CodeAlerteHorsCriteresTBMin)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresTBMin)
                End If
                If (critereConforme.TAMinimum <> 0) Then
                    If (Me.PerfLaitTA305Jours < critereConforme.TAMinimum) Then
                        MajAlerte(CodeAlerteHorsCriteresTAMin, "Le TA du bovin {0} n'est pas conforme au critère de TA minimum retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        SupprimerAlerte(CodeAlerteHorsCriteresTAMin)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresTAMin)
                End If
                If (critereConforme.LaitMinimum <> 0) Then
                    If (Me.PerfLaitProduction305Jours < critereConforme.LaitMinimum) Then
                        MajAlerte(CodeAlerteHorsCriteresLaitMin, "Le lait 305j du bovin {0} n'est pas conforme au critère de lait 305j minimum retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        SupprimerAlerte(CodeAlerteHorsCriteresLaitMin)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresLaitMin)
                End If
                ' First-calving and best-control bounds apply only when the animal has a positive
                ' value, so a missing first calving (age 0) or a zero best-control production
                ' never raises these alerts.
                If (critereConforme.AgePremierVelageMinimum <> 0) And Me.AgePremierVelage > 0 Then
                    If (Me.AgePremierVelage < critereConforme.AgePremierVelageMinimum) Then
                        MajAlerte(CodeAlerteHorsCriteresAgePremierVelageMin, "L'âge au 1er vélage du bovin {0} n'est pas conforme au critère d'âge minimum au 1er vélage retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        SupprimerAlerte(CodeAlerteHorsCriteresAgePremierVelageMin)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresAgePremierVelageMin)
                End If
                If (critereConforme.AgePremierVelageMaximum <> 0 And Me.AgePremierVelage > 0) Then
                    If (Me.AgePremierVelage > critereConforme.AgePremierVelageMaximum) Then
                        MajAlerte(CodeAlerteHorsCriteresAgePremierVelageMax, "L'âge au 1er vélage du bovin {0} n'est pas conforme au critère d'âge maximum au 1er vélage retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        SupprimerAlerte(CodeAlerteHorsCriteresAgePremierVelageMax)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresAgePremierVelageMax)
                End If
                If (critereConforme.LaitMeilleurControleMinimum <> 0) And (Me.PerfLaitProdMeilleurControle > 0) Then
                    If (Me.PerfLaitProdMeilleurControle < critereConforme.LaitMeilleurControleMinimum) Then
                        MajAlerte(CodeAlerteHorsCriteresLaitMeilleurControleMin, "La production laitière au meilleur contrôle du bovin {0} n'est pas conforme au critère de production au meilleur contrôle retenus pour la participation.", NumeroBovin.ToString())
                    Else
                        SupprimerAlerte(CodeAlerteHorsCriteresLaitMeilleurControleMin)
                    End If
                Else
                    SupprimerAlerte(CodeAlerteHorsCriteresLaitMeilleurControleMin)
                End If
            End If
        End Sub

        Public Sub NettoyerPerfLaitieres()
            ' Clears through the property setters the figures that do not belong to the selected
            ' type, so each cleared value raises its notification if it was set. "MC" and "MCM"
            ' keep lactation number, control date and best-control production; "ML" and "MLM" keep
            ' number, duration, production, TB and TA; any other type clears all seven.
            Select Case Me.TypePerformanceLaitiere
                Case "MC", "MCM"
                    'pas de meilleure lactation
                    Me.PerfLaitDureeLactation = 0
                    Me.PerfLaitProduction305Jours = 0
                    Me.PerfLaitTB305Jours = 0
                    Me.PerfLaitTA305Jours = 0
                Case "ML", "MLM"
                    'pas de meilleur contrôle
                    Me.PerfLaitDateControle = Nothing
                    Me.PerfLaitProdMeilleurControle = 0
                Case Else
                    Me.PerfLaitNumeroLactation = 0
                    Me.PerfLaitDureeLactation = 0
                    Me.PerfLaitProduction305Jours = 0
                    Me.PerfLaitTB305Jours = 0
                    Me.PerfLaitTA305Jours = 0
                    Me.PerfLaitDateControle = Nothing
                    Me.PerfLaitProdMeilleurControle = 0
            End Select
        End Sub
#End Region
#Region "Lazy load alertes"
        Private Sub LoadAlertes()
            ' Loads alerts on first access only; when LoadAll yields Nothing a new empty
            ' collection is used, so _Alertes is not Nothing once this has run. The ListChanged
            ' subscription turns collection edits into Alertes notifications, and the closing
            ' notification uses the keep-datastate variant rather than the plain one.
            If Not _Loaded_Alertes Then
                Me.OnPropertyChanging(NameOf(Alertes), NameOf(NombreAlertes), NameOf(HasAlertes), NameOf(NombreAlertesActives), NameOf(HasAlertesActives), NameOf(AlertesActives), NameOf(AlerteIcon))
                _Alertes = AlerteBovinPresenteCollection.LoadAll(Me)
                If _Alertes Is Nothing Then _Alertes = AlerteBovinPresenteCollection.NewInstance()
                AddHandler _Alertes.ListChanged, AddressOf HandleSubCollectionsListChanged
                _Loaded_Alertes = True
                Me.OnPropertyChangedWithKeepDatastate(NameOf(Alertes), NameOf(NombreAlertes), NameOf(HasAlertes), NameOf(NombreAlertesActives), NameOf(HasAlertesActives), NameOf(AlertesActives), NameOf(AlerteIcon))
            End If
        End Sub
#End Region

#Region "Calculs age lors de l'évenement"
        Private Sub CalculAgeLorsEvenement()
            Dim newAge As Integer
            ' Age counts calendar months from birth month to show month, ignoring days: born in
            ' month 11 and shown in month 2 three years later gives (2 - 11) + 12 * 3 = 27. A
            ' missing birth date or event gives 0, and notifications fire only when the value
            ' changes.
            If Not (_DtNaiss = Nothing Or _Evenement Is Nothing) Then
                newAge = (_Evenement.DateManifestation.Month - _DtNaiss.Month) + 12 * (_Evenement.DateManifestation.Year - _DtNaiss.Year)
            Else
                newAge = 0
            End If
            If Not Object.Equals(_AgeMois, newAge) Then
                Me.OnPropertyChanging("AgeMois")
                _AgeMois = newAge
                Me.OnPropertyChanged("AgeMois")
            End If
        End Sub
        Private Sub CalculAgePremierVelage()
            ' Same month arithmetic between birth and first calving: born in month 3, first
            ' calving in month 5 two years later gives (5 - 3) + 12 * 2 = 26; either date missing
            ' gives 0.
            Dim newAge As Integer = If(_DtNaiss = Nothing Or _DatePremierVelage = Nothing, 0, (_DatePremierVelage.Month - _DtNaiss.Month) + 12 * (_DatePremierVelage.Year - _DtNaiss.Year))
            If Not Object.Equals(_AgePremierVelage, newAge) Then
                Me.OnPropertyChanging("AgePremierVelage")
                _AgePremierVelage = newAge
                Me.OnPropertyChanged("AgePremierVelage")
            End If
        End Sub
#End Region

#Region "Lactations lors de l'évenement"
        ''' <summary>
        ''' Retourne la lactation en cours à la date de la manifestation.
        ''' </summary>
        ''' <returns>La Lactation en cours à la date de l'évenement Ou Nothing si rien trouvé...</returns>
        ''' <remarks>
        ''' Algorithme:
        ''' - Si une lactation arsoe existe dans la date de vêlage au moment de la manifestation, alors c'est cette lactation qui constitue la lactation en cours.
        ''' - Si une lactation arsoe est trouvée mais que la date de vêlage est ultérieure à la date de la manifestation, alors c'est la lactation précédente qui est la lactation en cours.
        ''' - Si une lactation vosgienne existe dans la date de vêlage au moment de la manifestation, alors c'est cette lactation qui constitue la lactation en cours.
        ''' - Si une lactation vosgienne est trouvée mais que la date de vêlage est ultérieure à la date de la manifestation, alors c'est la lactation précédente qui est la lactation en cours.
        ''' </remarks>
        Public Function GetLactationEnCours() As BaseLactation
            ' LactationCollection records are used when any exist and LactationVosgienneCollection
            ' records only as a fallback, never mixed. Lactations that start after the show date
            ' are dropped and the highest lactation number wins; an invalid identifier or no
            ' remaining lactation gives Nothing.
            If NumeroBovin IsNot Nothing AndAlso NumeroBovin.IsValid Then
                Dim lacts As IEnumerable(Of BaseLactation) = LactationCollection.Load(NumeroBovin)
                If lacts Is Nothing OrElse Not lacts.Any() Then lacts = LactationVosgienneCollection.Load(NumeroBovin)
                If lacts IsNot Nothing AndAlso lacts.Any() Then lacts = lacts.Where(Function(l) (l.DateVelage <= Evenement.DateManifestation))
                If lacts IsNot Nothing AndAlso lacts.Any() Then
                    Return lacts.OrderByDescending(Function(l) (l.NumLactation)).ElementAtOrDefault(0)
                End If
            End If
            Return Nothing
        End Function
        Public Function GetMeilleureLactation() As BaseLactation
            ' Same source choice and date filter as GetLactationEnCours but ranked by Ref305Lait,
            ' so the best 305-day milk reference before the show is returned; on equal values the
            ' first in loaded order wins because OrderByDescending keeps input order for ties.
            If Not NumeroBovin Is Nothing AndAlso NumeroBovin.IsValid Then
                Dim lacts As IEnumerable(Of BaseLactation) = LactationCollection.Load(NumeroBovin)
                If lacts Is Nothing OrElse Not lacts.Any() Then lacts = LactationVosgienneCollection.Load(NumeroBovin)
                If lacts IsNot Nothing AndAlso lacts.Any() Then lacts = lacts.Where(Function(l) (l.DateVelage <= Evenement.DateManifestation))
                If lacts IsNot Nothing AndAlso lacts.Any() Then
                    Return lacts.OrderByDescending(Function(l) (l.Ref305Lait)).ElementAtOrDefault(0)
                End If
            End If
            Return Nothing
        End Function
#End Region

#Region "Meilleur contrôle du bovin à la date de l'évènement"
        Public Function GetMeilleurControle() As ObservationLaitiere
            If Not NumeroBovin Is Nothing AndAlso NumeroBovin.IsValid Then
                ' Controls dated after the show are dropped and the one with the highest Lait is
                ' returned, or Nothing when none remain or the identifier is not valid.
                Dim cont As IEnumerable(Of ObservationLaitiere) = ObservationLaitiereCollection.Load(NumeroBovin, 1)
                If cont IsNot Nothing AndAlso cont.Any() Then cont = cont.Where(Function(o) (o.DateControle <= Evenement.DateManifestation))
                If cont IsNot Nothing AndAlso cont.Any() Then
                    Return cont.OrderByDescending(Function(o) (o.Lait)).ElementAtOrDefault(0)
                End If
            End If
            Return Nothing
        End Function
        Public Function GetMeilleureLactationMere() As BaseLactation
            ' Same logic as GetMeilleureLactation applied to the mother's identifier; a missing or
            ' invalid mother identifier gives Nothing.
            If Not NumeroMere Is Nothing AndAlso NumeroMere.IsValid Then
                Dim lacts As IEnumerable(Of BaseLactation) = LactationCollection.Load(NumeroMere)
                If lacts Is Nothing OrElse Not lacts.Any() Then lacts = LactationVosgienneCollection.Load(NumeroMere)
                If lacts IsNot Nothing AndAlso lacts.Any() Then lacts = lacts.Where(Function(l) (l.DateVelage <= Evenement.DateManifestation))
                If lacts IsNot Nothing AndAlso lacts.Any() Then
                    Return lacts.OrderByDescending(Function(l) (l.Ref305Lait)).ElementAtOrDefault(0)
                End If
            End If
            Return Nothing
        End Function
        Public Function GetMeilleurControleMere() As ObservationLaitiere
            ' Same logic as GetMeilleurControle applied to the mother's identifier.
            If Not NumeroMere Is Nothing AndAlso NumeroMere.IsValid Then
                Dim cont As IEnumerable(Of ObservationLaitiere) = ObservationLaitiereCollection.Load(NumeroMere, 1)
                If cont IsNot Nothing AndAlso cont.Any() Then cont = cont.Where(Function(o) (o.DateControle <= Evenement.DateManifestation))
                If cont IsNot Nothing AndAlso cont.Any() Then
                    Return cont.OrderByDescending(Function(o) (o.Lait)).ElementAtOrDefault(0)
                End If
            End If
            Return Nothing
        End Function
#End Region

#Region "Cheptel de détention à la date de l'évènement"
        ''' <summary>
        ''' Retourne le dernier mouvement du bovin
        ''' </summary>
        Public Function GetDernierMouvement() As BaseMouvement
            If Not NumeroBovin Is Nothing AndAlso NumeroBovin.IsValid Then
                Dim bL As Bovin = Nothing
                Dim mL As BovinVosgienne = Nothing
                Dim movB As BaseMouvement = Nothing
                Dim movM As BaseMouvement = Nothing
                ' Both movement sources are queried; when both have a current movement, the one
                ' with the later entry date wins and on equal dates the first source is preferred.
                ' Nothing comes back when neither has a current movement or the identifier is not
                ' valid.
                bL = Arsoe.Bovin.Load(NumeroBovin)
                If bL IsNot Nothing Then movB = bL.MouvementCourant
                mL = Arsoe.BovinVosgienne.Load(NumeroBovin)
                If mL IsNot Nothing Then movM = mL.MouvementCourant
                If movB Is Nothing And movM Is Nothing Then
                    Return Nothing
                ElseIf movB IsNot Nothing And movM Is Nothing Then
                    Return movB
                ElseIf movB Is Nothing And movM IsNot Nothing Then
                    Return movM
                ElseIf movB.DateEntree > movM.DateEntree Then
                    Return movB
                ElseIf movM.DateEntree > movB.DateEntree Then
                    Return movM
                Else
                    Return movB
                End If
            End If
            Return Nothing
        End Function
#End Region

#Region "Mise à jour des informations générique"
        ''' <summary>
        ''' Modifie la section associée au bovin.
        ''' </summary>
        Public Sub IntegerSection(sect As Section)
            ' Ignores Nothing and a section with the same IdSection, so reassigning the current
            ' section raises no notification; clearing goes through RetirerSection.
            If (sect IsNot Nothing) Then
                If (_Section Is Nothing) OrElse (_Section.IdSection <> sect.IdSection) Then
                    MajSection(sect)
                End If
            End If
        End Sub

        Public Sub RetirerSection(razNumOrdre As Boolean)
            ' Does nothing when no section is set, so the order number is kept even with
            ' razNumOrdre True; otherwise the section is cleared and the order number optionally
            ' reset through NumeroOrdre so the change is notified.
            If _Section IsNot Nothing Then
                MajSection(Nothing)
                If razNumOrdre Then
                    NumeroOrdre = String.Empty
                End If
            End If
        End Sub

        Private Sub MajSection(sect As Section)
            ' Single place where the section changes after loading; CodeSection and LibelleSection
            ' are notified because they are derived from _Section.
            Me.OnPropertyChanging(NameOf(CodeSection), NameOf(LibelleSection))
            _Section = sect
            Me.OnPropertyChanged(NameOf(CodeSection), NameOf(LibelleSection))
        End Sub
#End Region

#Region "Handle Sub-Collections DataChanged"
        Private Sub HandleSubCollectionsListChanged(sender As Object, e As ListChangedEventArgs)
            ' Turns any change in the alert collection into an Alertes change on the animal; when
            ' GetElementIsProcessingMajSync flags the event, the keep-datastate variant is used
            ' instead of the plain notification. Events from other senders are ignored.
            Dim isMaj = GallaTor.Objets.Core.UpdatableDataEntity.GetElementIsProcessingMajSync(e)
            If sender Is _Alertes Then
                'Alertes
                If isMaj Then
                    Me.OnPropertyChangedWithKeepDatastate(NameOf(Alertes))
                Else
                    Me.OnPropertyChanged(NameOf(Alertes))
                End If
            End If
        End Sub
#End Region
#End Region

#Region "Shared methodes"
        ''' <summary>
        ''' Reads the data from database for a given Id.
        ''' </summary>
        ''' <param name="idBovin">Id of the object to search for.</param>
        ''' <returns>Datarow that corresponds to the object in database, or nothing if not found.</returns>
        Private Shared Function ReadData(idBovin As Integer) As DataRow
            ' Single-row read by primary key through a stored procedure; ReloadDataRow uses it as
            ' well.
            Return Data.NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_get_MANELV_BOVINS_Id",
                                                      New Microsoft.Data.SqlClient.SqlParameter("@IdBovin", idBovin))
        End Function

        ''' <summary>
        ''' Load a BovinPresente based on its Id.
        ''' </summary>
        ''' <param name="idBovin">Id of the BovinPresente in the database.</param>
        ''' <returns>Fully loaded BovinPresente, or nothing if no BovinPresente with the given Id was found.</returns>
        Public Shared Function Load(idBovin As Integer) As BovinPresente
            ' A found row is wrapped in a new entity; without a row the result is Nothing.
            Dim dRow = ReadData(idBovin)
            If dRow IsNot Nothing Then Return New BovinPresente(dRow, 1)
            Return Nothing
        End Function
        Public Shared Function Load(bovin As IdentifiantBovin, evt As Evenement) As BovinPresente
            ' Finds the animal within one event by country code, national number and event key;
            ' both arguments are checked first because their members feed the parameters.
            ArgumentNullException.ThrowIfNull(bovin, "bovin")
            ArgumentNullException.ThrowIfNull(evt, "evt")
            Dim dRow = Data.NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "ede.sp_get_MANELV_BOVINS_NumBovinEvent",
                                                          New Microsoft.Data.SqlClient.SqlParameter("@CpBovin", bovin.CodePays),
                                                          New Microsoft.Data.SqlClient.SqlParameter("@Bovin", bovin.NumeroNational),
                                                          New Microsoft.Data.SqlClient.SqlParameter("@CdEvenement", evt.IdEvenement))
            If dRow IsNot Nothing Then Return New BovinPresente(dRow, 1)
            Return Nothing
        End Function

        ''' <summary>
        ''' Retourne le nombre de présents liés à un groupe donné
        ''' </summary>
        Public Shared Function GetCount(grp As Groupe) As Integer
            ArgumentNullException.ThrowIfNull(grp, "grp")
            ' Counts the animals of a group with a scalar stored procedure; a Nothing result gives
            ' 0.
            Dim obj = Data.NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.StoredProcedure, "ede.sp_getCount_MANELV_BOVINS_Groupe",
                                                              New Microsoft.Data.SqlClient.SqlParameter("@CdGroupe", grp.IdGroupe))
            If obj IsNot Nothing Then Return CInt(obj)
            Return 0
        End Function

        ''' <summary>
        ''' Retourne le nombre de présents liés à une section donnée
        ''' </summary>
        Public Shared Function GetCount(sect As Section) As Integer
            ArgumentNullException.ThrowIfNull(sect, "sect")
            ' Same count for a section; a Nothing result gives 0.
            Dim obj = Data.NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.StoredProcedure, "ede.sp_getCount_MANELV_BOVINS_Section",
                                                              New Microsoft.Data.SqlClient.SqlParameter("@CdSection", sect.IdSection))
            If obj IsNot Nothing Then Return CInt(obj)
            Return 0
        End Function
#End Region

    End Class

End Namespace
