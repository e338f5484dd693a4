Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Classe permettant de manipuler la généalogie de bovins Holstein
    ''' </summary>
    ''' <remarks>Classe non modifiable</remarks>
    <Serializable()> _
    Public NotInheritable Class Genealogie

        Inherits BaseGenealogie
        Implements GallaTor.Objets.Core.ICopyable(Of Genealogie)

#Region " Déclaration des variables "

        ''' <summary>
        ''' The surrogate fields below are filled only from the Holstein row. Each defaults to
        ''' String.Empty when its column is null, so none is Nothing after FillEntityFromDataRow.
        ''' </summary>
        Private _CPMerePort As String  'Code pays de la mère porteuse (création d'un produit par transplantation embryonnaire)
        Private _NumMerePort As String  'Numéro de la mère porteuse (création d'un produit par transplantation embryonnaire)
        Private _NomMerePort As String  'Nom de la mère porteuse (création d'un produit par transplantation embryonnaire)
        Private _RaceMerePort As String  'Race de la mère porteuse (création d'un produit par transplantation embryonnaire)
        Private _RacePere As String  'Race du père (création d'un produit par transplantation embryonnaire)
        ''' <summary>
        ''' Only the code "O" counts as a transplant in Transplantation. The empty value stored for
        ''' a null column, or any other code, means not transplanted.
        ''' </summary>
        Private _CTranspl As String  'Création d'un produit par transplantation embryonnaire

