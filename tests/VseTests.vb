Imports System.Globalization
Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

''' <summary>
''' The layouts of VSE code V01 ship with db/ede_vse.sql (LLBdni and LdetLL).
''' </summary>
Public Class VseTests

    ''' <summary>
    ''' Formats zone F1 as ddMMyyyyHHmmss, so the expected line uses the same timestamp that
    ''' ToString stamped.
    ''' </summary>
    Private Shared Function DateHeure(vse As Vse) As String
        Return CDate(vse.ReadZone("F1")).ToString("ddMMyyyyHHmmss", CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub ToString_PlaceLesZonesSelonLaDefinitionDuCdc()
        Db.Connecter()
        ' E9 = 42 comes out as the 8-character "00000042". The zone "ZZ" has no definition in the
        ' layout and is dropped silently. ToString stamps F1 and F2 with one current time. An
        ' LLBdni line is 256 characters, ending in "025*". An LdetLL line is padded to 255
        ' characters and then closed with "*".
        Dim vse As New Vse("V01", "CRE", CdcBdni.LLBdni)
        vse.WriteZone("E9", 42)
        vse.WriteZone("F3", "999")
        vse.WriteZone("ZZ", "sans définition")
        Dim avant = DateTime.Now
        Dim ligne = vse.ToString()
        Assert.Equal(vse.ReadZone("F1"), vse.ReadZone("F2"))
        Assert.InRange(CDate(vse.ReadZone("F1")), avant, DateTime.Now)
        Assert.Equal(("CREV01   00000042" & DateHeure(vse) & "025*").PadRight(256), ligne)

        Dim detail As New Vse("V01", "MOD", CdcBdni.LdetLL)
        ligne = detail.ToString()
        Assert.Equal(("MODV01       " & New String(" "c, 9) & DateHeure(detail) & "025").PadRight(255) & "*", ligne)
    End Sub

    <Fact>
    Public Sub ToString_NombreTropLongOuCodeSansDefinitionLevent()
        Db.Connecter()
        Dim vse As New Vse("V01", "CRE", CdcBdni.LLBdni)
        ' 123456789 has nine digits, one more than the 8-character E9 zone holds. ToString throws
        ' and names the zone. An unknown VSE code fails in the same way and names the code.
        vse.WriteZone("E9", 123456789)
        Dim ex = Assert.Throws(Of InvalidOperationException)(Function() vse.ToString())
        Assert.Contains("zone E9", ex.Message)
        ex = Assert.Throws(Of InvalidOperationException)(Function() New Vse("ZZZ", "CRE", CdcBdni.LLBdni).ToString())
        Assert.Contains("code ZZZ", ex.Message)
    End Sub

    <Fact>
    Public Sub ReadZone_EtProprietesLisentLesZonesEcrites()
        ' No connection is opened. The spaces around "V01 " and " CRE" are trimmed. An unwritten
        ' zone reads as an empty string, and NumeroVse is then 0. Writing "17" to E9 gives
        ' NumeroVse 17, and writing E6 changes CodeVse.
        Dim vse As New Vse("V01 ", " CRE", CdcBdni.LLBdni)
        Assert.Equal(Of Object)(String.Empty, vse.ReadZone("E9"))
        Assert.Equal(0, vse.NumeroVse)
        vse.WriteZone("E9", "17")
        vse.WriteZone("E6", "V02")
        Assert.Equal(17, vse.NumeroVse)
        Assert.Equal("CRE", vse.TypeVse)
        Assert.Equal("V02", vse.CodeVse)
    End Sub

End Class
