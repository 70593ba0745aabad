Imports System.Runtime.Serialization
Imports Lordaren.Elevage.Objets.References

Namespace Objets.DictionarySpecialized

    ''' <summary>The rows of one reference code, keyed by their value.</summary>
    <Serializable()>
    Public MustInherit Class BaseEdeDiversDictionary
        Inherits Dictionary(Of String, RefEdeDivers)

        ''' <summary>
        ''' Keys are ValRef; when Load returns Nothing the dictionary stays empty, and a duplicate
        ''' ValRef raises ArgumentException from Add.
        ''' </summary>
        Protected Sub New(codeRef As String)
            Dim refs = RefEdeDiversCollection.Load(codeRef, Nothing)
            If refs Is Nothing Then Return
            For Each ref In refs
                Add(ref.ValRef, ref)
            Next
        End Sub

        ''' <summary>
        ''' Lets the base Dictionary restore its entries when deserialized.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
