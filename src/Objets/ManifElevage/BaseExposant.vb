Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.Arsoe

Namespace Objets.ManifElevage

    ''' <summary>
    ''' The exhibitor of a presented animal: the herd that holds it and that herd's coordinates.
    ''' Nom, CodePostal and Commune are the holder herd's, never Nothing.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BaseExposant
        Inherits NewEdeUpdatableDataEntity

        ' No initializers: the deserialization constructor of the base fills these first.
        Private _NumeroCheptelDetenteur As IdentifiantCheptel
        ''' <summary>
        ''' The five strings may hold Nothing: a new exhibitor starts with Nothing, and a setter can
        ''' store Nothing. Each getter below turns Nothing into an empty string, and serialization
        ''' writes the raw field.
        ''' </summary>
        Private _NomCheptelDetenteur, _Adr1CheptelDetenteur, _Adr2CheptelDetenteur, _CodePostalCheptelDetenteur, _VilleCheptelDetenteur As String

        ''' <summary>
        ''' Used by subclasses to build a new exhibitor in code. No field is set here, so every
        ''' holder string reads back as empty and NumeroCheptelDetenteur reads back as Nothing.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Only forwards the row and its position to the base. This constructor reads no column
        ''' itself.
        ''' </summary>
        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Only forwards to the base. Together with InternalDeserializeOwnedData below, this
        ''' rebuilds the holder fields from a stream.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Only CheptelDetenteur is tested for NULL. It becomes Nothing, or an IdentifiantCheptel
        ''' built from its text. The other five columns go through ToString, so a NULL there is
        ''' stored as an empty string. A missing column makes the DataRow indexer throw.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)
            _NumeroCheptelDetenteur = If(dRow.IsNull("CheptelDetenteur"), Nothing, New IdentifiantCheptel(dRow("CheptelDetenteur").ToString()))
            _NomCheptelDetenteur = dRow("NomCheptelDetenteur").ToString()
            _Adr1CheptelDetenteur = dRow("Adr1CheptelDetenteur").ToString()
            _Adr2CheptelDetenteur = dRow("Adr2CheptelDetenteur").ToString()
            _CodePostalCheptelDetenteur = dRow("CodePostalCheptelDetenteur").ToString()
            _VilleCheptelDetenteur = dRow("VilleCheptelDetenteur").ToString()
        End Sub

        ''' <summary>
        ''' The base data is written first, then the holder fields in a fixed order.
        ''' InternalDeserializeOwnedData must read them back in exactly this order, or every later
        ''' field is shifted.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            ' The identifier can be Nothing, so it goes through WriteObject. It is read back by
            ' ReadObject and a cast. The strings use the optimized string form.
            writer.WriteObject(_NumeroCheptelDetenteur)
            writer.WriteOptimized(_NomCheptelDetenteur)
            writer.WriteOptimized(_Adr1CheptelDetenteur)
            writer.WriteOptimized(_Adr2CheptelDetenteur)
            writer.WriteOptimized(_CodePostalCheptelDetenteur)
            writer.WriteOptimized(_VilleCheptelDetenteur)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            ' The reads mirror InternalSerializeOwnedData one for one. Adding a field means adding
            ' it at the same place in both methods.
            _NumeroCheptelDetenteur = CType(reader.ReadObject(), IdentifiantCheptel)
            _NomCheptelDetenteur = reader.ReadOptimizedString()
            _Adr1CheptelDetenteur = reader.ReadOptimizedString()
            _Adr2CheptelDetenteur = reader.ReadOptimizedString()
            _CodePostalCheptelDetenteur = reader.ReadOptimizedString()
            _VilleCheptelDetenteur = reader.ReadOptimizedString()
        End Sub

        ''' <summary>The holder fields as parameters of the save functions.</summary>
        Protected Function ParametresExposant() As IEnumerable(Of SqlParameter)
            ' A missing herd identifier is sent as DBNull; otherwise its Numero is sent. The five
            ' strings are read through the properties, so a Nothing field is sent as an empty
            ' string, never NULL. For example, an exhibitor with no second address line sends
            ' @Adr2CheptelDetenteur = "".
            Return {New SqlParameter("@CheptelDetenteur", If(_NumeroCheptelDetenteur Is Nothing, CObj(DBNull.Value), _NumeroCheptelDetenteur.Numero)),
                    New SqlParameter("@NomCheptelDetenteur", NomCheptelDetenteur),
                    New SqlParameter("@Adr1CheptelDetenteur", Adr1CheptelDetenteur),
                    New SqlParameter("@Adr2CheptelDetenteur", Adr2CheptelDetenteur),
                    New SqlParameter("@CodePostalCheptelDetenteur", CodePostalCheptelDetenteur),
                    New SqlParameter("@VilleCheptelDetenteur", VilleCheptelDetenteur)}
        End Function

        Public Property NumeroCheptelDetenteur As IdentifiantCheptel
            Get
                Return _NumeroCheptelDetenteur
            End Get
            Set(value As IdentifiantCheptel)
                ' Object.Equals accepts Nothing on either side. Assigning an equal value raises
                ' neither notification and leaves the field as it is.
                If Not Object.Equals(_NumeroCheptelDetenteur, value) Then
                    Me.OnPropertyChanging(NameOf(NumeroCheptelDetenteur))
                    _NumeroCheptelDetenteur = value
                    Me.OnPropertyChanged(NameOf(NumeroCheptelDetenteur))
                End If
            End Set
        End Property

        Public Property NomCheptelDetenteur As String
            Get
                Return If(_NomCheptelDetenteur, String.Empty)
            End Get
            Set(value As String)
                ' Shared String.Equals compares ordinally and is case-sensitive. Nothing and ""
                ' count as different, so setting "" on a Nothing field raises both notifications
                ' even though the getter returns "" before and after.
                If Not String.Equals(_NomCheptelDetenteur, value) Then
                    ' Nom only returns this property, so it is notified along with it.
                    Me.OnPropertyChanging(NameOf(NomCheptelDetenteur), NameOf(Nom))
                    _NomCheptelDetenteur = value
                    Me.OnPropertyChanged(NameOf(NomCheptelDetenteur), NameOf(Nom))
                End If
            End Set
        End Property

        Public Property Adr1CheptelDetenteur As String
            Get
                Return If(_Adr1CheptelDetenteur, String.Empty)
            End Get
            Set(value As String)
                If Not String.Equals(_Adr1CheptelDetenteur, value) Then
                    Me.OnPropertyChanging(NameOf(Adr1CheptelDetenteur))
                    _Adr1CheptelDetenteur = value
                    Me.OnPropertyChanged(NameOf(Adr1CheptelDetenteur))
                End If
            End Set
        End Property

        Public Property Adr2CheptelDetenteur As String
            Get
                Return If(_Adr2CheptelDetenteur, String.Empty)
            End Get
            Set(value As String)
                If Not String.Equals(_Adr2CheptelDetenteur, value) Then
                    Me.OnPropertyChanging(NameOf(Adr2CheptelDetenteur))
                    _Adr2CheptelDetenteur = value
                    Me.OnPropertyChanged(NameOf(Adr2CheptelDetenteur))
                End If
            End Set
        End Property

        Public Property CodePostalCheptelDetenteur As String
            Get
                Return If(_CodePostalCheptelDetenteur, String.Empty)
            End Get
            Set(value As String)
                If Not String.Equals(_CodePostalCheptelDetenteur, value) Then
                    ' CodePostal and CodePostalCommuneComplet are both derived from this field, so
                    ' they are notified with it.
                    Me.OnPropertyChanging(NameOf(CodePostalCheptelDetenteur), NameOf(CodePostal), NameOf(CodePostalCommuneComplet))
                    _CodePostalCheptelDetenteur = value
                    Me.OnPropertyChanged(NameOf(CodePostalCheptelDetenteur), NameOf(CodePostal), NameOf(CodePostalCommuneComplet))
                End If
            End Set
        End Property

        Public Property VilleCheptelDetenteur As String
            Get
                Return If(_VilleCheptelDetenteur, String.Empty)
            End Get
            Set(value As String)
                If Not String.Equals(_VilleCheptelDetenteur, value) Then
                    ' Commune and CodePostalCommuneComplet both read this field, so they change
                    ' with it.
                    Me.OnPropertyChanging(NameOf(VilleCheptelDetenteur), NameOf(Commune), NameOf(CodePostalCommuneComplet))
                    _VilleCheptelDetenteur = value
                    Me.OnPropertyChanged(NameOf(VilleCheptelDetenteur), NameOf(Commune), NameOf(CodePostalCommuneComplet))
                End If
            End Set
        End Property

        ''' <summary>A minimum address: the herd's name, postal code and commune.</summary>
        Public ReadOnly Property AdresseChepDetComplete As Boolean
            Get
                ' The check uses the getters, so Nothing counts as empty, and trimming makes a
                ' value of spaces count as empty too. Neither address line is checked. For
                ' example, name "FERME", postal code "  " and commune "X" give False.
                Return NomCheptelDetenteur.Trim().Length > 0 AndAlso CodePostalCheptelDetenteur.Trim().Length > 0 AndAlso VilleCheptelDetenteur.Trim().Length > 0
            End Get
        End Property

        Public ReadOnly Property Nom As String
            Get
                Return NomCheptelDetenteur
            End Get
        End Property

        Public ReadOnly Property CodePostal As String
            Get
                Return CodePostalCheptelDetenteur
            End Get
        End Property

        Public ReadOnly Property Commune As String
            Get
                Return VilleCheptelDetenteur
            End Get
        End Property

        ''' <summary>For example "67000 STRASBOURG".</summary>
        Public ReadOnly Property CodePostalCommuneComplet As String
            Get
                ' Trimming removes the separator when one part is empty. For example, postal code
                ' "" and commune "STRASBOURG" give "STRASBOURG"; both parts empty give "". Spaces
                ' inside a part are kept.
                Return String.Concat(CodePostal, " ", Commune).Trim()
            End Get
        End Property

    End Class

End Namespace
