Imports System.Drawing
Imports Lordaren.Elevage.Editions.Documents.ManifElevage
Imports Lordaren.Elevage.Editions.GroupeDocuments

Namespace Editions.Publipostages

    ''' <summary>A sign publipostage described by its picture, paper, print type, breeds and categories.</summary>
    Public MustInherit Class PanneauBovinModelePublipostage
        Inherits PanneauBovinBasePublipostage

        ''' <summary>
        ''' These two texts are what RacesPossibles and CategoriesPossibles report when a sign
        ''' passes Nothing, meaning no restriction.
        ''' </summary>
        Private Const _TOUTES_RACES As String = "Toutes races"
        Private Const _TOUTES_CATEGORIES As String = "Toutes catégories"

        Private ReadOnly _Image As Bitmap
        Private ReadOnly _Races, _Categories As String

        ''' <summary>
        ''' The documents are wrapped into one GrpBaseManifElevageBovin handed to the base
        ''' publipostage. For example PanneauCharolaise68Publipostage passes Nothing twice, so it
        ''' reports "Toutes races" and "Toutes catégories", while PanneauHolstein68Publipostage
        ''' passes "66" and reports races "66" with all categories.
        ''' </summary>
        Protected Sub New(image As Bitmap, races As String, categories As String, ParamArray documents() As GallaTor.Objets.Editions.BaseOfficeInteropDocument(Of Objets.ManifElevage.BovinPresente))
            MyBase.New(New GrpBaseManifElevageBovin(documents))
            _Image = image
            _Races = If(races, _TOUTES_RACES)
            _Categories = If(categories, _TOUTES_CATEGORIES)
        End Sub

        ''' <summary>
        ''' Every sign built on this class reports A4 paper unless a subclass overrides it.
        ''' </summary>
        Public Overrides ReadOnly Property FormatPapier As String
            Get
                Return "A4"
            End Get
        End Property

        ''' <summary>
        ''' Signs are printed on one side only.
        ''' </summary>
        Public Overrides ReadOnly Property TypeImpression As String
            Get
                Return "Recto"
            End Get
        End Property

        ''' <summary>
        ''' The example picture comes from the subclass, which takes it from the ImagesPanneaux
        ''' resources.
        ''' </summary>
        Public Overrides ReadOnly Property ImageExemple As Bitmap
            Get
                Return _Image
            End Get
        End Property

        ''' <summary>
        ''' Returns the breed text as given, e.g. "66"; it is not parsed here.
        ''' </summary>
        Public Overrides ReadOnly Property RacesPossibles As String
            Get
                Return _Races
            End Get
        End Property

        Public Overrides ReadOnly Property CategoriesPossibles As String
            Get
                Return _Categories
            End Get
        End Property

    End Class

    ''' <summary>The model 67 breed signs: presentation, calf and milk-performance signs.</summary>
    Public NotInheritable Class PanneauRaciaux67Publipostage
        Inherits PanneauBovinModelePublipostage

        ''' <summary>
        ''' Nineteen documents make up this sign; the group receives them in the order written.
        ''' Breeds are unrestricted and categories are limited to the text "BP, GL, VL, VT, VX". The
        ''' same services provider, Nothing by default, is passed to every document.
        ''' </summary>
        Public Sub New(Optional services As IServiceProvider = Nothing)
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Raciaux67, Nothing, "BP, GL, VL, VT, VX",
                       New Doc_ManifElevage_Panneau_14_Presentation(services), New Doc_ManifElevage_Panneau_21_Presentation(services),
                       New Doc_ManifElevage_Panneau_23_Presentation(services), New Doc_ManifElevage_Panneau_34_Presentation(services),
                       New Doc_ManifElevage_Panneau_34_Veau(services), New Doc_ManifElevage_Panneau_35_PerfLait(services),
                       New Doc_ManifElevage_Panneau_35_Presentation(services), New Doc_ManifElevage_Panneau_41_Presentation(services),
                       New Doc_ManifElevage_Panneau_46_PerfLait(services), New Doc_ManifElevage_Panneau_46_Presentation(services),
                       New Doc_ManifElevage_Panneau_46_Veau(services), New Doc_ManifElevage_Panneau_57_PerfLait(services),
                       New Doc_ManifElevage_Panneau_57_Presentation(services), New Doc_ManifElevage_Panneau_57_Presentation_AvecNumCatalogue(services),
                       New Doc_ManifElevage_Panneau_66_PerfLait(services), New Doc_ManifElevage_Panneau_66_Presentation(services),
                       New Doc_ManifElevage_Panneau_66_Veau(services), New Doc_ManifElevage_Panneau_TR_PerfLait(services),
                       New Doc_ManifElevage_Panneau_TR_Presentation(services))
        End Sub
    End Class

    ''' <summary>
    ''' Each sign class below pairs one picture with one document; its name is what the example
    ''' program's second argument selects, e.g. "Charolaise68". This one restricts neither breed nor
    ''' category.
    ''' </summary>
    Public NotInheritable Class PanneauCharolaise68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Charolaise68, Nothing, Nothing, New Doc_ManifElevage_PanneauxCharolaise68(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauHolstein68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Only breed "66" is reported for this sign.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Holstein68, "66", Nothing, New Doc_ManifElevage_PanneauxHolstein68(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauJersiaise68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Neither breed nor category is restricted.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Jersiaise68, Nothing, Nothing, New Doc_ManifElevage_PanneauxJersiaise68(services))
        End Sub
    End Class

    ''' <summary>The Alsace Jersey sign.</summary>
    Public NotInheritable Class PanneauJersiaiseOSPublipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Breed "15" only; the document is the JersiaiseAlsace one.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_JersiaiseOS, "15", Nothing, New Doc_ManifElevage_PanneauxJersiaiseAlsace(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauLimousine68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Neither breed nor category is restricted.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Limousine68, Nothing, Nothing, New Doc_ManifElevage_PanneauxLimousine68(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauMontbeliearde68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Breed "46" only; the resource and document names are used as they stand.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Montbeliearde68, "46", Nothing, New Doc_ManifElevage_PanneauxMontbeliarde68(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauNormande68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Neither breed nor category is restricted.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Normande68, Nothing, Nothing, New Doc_ManifElevage_PanneauxNormande68(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauSalers68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Neither breed nor category is restricted.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Salers68, Nothing, Nothing, New Doc_ManifElevage_PanneauxSalers68(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauSimmental68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Neither breed nor category is restricted.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Simmental68, Nothing, Nothing, New Doc_ManifElevage_PanneauxSimmental68(services))
        End Sub
    End Class

    Public NotInheritable Class PanneauVosgienne68Publipostage
        Inherits PanneauBovinModelePublipostage

        Public Sub New(Optional services As IServiceProvider = Nothing)
            ' Neither breed nor category is restricted.
            MyBase.New(My.Resources.ImagesPanneaux.Panneaux_Vosgienne68, Nothing, Nothing, New Doc_ManifElevage_PanneauxVosgienne68(services))
        End Sub
    End Class

End Namespace
