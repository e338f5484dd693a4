Imports GallaTor.Objets.Core
Imports Lordaren.Elevage.Objets.Belterex
Imports Lordaren.Elevage.Objets.Belterex.DictionarySpecialized
Imports Xunit

''' <summary>
''' The dictionaries are shared for the whole process, so each test reloads them after putting in
''' its rows.
''' </summary>
Public Class ReferenceTests

    ''' <summary>
    ''' The arguments bind to $1..$4 in order. Leaving ordre as Nothing inserts a row with no order,
    ''' which reads back as Ordre 0.
    ''' </summary>
    Private Shared Sub InsererRef(code As String, valeur As String, libelle As String, Optional ordre As Object = Nothing)
        Db.Ede("INSERT INTO belterex.REF_BELTEREX_DIVERS (CodeRef, ValRef, LibRef, Ordre) VALUES ($1, $2, $3, $4)",
               code, valeur, libelle, ordre)
    End Sub

    Private Shared Sub InsererSig(code As String, valeur As String, libelle As String)
        Db.Ede("INSERT INTO belterex.REF_SIG_DIVERS (CodeParam, ValParam, LibParam) VALUES ($1, $2, $3)", code, valeur, libelle)
    End Sub

    <Fact>
    Public Sub RefBelterexDivers_ReloadParCodeEtValeurEtListeDuCode()
        Db.Connecter()
        Dim code = Db.NouveauNumero()
        InsererRef(code, "B", "Lib B", 1)
        InsererRef(code, "A", "Lib A", 2)
        InsererRef(code, "C", "Lib C")

        ' The label "ancien" given to the constructor is only a placeholder. Reload replaces
        ' LibRef and Ordre with the stored row found by code and value.
        Dim valeur As New RefBelterexDivers(code, "A", "ancien")
        valeur.Reload()
        Assert.Equal("Lib A", valeur.LibRef)
        Assert.Equal(2, valeur.Ordre)

        ' Load(code) returns every row of the code, including the one with no order. Rows that
        ' have an order come back by Ordre and not by value: B (1) comes before A (2).
        Dim liste = RefBelterexDiversCollection.Load(code)
        Assert.Equal(3, liste.Count)
        Assert.Equal({"B", "A"}, liste.Where(Function(r) r.Ordre > 0).Select(Function(r) r.ValRef))
        Assert.Equal(0, liste.Single(Function(r) r.ValRef = "C").Ordre)
    End Sub

    <Fact>
    Public Sub References_ValeurOuCodeInconnus()
        Db.Connecter()
        Dim code = Db.NouveauNumero()
        ' The two lookups handle an unknown code differently. Reload on a missing code and value
        ' throws ObjectDataLoadException, while the collection and the dictionary simply come back
        ' empty.
        Assert.Throws(Of ObjectDataLoadException)(Sub() Call New RefBelterexDivers(code, "X", "").Reload())
        Assert.Empty(RefBelterexDiversCollection.Load(code))
        Assert.Empty(RefSigDiversDictionary.Load(code))
    End Sub

    <Fact>
    Public Sub PeriodeProductionEspeceDictionary_RelitApresResetReferences()
        Db.Connecter()
        Dim espece = Db.NouveauNumero()
        InsererSig("COESPE", espece, "Espèce")
        ' Resetting before the first read makes EspeceDictionary pick up the COESPE row just
        ' inserted.
        PeriodeProduction.ResetReferences()
        Dim dico = PeriodeProduction.EspeceDictionary
        Assert.Equal("Espèce", dico(espece).LibParam)
        Assert.Equal("COESPE", dico(espece).CodeParam)

        Db.Ede("UPDATE belterex.REF_SIG_DIVERS SET LibParam = 'Nouvelle' WHERE CodeParam = 'COESPE' AND ValParam = $1", espece)
        ' Changing the table alone neither replaces the dictionary nor refreshes it.
        Assert.Same(dico, PeriodeProduction.EspeceDictionary)
        ' After ResetReferences a new dictionary is built with the new label. Entries of the old
        ' dictionary keep the values they were loaded with until Reload is called on one of them.
        PeriodeProduction.ResetReferences()
        Assert.Equal("Nouvelle", PeriodeProduction.EspeceDictionary(espece).LibParam)
        Assert.Equal("Espèce", dico(espece).LibParam)
        dico(espece).Reload()
        Assert.Equal("Nouvelle", dico(espece).LibParam)
    End Sub

    <Fact>
    Public Sub DictionnairesSpecialises_UneInstanceParCodeRechargeable()
        Db.Connecter()
        Dim valeur = Db.NouveauNumero()
        ' The codes are listed in the same order as the dictionaries below, so that the check on
        ' CodeRef pairs each dictionary with the code it reads.
        Dim codes = {"MODFIL", "ESPELE", "MOELEV", "TYPDOC", "SERECE"}
        For Each code In codes
            InsererRef(code, valeur, "Lib " & code)
        Next
        InsererSig("COESPE", valeur, "Lib COESPE")

        Dim dicos As BaseBelterexDiversDictionary() = {CodeFiliereDictionary.NewInstance, EspeceElementaireDictionary.NewInstance,
            ModeElevageDictionary.NewInstance, TypeDocumentDictionary.NewInstance, ServiceEcelDictionary.NewInstance}
        For Each d In dicos
            d.ReloadFromDatabase()
        Next
        Assert.Equal(codes, dicos.Select(Function(d) d(valeur).CodeRef))
        Assert.Equal("Lib TYPDOC", TypeDocumentDictionary.NewInstance(valeur).LibRef)
        ' ServicesDictionary serves the SERECE rows.
        Assert.Equal("Lib SERECE", OptionAboCL.ServicesDictionary(valeur).LibRef)
        Dim especes = EspeceDictionary.NewInstance
        especes.ReloadFromDatabase()
        ' NewInstance hands back the same object every time, despite its name, so reloading one
        ' reference refreshes it for all holders.
        Assert.Same(especes, EspeceDictionary.NewInstance)
        Assert.Equal("Lib COESPE", especes(valeur).LibParam)

        Db.Ede("UPDATE belterex.REF_BELTEREX_DIVERS SET LibRef = 'Changé' WHERE CodeRef = 'MODFIL' AND ValRef = $1", valeur)
        Db.Ede("DELETE FROM belterex.REF_SIG_DIVERS WHERE CodeParam = 'COESPE' AND ValParam = $1", valeur)
        ' Updates in the table stay invisible until ReloadFromDatabase. A reload also drops keys
        ' whose rows were deleted.
        Assert.Equal("Lib MODFIL", CodeFiliereDictionary.NewInstance(valeur).LibRef)
        CodeFiliereDictionary.NewInstance.ReloadFromDatabase()
        Assert.Equal("Changé", CodeFiliereDictionary.NewInstance(valeur).LibRef)
        especes.ReloadFromDatabase()
        Assert.False(especes.ContainsKey(valeur))
    End Sub

End Class
