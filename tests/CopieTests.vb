Imports System.IO
Imports System.Runtime.Serialization
Imports Lordaren.Elevage.Objets.Belterex
Imports Lordaren.Elevage.Objets.MajIC
Imports Xunit

''' <summary>
''' Copy (CopyCore) and serialization (the InternalSerializeOwnedData / InternalDeserializeOwnedData
''' pairs, GetObjectData and the serialization constructor) of entities and collections.
''' </summary>
Public Class CopieTests

    ''' <summary>
    ''' Writes obj with a DataContractSerializer, which goes through GetObjectData and the
    ''' serialization constructor, and reads it back.
    ''' </summary>
    Private Shared Function AllerRetour(Of T)(obj As T) As T
        Dim dcs As New DataContractSerializer(GetType(T))
        Using ms As New MemoryStream
            dcs.WriteObject(ms, obj)
            ms.Position = 0
            Return DirectCast(dcs.ReadObject(ms), T)
        End Using
    End Function

    ''' <summary>
    ''' An animal with its genealogy loaded; the genealogy row is gone once read, so what the
    ''' copy shows was carried.
    ''' </summary>
    Private Shared Function BovinAvecGenealogie(num As String, mere As String) As Bovin
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, Nom, DtNaissance) VALUES ('FR', $1, 'F', 'BELLE', '2021-02-03')", num)
        Db.Ede("INSERT INTO belterex.GEN (CpBovin, Bovin, Race, CPNumMere, NumMere) VALUES ('FR', $1, 'T1', 'FR', $2)", num, mere)
        Dim bov = Bovin.Load(New IdentifiantBovin("FR", num))
        Assert.NotNull(bov.Genealogie)
        Db.Ede("DELETE FROM belterex.GEN WHERE Bovin = $1", num)
        Return bov
    End Function

    <Fact>
    Public Sub Copy_Bovin_CopieIndependanteAvecSaGenealogieChargee()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), mere = Db.NouveauNumero()
        Dim bov = BovinAvecGenealogie(num, mere)

        Dim copie = bov.Copy()
        Assert.NotSame(bov, copie)
        Assert.Equal(num, copie.Numero.NumeroNational)
        Assert.NotSame(bov.Numero, copie.Numero)
        Assert.Equal("BELLE", copie.Nom)
        Assert.Equal(Sexe.Femelle, copie.Sexe)
        Assert.Equal(New DateOnly(2021, 2, 3), copie.DateNaissance)
        Assert.NotSame(bov.Genealogie, copie.Genealogie)
        Assert.Equal(mere, copie.Genealogie.MereGenetique.NumeroNational)
        Assert.Equal("T1", copie.Genealogie.RaceSujet.CodeRace)
    End Sub

    <Fact>
    Public Sub Serialisation_BovinEtRaceCollection_RelusAvecLeursValeurs()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), mere = Db.NouveauNumero()
        Dim relu = AllerRetour(BovinAvecGenealogie(num, mere))
        Assert.Equal(num, relu.Numero.NumeroNational)
        Assert.Equal("BELLE", relu.Nom)
        Assert.Equal(New DateOnly(2021, 2, 3), relu.DateNaissance)
        Assert.Equal(mere, relu.Genealogie.MereGenetique.NumeroNational)

        Dim races = RaceCollection.Load(True)
        Dim relues = AllerRetour(races)
        Assert.Equal(races.Select(Function(r) r.CodeRace & r.Libelle & r.DureeGestation), relues.Select(Function(r) r.CodeRace & r.Libelle & r.DureeGestation))
        Assert.True(relues(0).EstToutesRaces)
    End Sub

    <Fact>
    Public Sub Copy_ValeursQuiEprouventLOrdreDesChamps()
        Db.Connecter()
        Dim elt As New Element With {.Titre = "Bovins", .NumColonne = 200, .NumLigne = 130, .DateMajOk = #2024-05-06 07:08:09#,
                                     .TicksExecution = 6000000000L, .ProcGlobaleDebutFullName = "BelterexCpb.belterex.sp_SPGLBE_Debut"}
        Dim eltCopie = elt.Copy()
        eltCopie.Titre = "Cheptels"
        Assert.Equal("Bovins", elt.Titre)
        Assert.Equal(200, eltCopie.NumColonne)
        Assert.Equal(130, eltCopie.NumLigne)
        Assert.Null(eltCopie.Description)
        Assert.Equal(#2024-05-06 07:08:09#, eltCopie.DateMajOk)
        Assert.Equal(6000000000L, eltCopie.TicksExecution)
        Assert.Equal("BelterexCpb.belterex.sp_SPGLBE_Debut", eltCopie.ProcGlobaleDebut.Id)
        Assert.NotSame(elt.ProcGlobaleDebut, eltCopie.ProcGlobaleDebut)
        Assert.True(eltCopie.ProcGlobaleFin.IsEmpty)

        Dim t1 = Race.GetRace("T1").Copy()
        Assert.Equal(283S, t1.DureeGestation)
        Assert.Equal(TypeProduction.Viande, t1.TypeProductionSig)

        ' Genealogy never read: the copy carries Nothing and reads it when first asked.
        Dim num = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance) VALUES ('FR', $1, 'M', '2022-01-01')", num)
        Dim copie = Bovin.Load(New IdentifiantBovin("FR", num)).Copy()
        Db.Ede("INSERT INTO belterex.GEN (CpBovin, Bovin, Race) VALUES ('FR', $1, 'T2')", num)
        Assert.Equal("T2", copie.Genealogie.RaceSujet.CodeRace)
    End Sub

End Class
