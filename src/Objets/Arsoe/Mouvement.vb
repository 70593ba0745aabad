Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Extensions
Imports GallaTor.TimeDateHelpers

Namespace Objets.Arsoe

    ''' <summary>Numéro de cheptel (huit caractères : département, commune, rang).</summary>
    <Serializable()>
    Public NotInheritable Class IdentifiantCheptel
        Implements ISerializable

        ''' <summary>
        ''' Nothing becomes empty; the number is trimmed and upper-cased but not validated.
        ''' </summary>
        Public Sub New(numero As String)
            Me.Numero = If(numero, String.Empty).Trim().ToUpperInvariant()
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            Me.New(info.GetString("Numero"))
        End Sub

        Public ReadOnly Property Numero As String

        Public Function IsValid() As Boolean
            ' Valid means exactly eight ASCII letters or digits.
            Return Numero.Length = 8 AndAlso Numero.All(AddressOf Char.IsAsciiLetterOrDigit)
        End Function

        ''' <summary>"67 123 456" for a valid number, else the number as it is.</summary>
        Public Function IdentifiantTiersFormatted() As String
            If Not IsValid() Then Return Numero
            ' Groups as 2, 3 and 3, e.g. "67123456" gives "67 123 456"; an invalid number is
            ' returned unchanged.
            Return "{0} {1} {2}".ToFormatInvariant(Numero.Substring(0, 2), Numero.Substring(2, 3), Numero.Substring(5))
        End Function

        Public Overrides Function ToString() As String
            Return Numero
        End Function

        Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("Numero", Numero)
        End Sub

    End Class

    ''' <summary>Coordonnées d'un cheptel.</summary>
    Public NotInheritable Class AdresseCheptel
        Friend Sub New(dRow As DataRow)
            ' All five columns must exist in the row; a null reads as an empty string because
            ' DBNull converts to empty text.
            Destinataire1 = dRow("Destinataire1").ToString().Trim()
            AdresseVoie = dRow("AdresseVoie").ToString().Trim()
            DistributionSpeciale = dRow("DistributionSpeciale").ToString().Trim()
            CodePostal = dRow("CodePostal").ToString().Trim()
            Commune = dRow("Commune").ToString().Trim()
        End Sub

        Public ReadOnly Property Destinataire1 As String
        Public ReadOnly Property AdresseVoie As String
        Public ReadOnly Property DistributionSpeciale As String
        Public ReadOnly Property CodePostal As String
        Public ReadOnly Property Commune As String
    End Class

    ''' <summary>
    ''' A stay of the animal in a herd: entry, exit (the default date while it is there), cause of
    ''' exit, and the herd with its coordinates.
    ''' </summary>
    Public Class BaseMouvement
        Friend Sub New(dRow As DataRow)
            ' A null Cheptel still yields an IdentifiantCheptel, with an empty number that fails
            ' IsValid.
            NumeroCheptel = New IdentifiantCheptel(dRow("Cheptel").ToString())
            DateEntree = DateOnlyHelper.FromDB(dRow, "DtEntree")
            DateSortie = DateOnlyHelper.FromDB(dRow, "DtSortie")
            CodeCauseSortie = dRow("CauseSortie").ToString().Trim()
            ' Coordinates are built only when Destinataire1 is present; otherwise
            ' CoordonneesCheptel stays Nothing.
            If Not dRow.IsNull("Destinataire1") Then CoordonneesCheptel = New AdresseCheptel(dRow)
        End Sub

        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Public ReadOnly Property DateEntree As DateOnly
        Public ReadOnly Property DateSortie As DateOnly
        Public ReadOnly Property CodeCauseSortie As String
        Public ReadOnly Property CoordonneesCheptel As AdresseCheptel

        ''' <summary>The latest movement of the animal in a register (A: general, V: Vosgienne).</summary>
        Friend Shared Function LoadCourant(numero As IdentifiantBovin, registre As String) As BaseMouvement
            ' Takes the first row the procedure returns and gives Nothing when there is none.
            Dim dRow = ArsoeData.ReadRow("ede.sp_get_ARSOE_MOUVEMENT_Courant", numero, New SqlParameter("@Registre", registre))
            Return If(dRow Is Nothing, Nothing, New BaseMouvement(dRow))
        End Function
    End Class

End Namespace
