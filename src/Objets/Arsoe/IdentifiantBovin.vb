Imports System.Runtime.Serialization
Imports GallaTor.Extensions

Namespace Objets.Arsoe

    Public Enum Sexe
        Inconnu = 0
        Mâle = 1
        Femelle = 2
    End Enum

    Public Enum TypeProduction
        Inconnu = 0
        Lait = 1
        Viande = 2
        Mixte = 3
    End Enum

    ''' <summary>
    ''' Identifiant national d'un bovin : le code pays (deux lettres) et le numéro national (dix
    ''' chiffres au plus douze).
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class IdentifiantBovin
        Implements ISerializable

        ''' <summary>
        ''' Nothing becomes empty; the code is trimmed and upper-cased, the number only trimmed,
        ''' e.g. (" fr", "6712345678 ") gives "FR" and "6712345678". No validation happens here;
        ''' callers use IsValid.
        ''' </summary>
        Public Sub New(codePays As String, numeroNational As String)
            Me.CodePays = If(codePays, String.Empty).Trim().ToUpperInvariant()
            Me.NumeroNational = If(numeroNational, String.Empty).Trim()
        End Sub

        ''' <summary>
        ''' Deserialization goes through the public constructor, so restored values are normalized
        ''' the same way.
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            Me.New(info.GetString("CodePays"), info.GetString("NumeroNational"))
        End Sub

        Public ReadOnly Property CodePays As String
        Public ReadOnly Property NumeroNational As String

        Public Function IsValid() As Boolean
            ' Valid means exactly two ASCII letters and 8 to 12 ASCII digits, e.g. "FR" with
            ' "6712345678" passes; "F1" or a number containing a space fails.
            Return CodePays.Length = 2 AndAlso CodePays.All(AddressOf Char.IsAsciiLetter) AndAlso
                   NumeroNational.Length >= 8 AndAlso NumeroNational.Length <= 12 AndAlso NumeroNational.All(AddressOf Char.IsAsciiDigit)
        End Function

        Public Function IsEmpty() As Boolean
            Return CodePays.Length = 0 AndAlso NumeroNational.Length = 0
        End Function

        ''' <summary>"FR 67 1234 5678" for a ten-digit number, else the code and the number.</summary>
        Public ReadOnly Property IdentifiantBovinFormatted As String
            Get
                ' Ten digits group as 2, 4 and 4, e.g. "6712345678" gives "FR 67 1234 5678"; other
                ' lengths are shown unsplit.
                If NumeroNational.Length = 10 Then
                    Return "{0} {1} {2} {3}".ToFormatInvariant(CodePays, NumeroNational.Substring(0, 2), NumeroNational.Substring(2, 4), NumeroNational.Substring(6))
                End If
                Return CodePays & " " & NumeroNational
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Code and number are joined with no space, e.g. "FR6712345678", the same form the
            ' example program takes as input.
            Return CodePays & NumeroNational
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, IdentifiantBovin)
            ' Equal identifiers compare both normalized parts ordinally; hashing ToString stays
            ' consistent with this, since equal parts give equal strings.
            Return other IsNot Nothing AndAlso other.CodePays = CodePays AndAlso other.NumeroNational = NumeroNational
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ToString().GetHashCode()
        End Function

        Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("CodePays", CodePays)
            info.AddValue("NumeroNational", NumeroNational)
        End Sub

    End Class

End Namespace