#End Region

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur privé, utilisé pour l'animation de l'objet
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre dRow est nul</exception>
        ''' <exception cref="System.ArgumentOutOfRangeException">Le paramètre rowPosition est inférieur à zéro</exception>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Constructeur privé, utilisé lors de la dé-sérialisation de l'objet (perte de l'état de l'objet)
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' No field of this class is read here; the six surrogate fields are handled in
            ' InternalDeserializeOwnedData.
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation - Dé-sérialisation "

        ''' <summary>
        ''' Sérialise l'objet
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                                           ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub 'GetObjectData

        ''' <summary>
        ''' Sérialise les données propres au type métier
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre writer est nul</exception>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, _
                                                           ByVal context As Object)
            If (writer Is Nothing) Then Throw New ArgumentNullException("writer")

            ' Base data is written first and must stay first, because InternalDeserializeOwnedData
            ' reads the base part before these six strings. The order of the writes below is the
            ' stream format and must match the ReadOptimizedString sequence one to one. Inserting,
            ' removing or reordering a field breaks reading of objects serialized before the
            ' change.
            MyBase.InternalSerializeOwnedData(writer, context)

            'Ecriture de l'état de l'objet
            writer.WriteOptimized(_CPMerePort)
            writer.WriteOptimized(_NumMerePort)
            writer.WriteOptimized(_NomMerePort)
            writer.WriteOptimized(_RaceMerePort)
            writer.WriteOptimized(_RacePere)
            writer.WriteOptimized(_CTranspl)
        End Sub

        ''' <summary>
        ''' Désérialise les données propres au type métier
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre reader est nul</exception>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, _
                                                             ByVal context As Object)
            If (reader Is Nothing) Then Throw New ArgumentNullException("reader")

            ' Base data is read first, as it was written, then the six strings in write order:
            ' country, number, name, surrogate race, sire race, transplant code.
            MyBase.InternalDeserializeOwnedData(reader, context)

            'Lecture de l'état de l'objet
            With reader
                Me._CPMerePort = .ReadOptimizedString
                Me._NumMerePort = .ReadOptimizedString
                Me._NomMerePort = .ReadOptimizedString
                Me._RaceMerePort = .ReadOptimizedString
                Me._RacePere = .ReadOptimizedString
                Me._CTranspl = .ReadOptimizedString
            End With
        End Sub

#End Region

#Region " Méthodes de copie "

        ''' <summary>
        ''' Retourne une copie de la généalogie
        ''' </summary>
        ''' <returns>Copie de la généalogie</returns>
        Public Shadows Function Copy() As Genealogie Implements GallaTor.Objets.Core.ICopyable(Of Genealogie).Copy
            ' DirectCast throws InvalidCastException if CopyCore returns any type other than
            ' Genealogie.
            Return DirectCast(MyBase.CopyCore, Genealogie)
        End Function

#End Region

#Region " Propriétés liées au type métier "

        ''' <summary>
        ''' Retourne le type d'entité métier
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Généalogie d'un bovin"
            End Get
        End Property

#End Region

#Region " Méthode implémentées "

        ''' <summary>
        ''' Rempli l'entité métier à partir d'une ligne de données
        ''' </summary>
        ''' <param name="dRow">Ligne de données contenant les données à utiliser pour l'entité métier</param>
        ''' <exception cref="System.ArgumentException">Le paramètre dRow ne contient pas de données</exception>  
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, _
                                                      ByVal rowPosition As Integer)
            ' Fill order is identity and subject race, then parents, initial races, names,
            ' grandsire and surrogate. CpBovin, Bovin and Race are read without a null check, so a
            ' DBNull there becomes an empty string through ToString.
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            'Numéro de l'animal
            SetNumAnimal(dRow("CpBovin").ToString, dRow("Bovin").ToString)

            'Race du sujet
            SetRaceSujet(dRow("Race").ToString)

            'Numéro de la mère
            If (dRow.IsNull("CPNumMere") = False) And (dRow.IsNull("NumMere") = False) Then
                ' A parent number is kept only when both country code and number are present. If
                ' either is null, both parts are cleared, so a half number is never stored.
                SetNumMereGen(dRow("CPNumMere").ToString, dRow("NumMere").ToString)
            Else
                SetNumMereGen(String.Empty, String.Empty)
            End If
            'Numéro du père
            If (dRow.IsNull("CPNumPere") = False) And (dRow.IsNull("NumPere") = False) Then
                ' Same both-or-nothing rule as the mother.
                SetNumPereGen(dRow("CPNumPere").ToString, dRow("NumPere").ToString)
            Else
                SetNumPereGen(String.Empty, String.Empty)
            End If

            'Race de la mère noire : gérée dans la souche principale de TBOVIG
            If dRow.IsNull("CodRacInit1") = False Then
                ' A null initial race is stored as an empty string rather than left unset.
                SetRaceInit1(dRow("CodRacInit1").ToString)
            Else
                SetRaceInit1(String.Empty)
            End If
            'Race du père noir : gérée dans la souche principale de TBOVIG (RACINIT2)
            If dRow.IsNull("CodRacInit2") = False Then
                SetRaceInit2(dRow("CodRacInit2").ToString)
            Else
                SetRaceInit2(String.Empty)
            End If

            'Nom de la mère génétique
            If dRow.IsNull("NomMere") = False Then SetNomMereGen(dRow("NomMere").ToString) Else SetNomMereGen(String.Empty)
            'Nom du père génétique
            If dRow.IsNull("NomPere") = False Then SetNomPereGen(dRow("NomPere").ToString) Else SetNomPereGen(String.Empty)
            'Nom de l'animal
            If dRow.IsNull("Nom") = False Then SetNom(dRow("Nom").ToString.Trim) Else SetNom(String.Empty)

            'Grand'Père maternel
            If (dRow.IsNull("CPGPM") = False) And (dRow.IsNull("NumGPM") = False) Then
                ' The grandsire follows the same both-or-nothing rule as the parents. Only the
                ' animal's name and the grandsire's name are trimmed; the parent names are stored
                ' as read.
                SetNumGrandPereMat(dRow("CPGPM").ToString, dRow("NumGPM").ToString)
            Else
                SetNumGrandPereMat(String.Empty, String.Empty)
            End If
            'Nom du grand-père maternel
            If dRow.IsNull("NomGPM") = False Then SetNomGrandPereMat(dRow("NomGPM").ToString.Trim) Else SetNomGrandPereMat(String.Empty)

            'Pays et numéro de la mère porteuse
            Me._CPMerePort = If(dRow.IsNull("CPNumMerePor"), String.Empty, dRow("CPNumMerePor").ToString)
            ' Unlike the parent numbers, country and number are read independently here, so one
            ' can be set while the other is empty.
            Me._NumMerePort = If(dRow.IsNull("NumMerePor"), String.Empty, dRow("NumMerePor").ToString)
            'Nom de la mère porteuse
            Me._NomMerePort = If(dRow.IsNull("NomMerePor"), String.Empty, dRow("NomMerePor").ToString)
            'Race de la mère porteuse et race du père
            Me._RaceMerePort = If(dRow.IsNull("RacMerePor"), String.Empty, dRow("RacMerePor").ToString)
            ' RacPere backs the RacePere property and is separate from the CodRacInit2 value
            ' passed to SetRaceInit2.
            Me._RacePere = If(dRow.IsNull("RacPere"), String.Empty, dRow("RacPere").ToString)
            'Type de création
            Me._CTranspl = If(dRow.IsNull("CTranspl"), String.Empty, dRow("CTranspl").ToString)
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                ' Reload runs the same stored procedure again with the current animal number.
                Return ReadData(Me.Numero)
            End Get
        End Property

