' Stand-in for Lordaren.InterServices.Objets.ICheptelInfo (outside framework, not available): what
' is known of a herd beyond its third-party record (memberships, productions, activities,
' registers and tags).
Namespace Lordaren.InterServices.Objets

    ''' <summary>
    ''' Information on a herd. The herd number is typed as the third-party number its identifiers
    ''' derive from.
    ''' </summary>
    Public Interface ICheptelInfo
        ReadOnly Property NumeroCheptel As IdentifiantTiers
        ReadOnly Property EstAdherantHcp As Boolean
        ReadOnly Property EstAdherantCcbv As Boolean
        ReadOnly Property EstAdherantFiliation As Boolean
        ReadOnly Property EstAdherantCia As Boolean
        ReadOnly Property EstAdherantGds As Boolean
        ReadOnly Property EstAdherantCL As Boolean
        ReadOnly Property EstAtelierEngraisseur As Boolean
        ReadOnly Property EstProducteurCommercial As Boolean
        ReadOnly Property EstProducteurEmbouche As Boolean
        ReadOnly Property GenisseViande As Boolean
        ReadOnly Property GenisseLaitiere As Boolean
        ReadOnly Property EstProducteurReproducteurs As Boolean
        ReadOnly Property EstNaisseurEngraisseur As Boolean
        ReadOnly Property VacheLaitiere As Boolean
        ReadOnly Property VeauSousMere As Boolean
        ReadOnly Property VeauSevre As Boolean
        ReadOnly Property BovinPension As Boolean
        ReadOnly Property VeauBoucherie As Boolean
        ReadOnly Property NaisseurBroutards As Boolean
        ReadOnly Property CaprinLait As Boolean
        ReadOnly Property CaprinViande As Boolean
        ReadOnly Property OvinLait As Boolean
        ReadOnly Property OvinViande As Boolean
        ReadOnly Property Chevaux As Boolean
        ReadOnly Property AvicultureCuniculture As Boolean
        ReadOnly Property Apiculture As Boolean
        ReadOnly Property Pisciculture As Boolean
        ReadOnly Property EstFlaguePasseport As Boolean
        ReadOnly Property EstHabiliteN98 As Boolean
        ReadOnly Property EstPorcinEngraisseur As Boolean
        ReadOnly Property EstPorcinNaisseurEngraisseur As Boolean
        ReadOnly Property EstPorcinNaisseur As Boolean
        ReadOnly Property EditerRecapitulatifFiscal As Boolean
        ReadOnly Property EstActifBovins As Boolean
        ReadOnly Property EstActifOvins As Boolean
        ReadOnly Property EstActifCaprins As Boolean
        ReadOnly Property EstActifPorcins As Boolean
        ReadOnly Property EstActifVolailleLapin As Boolean
        ReadOnly Property EstActifPisciculture As Boolean
        ReadOnly Property EstActifApiculture As Boolean
        ReadOnly Property EstActifEquins As Boolean
        ReadOnly Property CodeAgentHabituel As String
        ReadOnly Property TypeRecapitulatifFiscal As String
        ReadOnly Property CoordoneesLambertX As String
        ReadOnly Property CoordoneesLambertY As String
        ReadOnly Property CoordoneesLambertReference As String
        ReadOnly Property TypeExploitation As String
        ReadOnly Property GroupeViande As String
        ReadOnly Property Categorie As String
        ReadOnly Property DernierNumeroFolioEdite As Integer
        ReadOnly Property DernierNumeroFolioSaisi As Integer
        ReadOnly Property DateAnniversaireListeBovins As DateOnly
        ReadOnly Property DateDerniereEditionListeBovins As DateOnly
        ReadOnly Property DateAnniversaireLivreBovins As DateOnly
        ReadOnly Property DateDerniereEditionLivreBovins As DateOnly
        ReadOnly Property DateSignatureEngagementDetenteur As DateOnly
        ReadOnly Property EstHabiliteR2 As Boolean
        ReadOnly Property TypeBoucleElectroniqueBovine As String
        ReadOnly Property DateSignatureContratCpb As DateOnly
        ReadOnly Property FabricantR2 As String
        ReadOnly Property FabricantN98 As String
        ReadOnly Property DateSignatureElectronique As DateOnly
    End Interface

End Namespace
