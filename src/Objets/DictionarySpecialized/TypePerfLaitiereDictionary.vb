' Serializable lookup dictionary kept as one shared instance. The private constructor passes the
' fixed code "MAETPL" to the base, and NewInstance creates that instance on its first call and
' returns it on every later call.
#Region " Imports "

Imports System.Runtime.Serialization

Imports Lordaren.Elevage.Objets.DictionarySpecialized

#End Region

Namespace Objets.DictionarySpecialized

    ''' <summary>
    ''' La liste des types de performance laitière
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class TypePerfLaitiereDictionary
        Inherits BaseEdeDiversDictionary

#Region " Constructeur(s) "

        Private Sub New()
            MyBase.New("MAETPL")
        End Sub

        ''' <summary>
        ''' Deserialization builds a separate object through the base, and that object is not stored
        ''' in the shared instance field.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Nouveau dictionnaire
        ''' </summary>
        Public Overloads Shared Function NewInstance() As TypePerfLaitiereDictionary
            ' The lock makes the null check and the creation one step, so concurrent first calls
            ' still get the same instance.
            SyncLock _Mylock
                If (_Instance Is Nothing) Then
                    _Instance = New TypePerfLaitiereDictionary()
                End If
                Return _Instance
            End SyncLock
        End Function

#End Region

#Region " Champ statics "

        Private Shared _Instance As TypePerfLaitiereDictionary
        Private Shared ReadOnly _Mylock As New Object

#End Region

        <System.Security.SecurityCritical>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

    End Class

End Namespace