#End Region

#Region " Propriétés ajoutées " 

        ''' <summary>
        ''' Retourne le pays de la mère porteuse (création d'un produit par transplantation embryonnaire)
        ''' </summary>
        Public ReadOnly Property PaysMerePorteuse() As String
            Get
                Return Me._CPMerePort
            End Get
        End Property

        ''' <summary>
        ''' Retourne le numéro de la mère porteuse (création d'un produit par transplantation embryonnaire)
        ''' </summary>
        Public ReadOnly Property NumMerePorteuse() As String
            Get
                Return Me._NumMerePort
            End Get
        End Property

        ''' <summary>
        ''' Retourne le nom de la mère porteuse (création d'un produit par transplantation embryonnaire)
        ''' </summary>
        Public ReadOnly Property NomMerePorteuse() As String
            Get
                Return Me._NomMerePort
            End Get
        End Property

        ''' <summary>
        ''' Retourne la race de la mère porteuse (création d'un produit par transplantation embryonnaire)
        ''' </summary>
        Public ReadOnly Property RaceMerePorteuse() As Race
            Get
                ' Returns Nothing whenever Race.RaceExists does not recognise the stored code, so
                ' callers must expect a null race. GetRace is called only after that check.
                If Race.RaceExists(Me._RaceMerePort) Then
                    Return Race.GetRace(Me._RaceMerePort)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Retourne la race du père (création d'un produit par transplantation embryonnaire)
        ''' </summary>
        Public ReadOnly Property RacePere() As Race
            Get
                ' Same rule as RaceMerePorteuse, applied to the sire race code.
                If Race.RaceExists(Me._RacePere) Then
                    Return Race.GetRace(Me._RacePere)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Retourne si l'animal a été créé par transplantation embryonnaire
        ''' </summary>
        Public ReadOnly Property Transplantation() As Boolean
            Get
                Return (Me._CTranspl = "O")
            End Get
        End Property

        ''' <summary>
        ''' Retourne la race de la mère quelque soit son type de création (génétique, porteuse ou d'origine par transplantation embryonnaire)
        ''' </summary>
        Public ReadOnly Property RaceMere() As Race
            Get
                If Me.Transplantation Then
                    Return Me.RaceMerePorteuse
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region " Méthodes propres "

        ''' <summary>
        ''' Lit les données propres à cet objet
        ''' </summary>
        ''' <param name="bovin">Animal</param>
        ''' <returns>DataTable contenant les données</returns>
        Private Shared Function ReadData(ByVal bovin As IdentifiantBovin) As DataRow
            ' The procedure is keyed on the identifier's country code and national number. The
            ' same row feeds both Load and ReloadDataRow.
            If bovin Is Nothing Then Throw New ArgumentNullException("bovin")

            Return Data.NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, _
                                                                "belterex.sp_get_GEN", _
                                                                New SqlParameter("@CpBovin", bovin.CodePays), _
                                                                New SqlParameter("@Bovin", bovin.NumeroNational))
        End Function

        ''' <summary>
        ''' Charge l'objet métier.
        ''' </summary>
        ''' <param name="bov">Animal à charger</param>
        ''' <returns>Classe permettant de manipuler la généalogie d'un animal, ou null si le bovin n'existe pas en base de données</returns>
        ''' <exception cref="System.ArgumentNullException">Le paramètre bov est nul</exception>
        Public Shared Shadows Function Load(bov As BaseBovin) As Genealogie
            ' Delegates on bov.Numero. If that is Nothing, the other overload throws
            ' ArgumentNullException naming bovin, not bov.
            If bov Is Nothing Then Throw New ArgumentNullException("bov")

            Return Load(bov.Numero)
        End Function

        ''' <summary>
        ''' Charge l'objet métier.
        ''' </summary>
        ''' <param name="bovin">Animal à charger</param>
        ''' <returns>Classe permettant de manipuler la généalogie d'un animal, ou null si le bovin n'existe pas en base de données</returns>
        ''' <exception cref="System.ArgumentNullException">Le paramètre bovin est nul</exception>
        Public Shared Shadows Function Load(ByVal bovin As IdentifiantBovin) As Genealogie
            If bovin Is Nothing Then Throw New ArgumentNullException("bovin")

            ' A Nothing row from ReadData is read as an unknown animal. Load then returns Nothing
            ' rather than throwing, so callers must test the result.
            Dim dr As DataRow

            'Chargement depuis la requête SQL
            dr = ReadData(bovin)
            'Si l'entité existe en base de données, renvoi des données
            If Not dr Is Nothing Then Return New Genealogie(dr, 1)
            'Sinon retourne rien (l'animal n'existe pas)
            Return Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Collection de classes permettant de manipuler la généalogie de bovins Holstein
    ''' </summary>
    ''' <remarks>Classe non modifiable</remarks>
    <Serializable()> _
    Public NotInheritable Class GenealogieCollection

        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of Genealogie)

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur privé, utilisé classiquement
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructeur privé, utilisé lors de la dé-sérialisation de l'objet (perte de l'état de l'objet)
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, _
                            ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation - Dé-sérialisation "

        ''' <summary>
        ''' Sérialise l'objet
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                                           ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub 'GetObjectData

#End Region

#Region " Méthodes de fabrique "

        ''' <summary>
        ''' Crée une nouvelle instance de la collection
        ''' </summary>
        Public Shared Function NewInstance() As GenealogieCollection
            Return New GenealogieCollection
        End Function 'NewInstance

        ''' <summary>
        ''' Builds an empty collection and fills it from queryResult through InitializeCollection.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of Genealogie)) As GenealogieCollection
            Dim col As GenealogieCollection

            col = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function 'NewInstance

#End Region

    End Class

    ''' <summary>
    ''' Classe permettant de manipuler la généalogie de bovins de race vosgienne
    ''' </summary>
    ''' <remarks>Classe non modifiable</remarks>
    <Serializable()> _
    Public NotInheritable Class GenealogieVosgienne

        Inherits BaseGenealogie
        Implements GallaTor.Objets.Core.ICopyable(Of GenealogieVosgienne)

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur privé, utilisé pour l'animation de l'objet
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre dRow est nul</exception>
        ''' <exception cref="System.ArgumentOutOfRangeException">Le paramètre rowPosition est inférieur à zéro</exception>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Constructeur privé, utilisé lors de la dé-sérialisation de l'objet (perte de l'état de l'objet)
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation - Dé-sérialisation "

        ''' <summary>
        ''' Sérialise l'objet
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                                           ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Sérialise les données propres au type métier
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre writer est nul</exception>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, _
                                                           ByVal context As Object)
            If (writer Is Nothing) Then Throw New ArgumentNullException("writer")

            ' This type owns no extra fields, so only the base data is written.
            MyBase.InternalSerializeOwnedData(writer, context)
        End Sub

#End Region

#Region " Méthodes de copie "

        ''' <summary>
        ''' Retourne une copie de la généalogie
        ''' </summary>
        ''' <returns>Copie de la généalogie</returns>
        Public Shadows Function Copy() As GenealogieVosgienne Implements GallaTor.Objets.Core.ICopyable(Of GenealogieVosgienne).Copy
            Return DirectCast(MyBase.CopyCore, GenealogieVosgienne)
        End Function

#End Region

#Region " Propriétés liées au type métier "

        ''' <summary>
        ''' Retourne le type d'entité métier
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Généalogie d'un bovin (Race vosgienne)"
            End Get
        End Property

#End Region

#Region " Méthodes implémentées "

        ''' <summary>
        ''' Rempli l'entité métier à partir d'une ligne de données
        ''' </summary>
        ''' <param name="dRow">Ligne de données contenant les données à utiliser pour l'entité métier</param>
        ''' <exception cref="System.ArgumentException">Le paramètre dRow ne contient pas de données</exception>  
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, _
                                                      ByVal rowPosition As Integer)
            ' Unlike the Holstein row, this row carries no names. Parent, grandsire and animal
            ' names are filled by loading each related animal. One fill can therefore cost several
            ' further database reads: mother, her genealogy, grandsire, sire and the animal
            ' itself.
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            Dim mereGen As BaseBovin
            Dim pereGen As BaseBovin
            Dim sujet As BaseBovin

            'Numéro de l'animal
            SetNumAnimal(dRow("COPAIP").ToString, dRow("NUNATI").ToString)

            'Race du sujet
            If dRow.IsNull("RAGENE") = False Then SetRaceSujet(dRow("RAGENE").ToString) Else SetRaceSujet(String.Empty)

            'Numéro de la mère
            If (dRow.IsNull("COPAME") = False) And (dRow.IsNull("NUMERE") = False) Then
                ' Same both-or-nothing rule for parent numbers. MereGenetique and PereGenetique,
                ' tested below, depend on these calls having run first.
                SetNumMereGen(dRow("COPAME").ToString, dRow("NUMERE").ToString)
            Else
                SetNumMereGen(String.Empty, String.Empty)
            End If
            'Numéro du père
            If (dRow.IsNull("COPAPE") = False) And (dRow.IsNull("NUPERE") = False) Then
                ' Same both-or-nothing rule as the mother.
                SetNumPereGen(dRow("COPAPE").ToString, dRow("NUPERE").ToString)
            Else
                SetNumPereGen(String.Empty, String.Empty)
            End If

            'Race de la mère noire : gérée dans la souche principale de TBOVIG
            If dRow.IsNull("CORAI1") = False Then
                SetRaceInit1(dRow("CORAI1").ToString)
            Else
                SetRaceInit1(String.Empty)
            End If
            'Race du père noir : gérée dans la souche principale de TBOVIG (RACINIT2)
            If dRow.IsNull("CORAI2") = False Then
                SetRaceInit2(dRow("CORAI2").ToString)
            Else
                SetRaceInit2(String.Empty)
            End If

            'Chargement de la mère génétique
            If Not Me.MereGenetique Is Nothing Then

                ' Tries Bovin first, and BovinVosgienne only when Bovin.Load returns Nothing. If
                ' neither finds the mother, SetNomMereGen and the grandsire setters are not called
                ' at all. The Holstein fill, by contrast, sets empty strings.
                mereGen = Bovin.Load(Me.MereGenetique)
                If mereGen Is Nothing Then mereGen = BovinVosgienne.Load(Me.MereGenetique)

                If Not mereGen Is Nothing Then SetNomMereGen(mereGen.Nom) 'Renseigne le nom de la mère génétique

                'Chargement du grand-père génétique
                If (Not mereGen Is Nothing) AndAlso (Not mereGen.Genealogie Is Nothing) AndAlso (Not mereGen.Genealogie.PereGenetique Is Nothing) Then
                    ' The grandsire number comes from the mother's own genealogy. It is set only
                    ' when the mother was found and her genealogy has a sire; the grandsire name
                    ' needs one more lookup.
                    SetNumGrandPereMat(mereGen.Genealogie.PereGenetique.CodePays, mereGen.Genealogie.PereGenetique.NumeroNational)
                    ' sujet is reused here for the grandsire and reassigned below for the animal
                    ' itself.
                    sujet = Bovin.Load(mereGen.Genealogie.PereGenetique)
                    If sujet Is Nothing Then sujet = BovinVosgienne.Load(mereGen.Genealogie.PereGenetique)
                    If Not sujet Is Nothing Then SetNomGrandPereMat(sujet.Nom) 'Renseigne le nom du grand-père maternel
                End If

            End If

            'Chargement du père génétique
            If Not Me.PereGenetique Is Nothing Then

                ' Same Bovin then BovinVosgienne fallback; no sire name is set if both return
                ' Nothing.
                pereGen = Bovin.Load(Me.PereGenetique)
                If pereGen Is Nothing Then pereGen = BovinVosgienne.Load(Me.PereGenetique)

                If Not pereGen Is Nothing Then SetNomPereGen(pereGen.Nom) 'Renseigne le nom du père génétique

            End If

            'Chargement de l'objet 
            If Not Me.Numero Is Nothing Then

                ' Me.Numero was set by SetNumAnimal at the top of this method. The animal's own
                ' name also comes from its Bovin or BovinVosgienne record, not from the row.
                sujet = Bovin.Load(Me.Numero)
                If sujet Is Nothing Then sujet = BovinVosgienne.Load(Me.Numero)

                If Not sujet Is Nothing Then SetNom(sujet.Nom) 'Renseigne le nom de l'objet

            End If
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(Me.Numero)
            End Get
        End Property

#End Region

#Region " Méthodes propres "

        ''' <summary>
        ''' Lit les données propres à cet objet
        ''' </summary>
        ''' <param name="bovin">Animal</param>
        ''' <returns>DataTable contenant les données</returns>
        Private Shared Function ReadData(ByVal bovin As IdentifiantBovin) As DataRow
            If bovin Is Nothing Then Throw New ArgumentNullException("bovin")

            ' Same country and national number key as the Holstein read, but a different procedure
            ' whose columns are the COPAIP/NUNATI set used in the fill.
            Return Data.NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, _
                                                                "belterex.sp_get_RVG_BOVIGE", _
                                                                New SqlParameter("@COPAIP", bovin.CodePays), _
                                                                New SqlParameter("@NUNATI", bovin.NumeroNational))
        End Function 'ReadData

        ''' <summary>
        ''' Charge l'objet métier.
        ''' </summary>
        ''' <param name="bov">Animal à charger</param>
        ''' <returns>Classe permettant de manipuler la généalogie d'un animal, ou null si le bovin n'existe pas en base de données</returns>
        ''' <exception cref="System.ArgumentNullException">Le paramètre bov est nul</exception>
        Public Overloads Shared Function Load(bov As BaseBovin) As GenealogieVosgienne
            ' A null Numero surfaces as ArgumentNullException for bovin, thrown by the other
            ' overload.
            If bov Is Nothing Then Throw New ArgumentNullException("bov")

            Return Load(bov.Numero)
        End Function

        ''' <summary>
        ''' Charge l'objet métier.
        ''' </summary>
        ''' <param name="bovin">Animal à charger</param>
        ''' <returns>Classe permettant de manipuler la généalogie d'un animal, ou null si le bovin n'existe pas en base de données</returns>
        ''' <exception cref="System.ArgumentNullException">Le paramètre bovin est nul</exception>
        Public Overloads Shared Function Load(ByVal bovin As IdentifiantBovin) As GenealogieVosgienne
            If bovin Is Nothing Then Throw New ArgumentNullException("bovin")

            ' Nothing from ReadData means the animal is absent, and Load then returns Nothing.
            Dim dr As DataRow

            'Chargement depuis la requête SQL
            dr = ReadData(bovin)
            'Si l'entité existe en base de données, renvoi des données
            If Not dr Is Nothing Then Return New GenealogieVosgienne(dr, 1)
            'Sinon retourne rien (l'animal n'existe pas)
            Return Nothing
        End Function 'Load

#End Region

    End Class

    ''' <summary>
    ''' Collection de classes permettant de manipuler la généalogie de bovins de race vosgienne
    ''' </summary>
    ''' <remarks>Classe non modifiable</remarks>
    <Serializable()> _
    Public NotInheritable Class GenealogieVosgienneCollection

        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of GenealogieVosgienne)

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur privé, utilisé classiquement
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructeur privé, utilisé lors de la dé-sérialisation de l'objet (perte de l'état de l'objet)
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, _
                            ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation - Dé-sérialisation "

        ''' <summary>
        ''' Sérialise l'objet
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                                           ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub 'GetObjectData

#End Region

#Region " Méthodes de fabrique "

        ''' <summary>
        ''' Crée une nouvelle instance de la collection
        ''' </summary>
        Public Shared Function NewInstance() As GenealogieVosgienneCollection
            Return New GenealogieVosgienneCollection
        End Function 'NewInstance

        ''' <summary>
        ''' Builds an empty collection and fills it from queryResult through InitializeCollection.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of GenealogieVosgienne)) As GenealogieVosgienneCollection
            Dim col As GenealogieVosgienneCollection

            col = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function 'NewInstance

#End Region

    End Class

End Namespace
