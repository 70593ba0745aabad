Imports GallaTor.Objets.Editions
Imports Lordaren.Elevage.Objets.ManifElevage

Namespace Editions.GroupeDocuments

    ''' <summary>The documents of a show sign, each written for the presented animals it accepts.</summary>
    Public Class GrpBaseManifElevageBovin
        Inherits DocumentsGroup(Of BovinPresente)

        Public Sub New(ParamArray documents() As BaseOfficeInteropDocument(Of BovinPresente))
            MyBase.New(documents)
        End Sub

    End Class

End Namespace
